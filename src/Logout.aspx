<%@ Page AutoEventWireup="false" Inherits="Logout" %>
