Namespace Cylaza.Mediware.CAS.Core
    Public Class GenFunction
        ''' <summary>
        ''' Appends one timestamped line with the message and the exception's full type name to
        ''' App_Data/Error.log, so an HTTP request context is required.
        ''' </summary>
        Public Sub AddToLogFile(ByVal sMessage As String, ByVal ex As Exception, ByVal sModule As String, ByVal sUser As String)
            IO.File.AppendAllText(HttpContext.Current.Server.MapPath("~/App_Data/Error.log"), Now.ToString("yyyy-MM-dd HH:mm:ss ") & sMessage & " " & ex.GetType.FullName & vbNewLine)
        End Sub
    End Class
End Namespace
