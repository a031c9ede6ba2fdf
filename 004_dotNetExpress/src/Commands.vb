Imports EvnoTec.ZaldeLix.ApplicationServices
Imports EvnoTec.ZaldeLix.DatabaseServices
Imports EvnoTec.ZaldeLix.EditorInput
Imports EvnoTec.ZaldeLix.Geometry
Imports EvnoTec.ZaldeLix.Runtime

<Assembly: CommandClass(GetType(Commands))>

''' <summary>
''' The plug-in's commands: each asks for the parameters of one tool and runs it.
''' </summary>
Public Class Commands
    <CommandMethod("REFMANAGER")>
    Public Shared Sub RefManager()
        ' A new FormContainer is built on each run, so the Reference Manager starts with fresh
        ' state every time the command is used.
        Application.ShowModalDialog(New dotNetExpress.FormContainer())
    End Sub

    <CommandMethod("ARRAYOBJECT")>
    Public Shared Sub ArrayObjectCmd()
        Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
        Dim entRes As PromptEntityResult = ed.GetEntity(vbLf & "Select object to array: ")
        ' Each prompt returns at once on any status but OK, so cancelling at any step arrays
        ' nothing and prints no count.
        If entRes.Status <> PromptStatus.OK Then Return
        Dim angRes As PromptDoubleResult = ed.GetAngle(vbLf & "Angle of the columns: ")
        If angRes.Status <> PromptStatus.OK Then Return
        Dim colRes As PromptDoubleResult = ed.GetDouble(vbLf & "Column offset: ")
        If colRes.Status <> PromptStatus.OK Then Return
        Dim rowRes As PromptDoubleResult = ed.GetDouble(vbLf & "Row offset: ")
        If rowRes.Status <> PromptStatus.OK Then Return
        Dim nRowRes As PromptIntegerResult = ed.GetInteger(vbLf & "Number of rows: ")
        If nRowRes.Status <> PromptStatus.OK Then Return
        Dim nColRes As PromptIntegerResult = ed.GetInteger(vbLf & "Number of columns: ")
        If nColRes.Status <> PromptStatus.OK Then Return
        ' The call takes the angle before the entity and the row count before the column count, an
        ' order unlike the prompts', so keep the argument positions straight when changing either
        ' side.
        ArrayObject(angRes.Value, entRes.ObjectId, colRes.Value, rowRes.Value, nRowRes.Value, nColRes.Value)
        ' The count leaves out the original: for 2 rows by 3 columns the tests read "5 copies
        ' added.", the grid's six places less the one already there.
        ed.WriteMessage(vbLf & acDBObjCollLvlsID.Count & " copies added." & vbLf)
    End Sub

    <CommandMethod("BOUNDARYOBJECT")>
    Public Shared Sub BoundaryObjectCmd()
        Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
        Dim angRes As PromptDoubleResult = ed.GetAngle(vbLf & "Angle of the extents: ")
        If angRes.Status <> PromptStatus.OK Then Return
        Dim exts As Extents3d
        ' BoundaryObject fills exts; with the UCS already turned 90 degrees and an answer of 30, a
        ' 10-unit square at the origin gives extents (-5,-13.66) to (8.66,0).
        Dim res As Object = BoundaryObject(angRes.Value, exts)
        ' Any result other than an ObjectId prints nothing; in the tests, answering the point
        ' prompt with Enter leaves no Boundary line.
        If TypeOf res Is ObjectId Then
            ed.WriteMessage(vbLf & "Boundary " & res.ToString() & ", extents " & exts.MinPoint.ToString() & " " & exts.MaxPoint.ToString() & vbLf)
        End If
    End Sub

    <CommandMethod("ROTATEUCS")>
    Public Shared Sub RotateUCSCmd()
        Dim angRes As PromptDoubleResult = Application.DocumentManager.MdiActiveDocument.Editor.GetAngle(vbLf & "Rotation angle: ")
        If angRes.Status <> PromptStatus.OK Then Return
        ' Both axes turn and the origin stays: a UCS with X along 0,1,0 turned by 90 gets X along
        ' -1,0,0 and Y along 0,-1,0.
        RotateUCS(angRes.Value)
    End Sub

    <CommandMethod("GETUCSTRANSFORM")>
    Public Shared Sub GetUCSTransformCmd()
        Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
        Dim fileRes As PromptResult = ed.GetString(vbLf & "Drawing file: ")
        If fileRes.Status <> PromptStatus.OK Then Return
        ' A drawing whose insertion base is 5,7,0 gives a translation by (5,7,0); a path with no
        ' drawing behind it gives the identity matrix.
        ed.WriteMessage(vbLf & "Transform: " & getUCSTransform(fileRes.StringResult).ToString() & vbLf)
    End Sub
End Class
