Imports System.IO
Imports ZaldeLix.Host

<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs the program in-process with the plug-in and this assembly (its test commands) loaded, on a
''' drawing and typed lines, and gives back the transcript.
''' </summary>
Friend Module Session
    Public Function Run(ByVal drawing As String, ByVal ParamArray lines As String()) As String
        Dim args As New List(Of String) From {"--load", GetType(Global.dotNetExpress.Commands).Assembly.Location,
                                              "--load", GetType(Session).Assembly.Location}
        If drawing IsNot Nothing Then args.Add(drawing)
        Dim output As New StringWriter()
        Program.Run(args.ToArray(), New StringReader(String.Join(vbLf, lines) & vbLf), output)
        Return output.ToString()
    End Function

    ''' <summary>Writes a drawing file of the given lines into a new folder and gives its path.</summary>
    Public Function Drawing(ByVal name As String, ByVal ParamArray lines As String()) As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), "dx" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Dim file As String = Path.Combine(folder, name)
        System.IO.File.WriteAllLines(file, {"ZALDELIX-DRAWING 1"}.Concat(lines))
        Return file
    End Function
End Module
