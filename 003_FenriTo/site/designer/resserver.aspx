<%@ Page Inherits="FenriTo.ResServer" %>
