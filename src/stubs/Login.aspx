<%@ Page Language="C#" Inherits="stubs_Login" %>
