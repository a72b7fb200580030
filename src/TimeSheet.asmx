<%@ WebService Class="TRACCS_WebService.TimeSheet" %>
