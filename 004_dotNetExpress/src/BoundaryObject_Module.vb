' Prompts for an interior point until the editor traces a boundary, or until the user presses Esc
' or Enter. It then appends the last traced object to the current space, first turning a
' non-polyline object into one closed polyline: the object is exploded, its curves are converted
' to polylines, and those are chained at matching endpoints. It also builds a rectangle from that
' object's extents, maps its corners into the UCS rotated by RotationAng, and returns the
' rectangle's extents through the ByRef argument. The UCS is then set to identity. The function
' returns the new ObjectId, or the PromptPointResult when the user quits.
Imports EvnoTec.ZaldeLix.ApplicationServices ' ZaldeLix Document
Imports EvnoTec.ZaldeLix.DatabaseServices ' ZaldeLix Database
Imports EvnoTec.ZaldeLix.EditorInput 'Selection インターフェース、エディタオブジェクト
Imports EvnoTec.ZaldeLix.Geometry 'AddVertexAt ,Point2d 関数

Module BoundaryObject_Module
    ''' <summary>
    ''' 连接两条曲线（都是polyline）
    ''' </summary>
    ''' <param name="pline">被连接的曲线</param>
    ''' <param name="cpl">新增曲线</param>
    ''' <param name="startIdx">新增曲线顶点号</param>
    ''' <param name="endIdx">新增曲线顶点号</param>
    ''' <param name="bAppToStart">附加到？</param>
    Private Sub joinPlines(ByRef pline As Polyline, ByVal cpl As Polyline, ByVal startIdx As Integer, ByVal endIdx As Integer, ByVal bAppToStart As Boolean)
        ' Copies cpl's vertices from startIdx toward endIdx, excluding endIdx. Each copied vertex
        ' goes before the first vertex of pline or after its last vertex. Each bulge is taken for
        ' the direction of travel, from the vertex copied just before to the current one.
        Dim stepDir As Integer = 1
        If startIdx > endIdx Then
            stepDir = -1
        End If

        ' For example, startIdx 1 and endIdx 4 copy vertices 1, 2 and 3, while startIdx 2 and
        ' endIdx -1 copy vertices 2, 1 and 0.
        While startIdx <> endIdx

            Dim pt As Point2d = cpl.GetPoint2dAt(startIdx)
            Dim bulge As Double
            If stepDir = 1 Then
                ' Walking forward, the segment that arrives at startIdx starts at startIdx - 1, so
                ' its bulge is stored there. This is why forward calls begin at 1.
                bulge = cpl.GetBulgeAt(startIdx - 1)
            Else
                ' Walking backward, the segment runs from startIdx + 1 to startIdx, which is
                ' stored at startIdx in the other direction, so its sign flips.
                bulge = -cpl.GetBulgeAt(startIdx)
            End If

            If bAppToStart Then
                ' Inserting at 0 makes the new segment run from pt to the old first vertex,
                ' against the direction of travel, so the bulge is negated.
                pline.AddVertexAt(0, pt, -bulge, 0, 0)
            Else
                ' The bulge of the segment that reaches pt belongs to the current last vertex. It
                ' is set there before pt is added with bulge 0.
                pline.SetBulgeAt(pline.NumberOfVertices - 1, bulge)
                pline.AddVertexAt(pline.NumberOfVertices, pt, 0, 0, 0)
            End If

            startIdx += stepDir
        End While

    End Sub

    ''' <summary>
    ''' 获取pt1,pt2,pt3夹角，有 Pi - 夹角
    ''' </summary>
    ''' <param name="pt1"></param>
    ''' <param name="pt2"></param>
    ''' <param name="pt3"></param>
    ''' <returns></returns>
    Private Function getAngle(ByVal pt1 As Point2d, ByVal pt2 As Point2d, ByVal pt3 As Point2d) As Double
        ' Returns the unsigned angle between segments pt1→pt2 and pt2→pt3, folded into 0..π/2. For
        ' (0,0), (1,0), (2,0) it is 0; for (0,0), (1,0), (1,1) it is π/2; a full reversal gives π,
        ' which folds to 0.
        Dim dAngle As Double

        Dim v1 As Vector2d = New Vector2d(pt2.X - pt1.X, pt2.Y - pt1.Y)
        Dim v2 As Vector2d = New Vector2d(pt3.X - pt2.X, pt3.Y - pt2.Y)
        dAngle = Math.Abs(v1.GetAngleTo(v2))
        If dAngle > (Math.PI / 2) Then
            dAngle = Math.PI - dAngle
        End If

        Return dAngle
    End Function

    ''' <summary>
    ''' 将各种曲线转为 polyline
    ''' </summary>
    ''' <param name="crv">被转的曲线（不是 polyline）</param>
    ''' <returns></returns>
    Private Function convertToPolyline(ByVal crv As Curve) As Polyline
        ' The default Plane is the one that Convert2d projects each 3D point onto to get the 2D
        ' vertices.
        Dim pline As New Polyline()
        Dim pl As New Plane()

        If TypeOf crv Is Line Then
            Dim line As Line = TryCast(crv, Line)
            pline.AddVertexAt(0, line.EndPoint.Convert2d(pl), 0, 0, 0)
            ' The end point is inserted first and the start point is then put in front of it, so
            ' the polyline runs from start to end.
            pline.AddVertexAt(0, line.StartPoint.Convert2d(pl), 0, 0, 0)
            Return pline
        End If

        Try
            Dim prevPt2d, pt2d As Point2d
            ' If building or converting the spline throws, the Catch block samples the curve by
            ' parameter instead.
            Dim pl2d As Polyline = TryCast(crv.Spline.ToPolyline(), Polyline)
            For i As Integer = 0 To pl2d.NumberOfVertices - 1
                pt2d = pl2d.GetPoint2dAt(i)
                ' The first three points and the last point are always kept. Any other point is
                ' kept only when the turn from the last two kept vertices is larger than π/60. For
                ' example, with (0,0) and (1,0) kept, (2,0.01) turns by about 0.01 rad and is
                ' dropped.
                If pline.NumberOfVertices > 2 AndAlso i < pl2d.NumberOfVertices - 1 Then
                    prevPt2d = pline.GetPoint2dAt(pline.NumberOfVertices - 1)
                    Dim prevPt2 As Point2d = pline.GetPoint2dAt(pline.NumberOfVertices - 2)
                    If getAngle(prevPt2, prevPt2d, pt2d) > (Math.PI / 60) Then
                        pline.AddVertexAt(pline.NumberOfVertices, pt2d, pl2d.GetBulgeAt(i), 0, 0)
                    End If
                Else
                    pline.AddVertexAt(pline.NumberOfVertices, pt2d, pl2d.GetBulgeAt(i), 0, 0)
                End If
            Next
        Catch e1 As EvnoTec.ZaldeLix.Runtime.Exception
            ' The default step is one fiftieth of the parameter range. If that step covers less
            ' than 1 unit of length, it is widened to the parameter at distance 1, but never to
            ' more than a third of the range.
            Dim delta As Double = (crv.EndParam - crv.StartParam) / 50.0
            If crv.GetDistanceAtParameter(crv.StartParam + delta) < 1.0 Then
                delta = crv.GetParameterAtDistance(1.0) - crv.StartParam
                If delta > ((crv.EndParam - crv.StartParam) / 3.0) Then
                    delta = (crv.EndParam - crv.StartParam) / 3.0
                End If
            End If
            Dim i As Double = crv.StartParam
            While i < crv.EndParam
                pline.AddVertexAt(pline.NumberOfVertices, crv.GetPointAtParameter(i).Convert2d(pl), 0, 0, 0)
                i += delta
            End While
            ' The end point is added separately, because the loop stops before EndParam whenever
            ' the range is not an exact multiple of delta.
            pline.AddVertexAt(pline.NumberOfVertices, crv.GetPointAtParameter(crv.EndParam).Convert2d(pl), 0, 0, 0)
        End Try
        Return pline
    End Function

    ''' <summary>
    ''' 获取实体中的所有边界
    ''' </summary>
    ''' <param name="ent">实体</param>
    ''' <returns></returns>
    Private Function getBoundPolyline(ByVal ent As Entity) As Polyline

        ' Explodes ent and turns each piece into a polyline. Non-curve pieces are handled by
        ' recursion. The pieces are then chained into one polyline and closed.
        Dim objColl As DBObjectCollection = New DBObjectCollection()
        ent.Explode(objColl)

        Dim allPolylines As List(Of Polyline) = New List(Of Polyline)()
        For Each dbObj As DBObject In objColl
            If Not TypeOf dbObj Is Curve Then
                allPolylines.Add(getBoundPolyline(TryCast(dbObj, Entity)))
                Continue For
            End If

            Dim cur As Curve = TryCast(dbObj, Curve)
            If TypeOf cur Is Polyline Then
                allPolylines.Add(TryCast(cur, Polyline))
            Else
                allPolylines.Add(convertToPolyline(cur))
            End If
        Next

        ' If the explode gave no pieces, an empty polyline is returned.
        If allPolylines.Count = 0 Then
            Return New Polyline(0)
        End If

        ' The first piece seeds the chain. Every other piece is tested against both ends of the
        ' chain.
        Dim retPolyline As Polyline = allPolylines(0)
        allPolylines.RemoveAt(0)
        Dim ind As Integer = 0

        ' After each join, the scan restarts at 0, because the longer chain may now meet pieces
        ' that were skipped before. The loop ends when no piece is left or none of the remaining
        ' ones touches the chain; those are left out.
        While allPolylines.Count > 0 AndAlso ind < allPolylines.Count
            Dim pl As Polyline = allPolylines(ind)

            If pl.StartPoint = retPolyline.StartPoint Then
                ' Shared start points: pl's vertices after vertex 0 are added in front one by one,
                ' so pl goes in reversed ahead of the chain.
                joinPlines(retPolyline, pl, 1, pl.NumberOfVertices, True)
                allPolylines.Remove(pl)
                ind = 0
            Else
                If pl.EndPoint = retPolyline.StartPoint Then
                    ' pl ends where the chain starts: walking pl backward from its second-to-last
                    ' vertex and prepending keeps pl's own order.
                    joinPlines(retPolyline, pl, pl.NumberOfVertices - 2, -1, True)
                    allPolylines.Remove(pl)
                    ind = 0
                Else
                    If pl.StartPoint = retPolyline.EndPoint Then
                        ' pl starts where the chain ends: its vertices after vertex 0 are appended
                        ' in order.
                        joinPlines(retPolyline, pl, 1, pl.NumberOfVertices, False)
                        allPolylines.Remove(pl)
                        ind = 0
                    Else
                        If pl.EndPoint = retPolyline.EndPoint Then
                            ' Shared end points: pl is walked backward from its second-to-last
                            ' vertex and appended, so it is added reversed.
                            joinPlines(retPolyline, pl, pl.NumberOfVertices - 2, -1, False)
                            allPolylines.Remove(pl)
                            ind = 0
                        Else
                            ind += 1
                        End If
                    End If
                End If
            End If
        End While

        ' Closes the ring by repeating vertex 0 when the two ends differ.
        If (retPolyline.StartPoint <> retPolyline.EndPoint) Then
            retPolyline.AddVertexAt(retPolyline.NumberOfVertices, retPolyline.GetPoint2dAt(0), 0, 0, 0)
        End If

        Return retPolyline

    End Function

    ''' <summary>
    ''' 返回边界实体，仅选一条边
    ''' </summary>
    Public Function BoundaryObject(ByVal RotationAng As Double, ByRef HatchBoundExts As Extents3d)
        Dim acRes As Object = Nothing

        'ハッチで使う境界コレクションを確保する（空のコレクション）
        Dim tracedObjs As DBObjectCollection = Nothing
        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database
        Dim ed As Editor = doc.Editor

        Using doc.LockDocument()

            Using tr As Transaction = db.TransactionManager.StartTransaction()
                'TraceBoundaryメソッドを実行する

                Do '連続して実行するため、ループ処理にする
                    ' AllowNone lets Enter return status None, which ends the prompt loop just as
                    ' Esc does.
                    Dim pPtOpt As New PromptPointOptions(vbCrLf + Utils.FromZRX.LoadRes(309, "Select internal point: ")) With {.AllowNone = True}
                    Dim pPtRes As PromptPointResult = ed.GetPoint(pPtOpt)

                    'キーボードから入力、もしくはESCキーを押された場合のみ終了する
                    If pPtRes.Status = PromptStatus.Cancel OrElse pPtRes.Status = PromptStatus.None Then
                        acRes = pPtRes
                        Exit Do
                    End If

                    tracedObjs = ed.TraceBoundary(pPtRes.Value, False)

                    ' それ以外は境界に含まれないため、メッセージを出力する
                    If tracedObjs.Count = 0 Then
                        ed.WriteMessage(Utils.FromZRX.LoadRes(362, "Valid hatch boundary not found." + vbCrLf))
                    End If
                Loop While tracedObjs.Count <= 0
            End Using
        End Using

        Using doc.LockDocument()

            Using acTrans As Transaction = db.TransactionManager.StartTransaction() ' Start the transaction
                ' tracedObjs is Nothing only when the first prompt is cancelled. After a failed
                ' trace it is an empty collection and the loop does not run. In both cases acRes
                ' stays the prompt result and HatchBoundExts is left unchanged.
                If Not tracedObjs Is Nothing Then

                    Dim acBlkTblRec As BlockTableRecord = acTrans.GetObject(HostApplicationServices.WorkingDatabase.CurrentSpaceId, OpenMode.ForWrite)

                    'Define the location of in the BlockTableRecord:
                    Dim blockLocation As ObjectId

                    For n As Integer = 0 To tracedObjs.Count - 1

                        ' Only the last traced object is appended and measured; the earlier ones
                        ' are not added.
                        If (n = tracedObjs.Count - 1) Then

                            Dim curEnt As Entity = TryCast(tracedObjs(n), Entity)
                            If Not TypeOf curEnt Is Polyline Then
                                curEnt = getBoundPolyline(TryCast(tracedObjs(n), Entity))
                            End If
                            blockLocation = acBlkTblRec.AppendEntity(curEnt)
                            acTrans.AddNewlyCreatedDBObject(curEnt, True)
                            acTrans.TransactionManager.QueueForGraphicsFlush()

                            If Not curEnt Is Nothing Then
                                Dim acExtBlk As Extents3d = curEnt.Bounds.GetValueOrDefault()
                                ' These are the four corners of the extents at Z 0: the max
                                ' corner, the min corner, (max X, min Y) and (min X, max Y).
                                Dim pt3dBottomRight As Point3d = New Point3d(acExtBlk.MaxPoint.X, acExtBlk.MaxPoint.Y, 0)
                                Dim pt2dTopLeft As Point3d = New Point3d(acExtBlk.MinPoint.X, acExtBlk.MinPoint.Y, 0)
                                Dim pt2dTopRight As Point3d = New Point3d(pt3dBottomRight.X, pt2dTopLeft.Y, 0)
                                Dim pt2dBottomLeft As Point3d = New Point3d(pt2dTopLeft.X, pt3dBottomRight.Y, 0)

                                Dim CurPolyLine As Polyline = New Polyline()
                                ChangeUCS_Module.RotateUCS(RotationAng)
                                ' With the inverse of the rotated UCS, world corners are mapped
                                ' into UCS coordinates. Starting from a world UCS with RotationAng
                                ' π/2, the world point (10,0) becomes (0,-10).
                                pt3dBottomRight = pt3dBottomRight.TransformBy(Application.DocumentManager.MdiActiveDocument.Editor.CurrentUserCoordinateSystem.Inverse())
                                pt2dTopRight = pt2dTopRight.TransformBy(Application.DocumentManager.MdiActiveDocument.Editor.CurrentUserCoordinateSystem.Inverse())
                                pt2dTopLeft = pt2dTopLeft.TransformBy(Application.DocumentManager.MdiActiveDocument.Editor.CurrentUserCoordinateSystem.Inverse())
                                pt2dBottomLeft = pt2dBottomLeft.TransformBy(Application.DocumentManager.MdiActiveDocument.Editor.CurrentUserCoordinateSystem.Inverse())
                                '设置矩形四个顶点
                                CurPolyLine.AddVertexAt(0, New Point2d(pt2dTopLeft.X, pt2dTopLeft.Y), 0, 0, 0)
                                CurPolyLine.AddVertexAt(1, New Point2d(pt2dTopRight.X, pt2dTopRight.Y), 0, 0, 0)
                                CurPolyLine.AddVertexAt(2, New Point2d(pt3dBottomRight.X, pt3dBottomRight.Y), 0, 0, 0)
                                CurPolyLine.AddVertexAt(3, New Point2d(pt2dBottomLeft.X, pt2dBottomLeft.Y), 0, 0, 0)
                                '闭合多段线
                                CurPolyLine.Closed = True
                                ' The rectangle is built only to be measured; it is never added to
                                ' the database.
                                HatchBoundExts = CurPolyLine.Bounds.GetValueOrDefault()
                                ' The UCS is left as world after this call, whatever it was
                                ' before.
                                Application.DocumentManager.MdiActiveDocument.Editor.CurrentUserCoordinateSystem = Matrix3d.Identity
                            End If
                            acRes = blockLocation
                        End If
                    Next
                    acTrans.Commit()
                End If
            End Using

        End Using

        Return acRes
    End Function

End Module
