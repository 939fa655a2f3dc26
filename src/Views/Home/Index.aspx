<%@ Page Language="C#" Inherits="System.Web.Mvc.ViewPage" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>Tracking</title></head>
<body>
<form method="get" action="<%= Url.Action("Index", "Home") %>">
<input name="input" value="<%: Session["Input"] %>" /> <input type="submit" value="OK" />
</form>
<p id="result"><%: Session["Result"] %></p>
</body>
</html>
