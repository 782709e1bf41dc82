' Supplies this NPA marking page's control captions as one fixed XML string, where each Table
' element pairs a control name with the text to show for it; no shared state or call order is
' involved.
Imports System.Data.OleDb
Imports System.Web.UI

Partial Public Class UL_NPA_Marking_Add
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Returns a DETAIL root holding fourteen Table entries, one PageCtlName and PageCtlCaption
    ''' each, listed alphabetically by name. Some map to friendlier text, such as NPAAmount to "NPA
    ''' Amount". Others, such as AcctID, reuse the name as the caption. PGCaption carries the page
    ''' title "NPA Marking". The result is built only from literals, so every call returns identical
    ''' text.
    ''' </summary>
    Public Function FnXMLforCaption() As String
        Try
            ' Captions are inserted without XML escaping. A caption edited here that contains a
            ' raw & or < makes the returned string malformed XML. The leading spaces are only
            ' indentation inside the string.
            Return "<DETAIL>" & _
                    "  <Table>" & _
                    "    <PageCtlName>AccStatus</PageCtlName>" & _
                    "    <PageCtlCaption>Acct. Status</PageCtlCaption>" & _
                    "  </Table>" & _
                    "  <Table>" & _
                    "    <PageCtlName>AcctID</PageCtlName>" & _
                    "    <PageCtlCaption>AcctID</PageCtlCaption>" & _
                    "  </Table>" & _
                    "  <Table>" & _
                    "    <PageCtlName>BrID</PageCtlName>" & _
                    "    <PageCtlCaption>BrID</PageCtlCaption>" & _
                    "  </Table>" & _
                    "  <Table>" & _
                    "    <PageCtlName>BusnsDt</PageCtlName>" & _
                    "    <PageCtlCaption>BusnsDt</PageCtlCaption>" & _
                    "  </Table>" & _
                    "  <Table>" & _
                    "    <PageCtlName>HDNOldDt</PageCtlName>" & _
                    "    <PageCtlCaption>HDNOldDt</PageCtlCaption>" & _
                    "  </Table>" & _
                    "  <Table>" & _
                    "    <PageCtlName>NPAAmount</PageCtlName>" & _
                    "    <PageCtlCaption>NPA Amount</PageCtlCaption>" & _
                    "  </Table>" & _
                    "  <Table>" & _
                    "    <PageCtlName>NPADt</PageCtlName>" & _
                    "    <PageCtlCaption>NPA Date</PageCtlCaption>" & _
                    "  </Table>" & _
                    "  <Table>" & _
                    "    <PageCtlName>OprBrID</PageCtlName>" & _
                    "    <PageCtlCaption>OprBrID</PageCtlCaption>" & _
                    "  </Table>" & _
                    "  <Table>" & _
                    "    <PageCtlName>PGCaption</PageCtlName>" & _
                    "    <PageCtlCaption>NPA Marking</PageCtlCaption>" & _
                    "  </Table>" & _
                    "  <Table>" & _
                    "    <PageCtlName>PrdID</PageCtlName>" & _
                    "    <PageCtlCaption>PrdID</PageCtlCaption>" & _
                    "  </Table>" & _
                    "  <Table>" & _
                    "    <PageCtlName>RealBal</PageCtlName>" & _
                    "    <PageCtlCaption>Real Balance</PageCtlCaption>" & _
                    "  </Table>" & _
                    "  <Table>" & _
                    "    <PageCtlName>RegularizeDt</PageCtlName>" & _
                    "    <PageCtlCaption>Regularize Date</PageCtlCaption>" & _
                    "  </Table>" & _
                    "  <Table>" & _
                    "    <PageCtlName>Remarks</PageCtlName>" & _
                    "    <PageCtlCaption>Remarks</PageCtlCaption>" & _
                    "  </Table>" & _
                    "  <Table>" & _
                    "    <PageCtlName>ShadowBal</PageCtlName>" & _
                    "    <PageCtlCaption>Shadow Balance</PageCtlCaption>" & _
                    "  </Table>" & _
                    "</DETAIL>"
        Catch
            ' A bare Throw rethrows the caught exception with its original stack trace, so this
            ' Try adds no handling of its own.
            Throw
        End Try
    End Function

    Private Function FnExeCuteServerTasks(ByVal TaskName As String) As Object

    End Function

End Class
