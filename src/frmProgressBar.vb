' Cancels every Closing event and hides the window instead, so this progress form stays alive for
' reuse.
Imports System.ComponentModel

Public Class frmProgressBar

    Private Sub frmProgressBar_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Private Sub frmProgressBar_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        e.Cancel = True
        Me.Hide()
    End Sub

End Class
