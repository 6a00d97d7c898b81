<%@ Page Language="C#" Inherits="SydaRaWebExample.SessionPage" EnableSessionState="ReadOnly" %>
