<%@ Application Inherits="TRACCS_WebService.Global_asax" %>
