''' <summary>The site's application class: holds the date format every page sends dates in.</summary>
Public Class Global_asax
    Inherits HttpApplication

    ''' <summary>Format of every date the pages send and the OM classes read.</summary>
    Public Shared ReadOnly DateFormat As String = "dd/MM/yyyy"

End Class
