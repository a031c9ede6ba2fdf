Imports System.Windows.Forms
Imports System.Windows.Forms.Integration

Namespace dotNetExpress
    ''' <summary>
    ''' The dialog window around editPathsDlg; the hosted control sets its DialogResult.
    ''' </summary>
    Public Class editPathsDlgCon
        Inherits Form

        Public EditHost As ElementHost

        Public Sub New()
            Me.Text = Utils.FromZRX.LoadRes(286, "Edit Selected Paths")
            Me.FormBorderStyle = FormBorderStyle.FixedDialog
            Me.MaximizeBox = False
            Me.MinimizeBox = False
            Me.StartPosition = FormStartPosition.CenterParent
            Me.ClientSize = New Drawing.Size(420, 110)
            ' The host starts empty: whoever shows the dialog puts an editPathsDlg in Child and
            ' sets its Edit_Container, since its buttons set DialogResult, which closes a form
            ' opened with ShowDialog.
            EditHost = New ElementHost() With {.Dock = DockStyle.Fill}
            Me.Controls.Add(EditHost)
        End Sub
    End Class
End Namespace
