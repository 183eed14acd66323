' Stand-in for the full application's sign-in, which this project does not hold: it asks no password,
' puts the hospital code it is given into Session("HoCode") and goes back to ReturnUrl.
' Built into bin/Stubs.dll beside App.dll; the start command serves it as ~/SignIn.aspx.
Public Class SignIn
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not String.IsNullOrEmpty(Request("HoCode")) Then
            Session("HoCode") = Request("HoCode")
            Response.Redirect(If(Request("ReturnUrl"), "~/LaundryPrint.aspx"))
        End If
    End Sub

End Class
