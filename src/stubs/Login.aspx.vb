''' <summary>
''' Stand-in for the back office's sign-in, which is not part of this project: it stores the staff
''' number typed in Session("StaffID"), with no password and no staff table.
''' </summary>
Public Class stubs_Login
    Inherits System.Web.UI.Page

    Protected WithEvents txtStaffID As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents btSignIn As Global.System.Web.UI.WebControls.Button
    Protected WithEvents lbSignedIn As Global.System.Web.UI.WebControls.Label

    Protected Sub btSignIn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btSignIn.Click
        Session("StaffID") = Val(txtStaffID.Text)
        lbSignedIn.Text = "Signed in as staff " & Session("StaffID")
    End Sub
End Class
