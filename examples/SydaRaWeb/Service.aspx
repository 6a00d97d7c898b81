<%@ Page Language="C#" Inherits="SydaRaWebExample.ServicePage" %>
