<%@ Application Inherits="LorvaLin.Global" Language="C#" %>
