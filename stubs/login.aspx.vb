' Stand-in for the larger program's sign-in: puts the UserCode query value into the session.
Public Class Login
    Inherits System.Web.UI.Page

    Protected Sub Page_Load()
        Session("UserCode") = Request.QueryString("UserCode")
    End Sub
End Class
