<%@ Page AutoEventWireup="false" Inherits="servicios_json_serv_Login" %>
