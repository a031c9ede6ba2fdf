Imports System.Windows.Forms
Imports System.Windows.Forms.Integration

Namespace dotNetExpress
    ''' <summary>
    ''' The program's window around the Reference Manager: a form whose only control hosts RefWindow.
    ''' </summary>
    Public Class FormContainer
        Inherits Form

        Public RefHost As ElementHost
        Public RefWnd As RefWindow

        Public Sub New()
            Me.Text = Utils.FromZRX.LoadRes(306, "Reference Manager")
            Me.Size = New Drawing.Size(900, 560)
            RefWnd = New RefWindow()
            RefWnd.m_Container = Me
            RefHost = New ElementHost() With {.Dock = DockStyle.Fill, .Child = RefWnd}
            Me.Controls.Add(RefHost)
        End Sub
    End Class
End Namespace
