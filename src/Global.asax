<%@ Application Language="C#" Inherits="Tracking.Global" %>
