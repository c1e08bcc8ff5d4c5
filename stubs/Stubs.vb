' Stand-ins for two pages of the rest of the program: the sign-out page (logout.aspx) and the menu (default.aspx)

' Signs out, then signs in against the credentials in Web.config
Public Class Stubs_Logout
    Inherits System.Web.UI.Page

    Protected WithEvents txtUser As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtPassword As System.Web.UI.WebControls.TextBox
    Protected WithEvents btnSignIn As System.Web.UI.WebControls.Button
    Protected WithEvents lbMessage As System.Web.UI.WebControls.Label

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not Page.IsPostBack Then
            System.Web.Security.FormsAuthentication.SignOut()
        End If
    End Sub

    Protected Sub btnSignIn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSignIn.Click
        If System.Web.Security.FormsAuthentication.Authenticate(txtUser.Text, txtPassword.Text) Then
            System.Web.Security.FormsAuthentication.RedirectFromLoginPage(txtUser.Text, False)
        Else
            lbMessage.Text = "Wrong user name or password"
        End If
    End Sub
End Class

' The program's menu: a link to the receive page with the query's ids, or the seed staff's
Public Class Stubs_Default
    Inherits System.Web.UI.Page

    Protected WithEvents lnkReceive As System.Web.UI.WebControls.HyperLink

    Private Function QueryOr(ByVal name As String, ByVal defaultValue As String) As String
        If IsNumeric(Request.QueryString(name)) Then
            Return Request.QueryString(name)
        End If
        Return defaultValue
    End Function

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        lnkReceive.NavigateUrl = "Inventory/ReceiveFromTransferWithCostDocument.aspx?LangID=" & QueryOr("LangID", "1") & "&StaffID=" & QueryOr("StaffID", "1") &
            "&StaffRoleID=" & QueryOr("StaffRoleID", "1") & "&DocumentTypeID=47&TranferDocumentTypeID=46&InvenID=" & QueryOr("InvenID", "1")
    End Sub
End Class
