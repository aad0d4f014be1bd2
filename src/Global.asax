<%@ Application Language="vb" Inherits="Global_asax" %>
