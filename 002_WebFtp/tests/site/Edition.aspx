<%@ Page Language="C#" AutoEventWireup="false" Inherits="WebFtp.Tests.Edition" %>
