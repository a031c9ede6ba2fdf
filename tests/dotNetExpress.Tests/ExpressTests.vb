Imports System.IO
Imports System.Text
Imports System.Xml.Linq
Imports System.Xml.XPath
Imports EvnoTec.ZaldeLix.ApplicationServices
Imports EvnoTec.ZaldeLix.Runtime
Imports Xunit

''' <summary>
''' A plug-in author's command that exports a reference report the way the Reference Manager does:
''' a host drawing, its xref, and the xref's own fonts nested under it.
''' </summary>
Public Class ReportCommands
    <CommandMethod("DX_XMLREPORT")>
    Public Shared Sub XmlReport()
        Dim res = Application.DocumentManager.MdiActiveDocument.Editor.GetString(vbLf & "Report file: ")
        Dim font As New XmlObjectData.Reference() With {.type = "Fonts", .status = "Not Found", .filename = "txt.shx", .referenceName = "Standard"}
        Dim xref As New XmlObjectData.Reference() With {.type = "Xrefs", .status = "Resolved", .filename = "a.dwg", .referenceName = "A", .hostDrawing = "host.dwg"}
        xref.References.Add(New XmlObjectData.References() With {.type = "Fonts", .reference = New List(Of XmlObjectData.Reference) From {font}})
        Dim dwg As New XmlObjectData.Drawing() With {.filename = "host.dwg"}
        dwg.References.Add(New XmlObjectData.References() With {.type = "Xrefs", .reference = New List(Of XmlObjectData.Reference) From {xref}})
        Dim report As New XmlObjectData.Report()
        report.Drawings.Add(dwg)
        Call New XmlObjectData.XmlHelper().XmlSerializeToFile(report, res.StringResult, Encoding.UTF8)
    End Sub
End Class

Public Class ExpressTests
    <Fact>
    Public Sub XmlExportNestsAReferencesOwnReferencesAndWritesEveryAttribute()
        Dim file As String = Path.Combine(Path.GetTempPath(), "dx" & Guid.NewGuid().ToString("N") & ".xml")
        Session.Run(Nothing, "DX_XMLREPORT", file)
        Dim text As String = System.IO.File.ReadAllText(file)
        Dim font As XElement = XDocument.Parse(text).XPathSelectElement("/Report/Drawings/Drawing[@filename='host.dwg']/References[@type='Xrefs']/reference[@status='Resolved']/References[@type='Fonts']/reference")
        Assert.Equal("txt.shx", font.Attribute("filename").Value)
        Assert.Equal("", font.Attribute("foundPath").Value)
        Assert.Contains(vbCrLf & "    <Drawings>", text)
    End Sub

    <Fact>
    Public Sub GetUCSTransformMovesByTheFilesInsertionBaseOrIsIdentity()
        Dim dwg As String = Session.Drawing("block.dwg", "VAR INSBASE 5,7,0")
        Dim text As String = Session.Run(Nothing, "GETUCSTRANSFORM", dwg, "GETUCSTRANSFORM", dwg & ".none")
        Assert.Contains("Transform: ((1,0,0,5),(0,1,0,7),(0,0,1,0),(0,0,0,1))", text)
        Assert.Contains("Transform: ((1,0,0,0),(0,1,0,0),(0,0,1,0),(0,0,0,1))", text)
    End Sub
End Class
