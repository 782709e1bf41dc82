Namespace Global.TTDateWeb.TTControl

    ''' <summary>The date entry control: a text box holding a date in Global_asax.DateFormat; it keeps its posted value.</summary>
    Public Class TTDateWeb
        Inherits System.Web.UI.WebControls.TextBox
    End Class

End Namespace
