Namespace ASP

    ''' <summary>
    ''' The site's application class, which IP_IPGraph.ApplicationInstance casts to.
    ''' </summary>
    Public Class global_asax
        Inherits System.Web.HttpApplication
    End Class

End Namespace
