Namespace dotNetExpress
    ''' <summary>
    ''' Asks for the folder that the selected references' saved paths change to.
    ''' </summary>
    Partial Public Class editPathsDlg
        Public Edit_Container As editPathsDlgCon
        ''' <summary>The folder typed or browsed for, read after OK.</summary>
        Public folderPath As String = ""
        ''' <summary>Each reference takes its own found path instead of folderPath.</summary>
        Public bAppFromFoundPath As Boolean = False

        Public Sub New()
            InitializeComponent()
            PathLabel.Text = Utils.FromZRX.LoadRes(293, "Saved Path")
        End Sub

        Private Sub Browse_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Browse.Click
            Using dlg As New System.Windows.Forms.FolderBrowserDialog() With {.SelectedPath = TarPath.Text}
                If dlg.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                    TarPath.Text = dlg.SelectedPath
                End If
            End Using
        End Sub

        Private Sub OK_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles OK.Click
            folderPath = TarPath.Text.Trim()
            bAppFromFoundPath = FromFoundPath.IsChecked.GetValueOrDefault()
            Edit_Container.DialogResult = System.Windows.Forms.DialogResult.OK
        End Sub

        Private Sub Cancel_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Cancel.Click
            Edit_Container.DialogResult = System.Windows.Forms.DialogResult.Cancel
        End Sub
    End Class
End Namespace
