<%@ Page Inherits="CalveTra.ResServer" %>
