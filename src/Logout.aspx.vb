''' <summary>
''' Ends the staff member's session and sends the browser to the sign-in.
''' </summary>
Public Class Logout
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Session.Abandon()
        Response.Redirect("stubs/Login.aspx")
    End Sub
End Class
