<%@ WebService Class="VersionService.Service1" %>
