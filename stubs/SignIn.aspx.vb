' Stand-in for the sign-in of the program that hosts the dashboard, which is not this project's:
' puts the posted user code and HO code into the session and opens the dashboard.
Public Class Stubs_SignIn
    Inherits Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        If Request.HttpMethod = "POST" Then
            Session("UserCode") = Request.Form("UserCode")
            Session("HoCode") = Request.Form("HoCode")
            Response.Redirect("InsDashBoard.aspx")
        End If
    End Sub
End Class
