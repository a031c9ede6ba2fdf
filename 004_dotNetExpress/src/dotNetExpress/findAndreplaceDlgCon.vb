Imports System.Windows.Forms
Imports System.Windows.Forms.Integration

Namespace dotNetExpress
    ''' <summary>
    ''' The dialog window around findAndreplaceDlg; the hosted control sets its DialogResult.
    ''' </summary>
    Public Class findAndreplaceDlgCon
        Inherits Form

        Public ReplaceHost As ElementHost

        Public Sub New()
            Me.Text = Utils.FromZRX.LoadRes(287, "Find and Replace")
            Me.FormBorderStyle = FormBorderStyle.FixedDialog
            Me.MaximizeBox = False
            Me.MinimizeBox = False
            Me.StartPosition = FormStartPosition.CenterParent
            Me.ClientSize = New Drawing.Size(420, 130)
            ' The host starts empty: whoever shows the dialog puts a findAndreplaceDlg in Child
            ' and sets its Replace_Container, since its buttons set DialogResult, which closes a
            ' form opened with ShowDialog.
            ReplaceHost = New ElementHost() With {.Dock = DockStyle.Fill}
            Me.Controls.Add(ReplaceHost)
        End Sub
    End Class
End Namespace
