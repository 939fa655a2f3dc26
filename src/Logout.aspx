<%@ Page Language="C#" AutoEventWireup="false" Inherits="Tracking.Logout" %>
