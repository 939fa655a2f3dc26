Namespace Tracking
Public Class Logout
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Clearing these three session keys makes the next request anonymous, which the LogOut
        ' test checks.
        Session("UserID") = Nothing
        Session("UserName") = Nothing
        Session("UserGroup") = Nothing
        Response.Redirect("Default.aspx")
    End Sub

End Class
End Namespace
