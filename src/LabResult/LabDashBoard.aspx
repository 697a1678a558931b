<%@ Page Language="C#" MasterPageFile="~/labresulthome.Master" Title="Lab Result" %>
