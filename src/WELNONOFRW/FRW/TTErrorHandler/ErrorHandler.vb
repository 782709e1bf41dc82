Namespace Global.WELNONOFRW.FRW.TTErrorHandler

    ''' <summary>The error handler each page creates; the work is done by ExceptionManager and TTException.</summary>
    Public Class ErrorHandler
    End Class

    ''' <summary>Publishes a caught exception to the site's log (standard error of the server).</summary>
    Public Class ExceptionManager
        Public Shared Sub Publish(ByVal ex As Exception)
            Console.Error.WriteLine(Now.ToString("yyyy-MM-dd HH:mm:ss") & " " & ex.ToString())
        End Sub
    End Class

    ''' <summary>Builds the message the error page shows for a caught error.</summary>
    Public Class TTException
        Public Shared Function GetErrMsg(ByVal ErrNumber As Integer, ByVal ErrDescription As String, ByVal Lang As String, ByVal ex As Exception) As String
            Return "Error " & ErrNumber & ": " & ErrDescription
        End Function
    End Class

End Namespace
