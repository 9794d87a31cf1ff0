Namespace DorriTra
''' <summary>
''' The start form: My.Application's main form. It stays out of sight and opens the login form
''' at its own place; the program ends when it closes, or when the login form closes without
''' the main window showing.
''' </summary>
Public Class FrmStartup
    Private Sub FrmStartup_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        AddHandler FrmStartup2.FormClosed, Sub() If Not FrmIMDataMGR.Visible Then Close()
        FrmStartup2.Show()
        Me.Hide()
    End Sub
End Class
End Namespace
