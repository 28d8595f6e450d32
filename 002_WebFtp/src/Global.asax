<%@ Application Language="C#" Inherits="WebFtp.Global_asax" %>
