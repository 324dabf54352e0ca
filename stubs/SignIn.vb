' Stand-in for the hospital program's sign-in, which is not part of this project:
' puts the DoCode and HoCode of the request into the session and opens the page.
Public Class SignIn
    Implements System.Web.IHttpHandler, System.Web.SessionState.IRequiresSessionState

    Public ReadOnly Property IsReusable As Boolean Implements System.Web.IHttpHandler.IsReusable

    Public Sub ProcessRequest(context As System.Web.HttpContext) Implements System.Web.IHttpHandler.ProcessRequest
        context.Session("DoCode") = context.Request("DoCode")
        context.Session("HoCode") = context.Request("HoCode")
        context.Response.Redirect("DocSurgeryFav.aspx")
    End Sub
End Class
