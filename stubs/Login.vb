''' <summary>
''' Stand-in for ~/Login.aspx, the sign-in page of the larger program, which is not part of this
''' code: ?HoCode=... stores that hospital code as Session("HoCode") and goes on to the dashboard;
''' without a code it shows a one-field form that does the same.
''' </summary>
Public Class Login
    Implements IHttpHandler, System.Web.SessionState.IRequiresSessionState

    Public ReadOnly Property IsReusable() As Boolean Implements IHttpHandler.IsReusable
        Get
            Return True
        End Get
    End Property

    Public Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
        If context.Request("HoCode") <> "" Then
            context.Session("HoCode") = context.Request("HoCode")
            context.Response.Redirect("~/IP/IPGraph.aspx")
        Else
            context.Response.Write("<form>Hospital code <input name='HoCode' /> <input type='submit' value='Sign in' /></form>")
        End If
    End Sub
End Class
