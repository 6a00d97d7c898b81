<%@ Page Language="C#" Inherits="SydaRaWebExample.LogoutPage" %>
