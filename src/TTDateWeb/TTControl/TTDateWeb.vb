Namespace Global.TTDateWeb.TTControl

    ''' <summary>
    ''' The date entry control: a text box holding a date in Global_asax.DateFormat; it keeps its
    ''' posted value. Its text element has the id &lt;control id&gt;_TEXT, which the pages focus.
    ''' </summary>
    Public Class TTDateWeb
        Inherits System.Web.UI.WebControls.TextBox

        Public Overrides ReadOnly Property ClientID As String
            Get
                Return MyBase.ClientID & "_TEXT"
            End Get
        End Property

    End Class

End Namespace
