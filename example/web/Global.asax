<%@ Application Inherits="WebGlobal" %>
