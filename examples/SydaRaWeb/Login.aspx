<%@ Page Language="C#" Inherits="SydaRaWebExample.LoginPage" %>
