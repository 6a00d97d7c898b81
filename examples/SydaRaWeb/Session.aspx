<%@ Page Language="C#" Inherits="SydaRaWebExample.SessionPage" %>
