Imports Microsoft.Win32

Namespace Utils
    ''' <summary>
    ''' Where the system keeps its fonts, and which file holds a TrueType typeface.
    ''' </summary>
    Public Class FontHelper
        Private Const FontsKey As String = "SOFTWARE\Microsoft\Windows NT\CurrentVersion\Fonts"

        Public Shared Function getFontDir() As String
            Return Environment.GetFolderPath(Environment.SpecialFolder.Fonts)
        End Function

        ''' <summary>
        ''' The file name registered for the typeface ("Arial" matches "Arial (TrueType)"), or ""
        ''' when none is registered.
        ''' </summary>
        Public Shared Function getFontFileName(ByVal typeFace As String) As String
            If String.IsNullOrEmpty(typeFace) Then Return ""
            Using key As RegistryKey = Registry.LocalMachine.OpenSubKey(FontsKey)
                If key Is Nothing Then Return ""
                For Each valueName As String In key.GetValueNames()
                    If valueName.Equals(typeFace, StringComparison.OrdinalIgnoreCase) OrElse
                       valueName.StartsWith(typeFace + " (", StringComparison.OrdinalIgnoreCase) Then
                        Return Convert.ToString(key.GetValue(valueName))
                    End If
                Next
            End Using
            Return ""
        End Function
    End Class
End Namespace
