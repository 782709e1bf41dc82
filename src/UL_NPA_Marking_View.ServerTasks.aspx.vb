' Adds to the page's partial class a private function taking a task name.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.WebControls.WebControl
Imports System.Web.UI.HtmlControls
Imports System.Net.Mail

Imports TTtext


Partial Public Class UL_NPA_Marking_View
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' The body is empty, so any call returns Nothing.
    ''' </summary>
    Private Function FnExeCuteServerTasks(TaskName As String)

    End Function

End Class
