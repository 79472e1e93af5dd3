''' <summary>
''' A stand-in for the hospital system's sign-in page, which is not part of this project. Any user
''' ID goes into Session("UserID") and the browser returns to ReturnUrl; there is no password.
''' </summary>
Public Class Login
    Inherits System.Web.UI.Page

    Protected WithEvents txtUserID As HtmlInputText
    Protected WithEvents btnLogin As HtmlButton
    Protected WithEvents lblMessage As HtmlGenericControl

    Protected Sub btnLogin_ServerClick(sender As Object, e As System.EventArgs) Handles btnLogin.ServerClick
        If txtUserID.Value.Trim = "" Then
            lblMessage.InnerText = "Enter a user ID."
        Else
            Session("UserID") = txtUserID.Value.Trim
            Response.Redirect(Request("ReturnUrl"))
        End If
    End Sub
End Class
