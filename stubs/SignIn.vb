' Stand-in for the program's sign-in and navigation: puts each value of the query string into the session,
' as the sign-in and the pages before this one would, and sends the browser on to ReturnUrl.
Public Class SignInHandler
    Implements IHttpHandler, SessionState.IRequiresSessionState

    Public ReadOnly Property IsReusable As Boolean Implements IHttpHandler.IsReusable
        Get
            Return True
        End Get
    End Property

    Public Sub ProcessRequest(ByVal Context As HttpContext) Implements IHttpHandler.ProcessRequest
        Dim Query As Specialized.NameValueCollection = Context.Request.QueryString
        If Query("UserID") & "" = "" Then
            Context.Response.ContentType = "text/plain"
            Context.Response.Write("Sign in with signin.axd?UserID=...&SiteID=...&PasswordListID=..., and as wanted NavigatedFromAdministration, " &
                "RestrictUserSearchToCommonGroups, PreventSecAdminPLPermissions, PropagatePermissions, MobileAccessPermissionsDefault (True or False) and ReturnUrl.")
            Return
        End If
        Context.Session.Clear()
        For Each Key As String In Query.Keys
            If Key <> "ReturnUrl" Then Context.Session(Key) = Query(Key)
        Next
        Context.Response.Redirect(If(Query("ReturnUrl"), "~/addfolderpermissions.aspx"))
    End Sub

End Class
