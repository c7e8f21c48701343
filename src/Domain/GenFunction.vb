Namespace Cylaza.Mediware.CAS.Domain

    Public Class GenFunction

        ''' <summary>
        ''' Sends a visitor whose session holds no hospital code to the sign-in page.
        ''' </summary>
        Public Sub CheckSession()
            If HttpContext.Current.Session("HoCode") Is Nothing Then
                HttpContext.Current.Response.Redirect("~/Login.aspx")
            End If
        End Sub
    End Class

End Namespace
