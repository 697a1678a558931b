<%@ Page Language="C#" AutoEventWireup="false" Inherits="stubs_Login" %>
