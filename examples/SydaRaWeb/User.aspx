<%@ Page Language="C#" Inherits="SydaRaWebExample.UserPage" %>
