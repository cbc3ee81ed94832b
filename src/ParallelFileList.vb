Imports System.ComponentModel
Imports System.IO

''' <summary>
''' Lists a folder's files off the UI thread. ListReady is raised once, on the thread that made
''' the instance, with a List(Of String) of the files' paths.
''' </summary>
Public Class ParallelFileList
    Public Event ListReady(ByVal sender As Object, ByVal Files As Object)

    Private WithEvents Lister As New BackgroundWorker

    Public Sub New(ByVal folder As String)
        Lister.RunWorkerAsync(folder)
    End Sub

    Private Sub Lister_DoWork(sender As Object, e As DoWorkEventArgs) Handles Lister.DoWork
        e.Result = New List(Of String)(Directory.GetFiles(CStr(e.Argument)))
    End Sub

    ' Posted to the maker's thread, so it runs after the maker has added its handler.
    Private Sub Lister_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs) Handles Lister.RunWorkerCompleted
        RaiseEvent ListReady(Me, e.Result)
    End Sub
End Class
