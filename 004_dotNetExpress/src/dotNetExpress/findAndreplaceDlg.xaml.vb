Namespace dotNetExpress
    ''' <summary>
    ''' Asks for the text to find in saved paths and the text that replaces it.
    ''' </summary>
    Partial Public Class findAndreplaceDlg
        Public Replace_Container As findAndreplaceDlgCon
        ''' <summary>The text to find, read after OK.</summary>
        Public OfolderPath As String = ""
        ''' <summary>The replacement, read after OK.</summary>
        Public RfolderPath As String = ""

        Public Sub New()
            InitializeComponent()
        End Sub

        Private Sub OK_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles OK.Click
            OfolderPath = FindPath.Text
            RfolderPath = ReplacePath.Text
            Replace_Container.DialogResult = System.Windows.Forms.DialogResult.OK
        End Sub

        Private Sub Cancel_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Cancel.Click
            Replace_Container.DialogResult = System.Windows.Forms.DialogResult.Cancel
        End Sub
    End Class
End Namespace
