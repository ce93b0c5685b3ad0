''' <summary>
''' Runs Main when the form loads, and Unload, which ends the program, when the form closes.
''' </summary>
Public Class frmMain

    Private Sub frmMain_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

        Unload()

    End Sub

    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        Main()

    End Sub

End Class
