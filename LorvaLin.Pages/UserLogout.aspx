<%@ Page Language="C#" AutoEventWireup="false" Inherits="LorvaLin.UserLogout" %>
