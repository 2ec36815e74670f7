<%@ Page Inherits="FenriTo.m_size" %>
