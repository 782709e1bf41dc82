Imports System.Globalization

Namespace Global.TTtext.FRW

    ''' <summary>The text box of every text field; NumericValue reads its text as a number (0 when empty or not a number).</summary>
    Public Class TTtext
        Inherits System.Web.UI.WebControls.TextBox

        Public ReadOnly Property NumericValue As Double
            Get
                Dim dblValue As Double
                Double.TryParse(Text, NumberStyles.Number, CultureInfo.InvariantCulture, dblValue)
                Return dblValue
            End Get
        End Property

    End Class

End Namespace
