Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Xml.Linq
Imports System.Xml.XPath
Imports EvnoTec.ZaldeLix.ApplicationServices
Imports EvnoTec.ZaldeLix.DatabaseServices
Imports EvnoTec.ZaldeLix.Geometry
Imports EvnoTec.ZaldeLix.Runtime
Imports Xunit

''' <summary>
''' A plug-in author's command that exports a reference report the way the Reference Manager does:
''' a host drawing, its xref, and the xref's own fonts nested under it.
''' </summary>
Public Class ReportCommands
    <CommandMethod("DX_XMLREPORT")>
    Public Shared Sub XmlReport()
        ' The prompt status is not checked; the test always types a file name.
        Dim res = Application.DocumentManager.MdiActiveDocument.Editor.GetString(vbLf & "Report file: ")
        ' The font is never given a foundPath, which the test reads back as an empty attribute.
        Dim font As New XmlObjectData.Reference() With {.type = "Fonts", .status = "Not Found", .filename = "txt.shx", .referenceName = "Standard"}
        Dim xref As New XmlObjectData.Reference() With {.type = "Xrefs", .status = "Resolved", .filename = "a.dwg", .referenceName = "A", .hostDrawing = "host.dwg"}
        ' Nesting: the font sits in a Fonts group under the xref, and the xref sits in an Xrefs
        ' group under the host drawing.
        xref.References.Add(New XmlObjectData.References() With {.type = "Fonts", .reference = New List(Of XmlObjectData.Reference) From {font}})
        Dim dwg As New XmlObjectData.Drawing() With {.filename = "host.dwg"}
        dwg.References.Add(New XmlObjectData.References() With {.type = "Xrefs", .reference = New List(Of XmlObjectData.Reference) From {xref}})
        Dim report As New XmlObjectData.Report()
        report.Drawings.Add(dwg)
        ' Call New lets a method run on a fresh instance in a single statement.
        Call New XmlObjectData.XmlHelper().XmlSerializeToFile(report, res.StringResult, Encoding.UTF8)
    End Sub

    <CommandMethod("DX_PRINTERFOLDERS")>
    Public Shared Sub PrinterFolders()
        ' The program's automation object, reached through Application, exposes the file-folder
        ' preferences.
        Dim zcApp As ZALDELIX.ZcadApplication = Application.ZcadApplication
        Application.DocumentManager.MdiActiveDocument.Editor.WriteMessage(vbLf & "Folders: " & zcApp.Preferences.Files.PrinterConfigPath & "|" & zcApp.Preferences.Files.PrinterStyleSheetPath & vbLf)
    End Sub
End Class

Public Class ExpressTests
    <Fact>
    Public Sub XmlExportNestsAReferencesOwnReferencesAndWritesEveryAttribute()
        ' A fresh name on every run keeps a file left by an earlier run from being read.
        Dim file As String = Path.Combine(Path.GetTempPath(), "dx" & Guid.NewGuid().ToString("N") & ".xml")
        ' No drawing is opened; the one typed line answers the Report file prompt.
        Session.Run(Nothing, "DX_XMLREPORT", file)
        Dim text As String = System.IO.File.ReadAllText(file)
        ' The path walks the nesting built by DX_XMLREPORT: the host Drawing, its Xrefs group, the
        ' resolved xref, that xref's Fonts group, then the font.
        Dim font As XElement = XDocument.Parse(text).XPathSelectElement("/Report/Drawings/Drawing[@filename='host.dwg']/References[@type='Xrefs']/reference[@status='Resolved']/References[@type='Fonts']/reference")
        Assert.Equal("txt.shx", font.Attribute("filename").Value)
        ' The attribute is written although foundPath was never set, so every attribute appears
        ' even when it is empty.
        Assert.Equal("", font.Attribute("foundPath").Value)
        ' Report's direct child sits on its own CRLF-ended line, indented four spaces.
        Assert.Contains(vbCrLf & "    <Drawings>", text)
    End Sub

    <Fact>
    Public Sub APlugInReadsTheProgramsPrinterFoldersThroughItsAutomationObject()
        Dim folder As String = AppDomain.CurrentDomain.BaseDirectory
        ' In the test host both printer folders lie under the application's base directory.
        Assert.Contains("Folders: " & Path.Combine(folder, "Plotters") & "|" & Path.Combine(folder, "Plot Styles"), Session.Run(Nothing, "DX_PRINTERFOLDERS"))
    End Sub

    <Fact>
    Public Sub GetUCSTransformMovesByTheFilesInsertionBaseOrIsIdentity()
        Dim dwg As String = Session.Drawing("block.dwg", "VAR INSBASE 5,7,0")
        ' Two runs in one session: first the drawing written above, then a path with no file
        ' behind it.
        Dim text As String = Session.Run(Nothing, "GETUCSTRANSFORM", dwg, "GETUCSTRANSFORM", dwg & ".none")
        Assert.Contains("Transform: ((1,0,0,5),(0,1,0,7),(0,0,1,0),(0,0,0,1))", text)
        Assert.Contains("Transform: ((1,0,0,0),(0,1,0,0),(0,0,1,0),(0,0,0,1))", text)
    End Sub
    ''' <summary>The value of a variable in a saved drawing file.</summary>
    Private Shared Function SavedVar(ByVal file As String, ByVal name As String) As Point3d
        ' Takes the first line starting "VAR name " and parses its third space-separated field;
        ' First throws when the variable is absent.
        Return DrawingFile.ParsePoint(System.IO.File.ReadAllLines(file).First(Function(l) l.StartsWith("VAR " & name & " ")).Split(" "c)(2))
    End Function

    <Fact>
    Public Sub ArrayObjectFillsEachPlaceOfTheGridOnceCountingTheOriginal()
        Dim dwg As String = Session.Drawing("a.dwg", "ENTITY LINE 0 0,0,0 2,0,0")
        ' Answers in order: pick point 1,0 on the line, angle 0, column offset 10, row offset 5, 2
        ' rows, 3 columns, then LIST to print every line.
        Dim text As String = Session.Run(dwg, "ARRAYOBJECT", "1,0", "0", "10", "5", "2", "3", "LIST")
        ' 2 rows by 3 columns: columns along 0 degrees, rows at 90 degrees.
        Assert.Contains("5 copies added.", text)
        Dim starts = Regex.Matches(text, "\nLINE (\S+) ").Cast(Of Match)().Select(Function(m) DrawingFile.ParsePoint(m.Groups(1).Value))
        ' Six lines in all: the original and its five copies.
        Assert.Equal(6, starts.Count())
        For r As Integer = 0 To 1
            For c As Integer = 0 To 2
                ' Each place (10c, 5r), that is (0,0), (10,0), (20,0), (0,5), (10,5) and (20,5),
                ' holds exactly one start point.
                Assert.Equal(1, starts.Count(Function(p) p = New Point3d(10 * c, 5 * r, 0)))
            Next
        Next
    End Sub

    <Fact>
    Public Sub BoundaryObjectTracesTheOutlineMeasuresItInTheTurnedUcsThenSetsWorld()
        ' The drawing's UCS has X along world Y, a 90-degree turn.
        Dim dwg As String = Session.Drawing("b.dwg", "VAR UCSXDIR 0,1,0", "VAR UCSYDIR -1,0,0",
                                            "ENTITY LWPOLYLINE 0 closed 0 0,0,0 10,0,0 10,10,0 0,10,0")
        Dim saved As String = dwg & ".out"
        ' First run: angle 30, then 100,100 outside the square is rejected and 5,5 inside it is
        ' taken. Second run: angle 0, then Enter, which makes no boundary.
        Dim text As String = Session.Run(dwg, "BOUNDARYOBJECT", "30", "100,100", "5,5", "BOUNDARYOBJECT", "0", "", "SAVEAS " & saved)
        Assert.Contains("Valid hatch boundary not found.", text)
        ' The outline's box, turned 30 degrees past the drawing's own UCS at 90 degrees.
        Dim m As Match = Regex.Match(text, "Boundary \(\d+\), extents \((.+?),(.+?),0\) \((.+?),(.+?),0\)")
        Dim v As Double() = Enumerable.Range(1, 4).Select(Function(i) Double.Parse(m.Groups(i).Value, Globalization.CultureInfo.InvariantCulture)).ToArray()
        ' At 120 degrees in all, the corners (10,0), (10,10) and (0,10) measure (-5,-8.66),
        ' (3.66,-13.66) and (8.66,-5), which gives this box.
        Assert.Equal({-5, -13.66, 8.66, 0}, v.Select(Function(x) Math.Round(x, 2)).ToArray())
        Assert.Equal(1, Regex.Matches(text, "Boundary \(").Count)
        ' Two copies: the original square and its traced outline.
        Assert.Equal(2, System.IO.File.ReadAllLines(saved).Count(Function(l) l.StartsWith("ENTITY LWPOLYLINE 0 closed 0 0,0,0 10,0,0")))
        ' After the command the UCS is back to world.
        Assert.True(SavedVar(saved, "UCSXDIR") = New Point3d(1, 0, 0))
    End Sub

    <Fact>
    Public Sub RotateUcsTurnsBothAxesOfATurnedUcsAndKeepsItsOrigin()
        ' Origin 5,5,0 with the UCS turned 90 degrees.
        Dim dwg As String = Session.Drawing("r.dwg", "VAR UCSORG 5,5,0", "VAR UCSXDIR 0,1,0", "VAR UCSYDIR -1,0,0")
        Dim saved As String = dwg & ".out"
        Session.Run(dwg, "ROTATEUCS", "90", "SAVEAS " & saved)
        ' A further 90 degrees sends X from 0,1,0 to -1,0,0 and Y from -1,0,0 to 0,-1,0, while the
        ' origin stays at 5,5,0.
        Assert.True(SavedVar(saved, "UCSXDIR") = New Point3d(-1, 0, 0))
        Assert.True(SavedVar(saved, "UCSYDIR") = New Point3d(0, -1, 0))
        Assert.True(SavedVar(saved, "UCSORG") = New Point3d(5, 5, 0))
    End Sub
End Class
