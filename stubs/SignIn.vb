' Stand-in for the larger program's sign-in, served at Login.aspx (Web.config): it asks for no password, puts the
' UserCode, HoCode and StoreCounter given into the session and goes on to the page.
Public Class SignIn
    Implements IHttpHandler, SessionState.IRequiresSessionState

    Public ReadOnly Property IsReusable As Boolean Implements IHttpHandler.IsReusable
        Get
            Return True
        End Get
    End Property

    Public Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
        Dim form = context.Request.QueryString
        If String.IsNullOrEmpty(form("UserCode")) Then
            context.Response.Write("<form>User <input name='UserCode' value='U001'/> Hospital <input name='HoCode' value='H001'/> " &
                                   "Store counter <input name='StoreCounter' value='S001'/> <input type='submit' value='Sign in'/></form>")
            Return
        End If
        For Each key As String In {"UserCode", "HoCode", "StoreCounter"}
            context.Session(key) = form(key)
        Next
        context.Response.Redirect("~/POMultiApprovalMail.aspx")
    End Sub
End Class
