Imports System.Threading

Namespace MetroStyleBusyIndicator
    ''' <summary>
    ''' A small "busy" window shown on a thread of its own while a long job runs on the caller's.
    ''' </summary>
    Public Class ThreadWork
        ''' <summary>ShowLoading shows the window only while this is set.</summary>
        Public Shared m_NeedShow As Boolean = False
        Private Shared m_Form As Form

        Public Shared Sub ShowLoading()
            ' Nothing happens unless m_NeedShow is set, or while a window is already up, so
            ' repeated calls share one window.
            If Not m_NeedShow OrElse m_Form IsNot Nothing Then Return
            Dim ready As New ManualResetEvent(False)
            ' The window gets its own thread and message loop, so its marquee keeps moving while
            ' the caller's thread is busy with the long job.
            Dim th As New Thread(Sub()
                                     Dim frm As New Form() With {.FormBorderStyle = FormBorderStyle.None, .StartPosition = FormStartPosition.CenterScreen,
                                                                 .Size = New Drawing.Size(220, 40), .ShowInTaskbar = False, .TopMost = True}
                                     frm.Controls.Add(New ProgressBar() With {.Style = ProgressBarStyle.Marquee, .Dock = DockStyle.Fill})
                                     AddHandler frm.Shown, Sub() ready.Set()
                                     m_Form = frm
                                     Application.Run(frm)
                                 End Sub)
            th.IsBackground = True
            ' Background keeps this thread from holding the process open; STA is the apartment the
            ' form and its controls need.
            th.SetApartmentState(ApartmentState.STA)
            th.Start()
            ' Blocks until the window is shown, so m_Form is already set when the caller starts
            ' work and a CloseLoading right after finds it.
            ready.WaitOne()
        End Sub

        Public Shared Sub CloseLoading()
            Dim frm As Form = m_Form
            ' Cleared first so that a later ShowLoading can open a new window.
            m_Form = Nothing
            If frm IsNot Nothing AndAlso Not frm.IsDisposed Then
                ' Close has to run on the window's own thread; Invoke sends it there, and closing
                ' ends that thread's Application.Run.
                frm.Invoke(New MethodInvoker(AddressOf frm.Close))
            End If
        End Sub
    End Class
End Namespace
