<%@ Page Language="C#" AutoEventWireup="false" Inherits="WebFtp.Tests.Restart" %>
