Namespace Utils
    ''' <summary>
    ''' The plug-in's calls into the CAD program's native side: its string table and its help.
    ''' </summary>
    Public Class FromZRX
        ''' <summary>
        ''' The program's string with this id, or defaultStr when the program has none.
        ''' </summary>
        Public Shared Function LoadRes(ByVal id As Integer, ByVal defaultStr As String) As String
            Dim str As String = ZaldeLix.Host.Native.zcedLoadString(id)
            If String.IsNullOrEmpty(str) Then
                Return defaultStr
            End If
            Return str
        End Function

        ''' <summary>
        ''' Opens the help file at a topic; returns the program's status code.
        ''' </summary>
        Public Shared Function zcedHelp(ByVal file As String, ByVal topic As String, ByVal command As Integer) As Integer
            Return ZaldeLix.Host.Native.zcedHelp(file, topic, command)
        End Function
    End Class
End Namespace
