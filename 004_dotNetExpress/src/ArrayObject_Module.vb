Imports EvnoTec.ZaldeLix.DatabaseServices 'Clase principal que controla
'los elementos y objetos de la base de datos, la geometría
'se guarda como entidades y son clases derivadas de esta
Imports EvnoTec.ZaldeLix.ApplicationServices 'Document i application
Imports EvnoTec.ZaldeLix.Runtime 'Command Reflection i exception
Imports EvnoTec.ZaldeLix.Geometry 'Point3d ...
Imports EvnoTec.ZaldeLix.EditorInput 'Select Object, entity selection ...

''' <summary>
''' Copies one entity into a grid. ArrayObject sets acDBObjCollLvlsID to a new collection on every
''' call, holding the IDs of every copy appended by that call.
''' </summary>
Module ArrayObject_Module
    '定义一个对象collection,用于保存对象id
    Public acDBObjCollLvlsID As ObjectIdCollection

    '阵列选中的Object
    Public Sub ArrayObject(ByVal RotationAng As Double, ByVal InsertedBlockID As ObjectId, ByVal ColumnOffset As Double, ByVal RowOffset As Double, ByVal nRows As Integer, ByVal nColumns As Integer)
        Dim acActiveDoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim acCurDb As Database = acActiveDoc.Database
        Dim acCurEd As Editor = acActiveDoc.Editor
        acDBObjCollLvlsID = New ObjectIdCollection()

        Using acActiveDoc.LockDocument()

            Using acTrans As Transaction = acCurDb.TransactionManager.StartTransaction() ' Start the transaction
                ' Copies go into the current space of the working database.
                Dim acBlkTblRec As BlockTableRecord = acTrans.GetObject(HostApplicationServices.WorkingDatabase.CurrentSpaceId, OpenMode.ForWrite)

                Dim acEntBlock As Entity = acTrans.GetObject(InsertedBlockID, OpenMode.ForWrite)
                ' Only the extents' corner is used as the base point. It cancels out of every
                ' displacement, so only the angles and offsets decide where copies land.
                Dim acExtBlk As Extents3d = acEntBlock.Bounds.GetValueOrDefault()
                Dim pt3dBottomLeft As Point3d = New Point3d(acExtBlk.MinPoint.X, acExtBlk.MinPoint.Y, acExtBlk.MinPoint.Z)
                Dim pt2dTopLeft As Point2d = New Point2d(acExtBlk.MinPoint.X, acExtBlk.MaxPoint.Y)
                Dim dDirAng As Double = RotationAng

                Dim ColLvlsObjColl As DBObjectCollection
                Dim ClmnLvlsObjColl As DBObjectCollection
                Dim acEntClone As Entity
                Dim RowLvlsObjColl As DBObjectCollection

                ColLvlsObjColl = New DBObjectCollection()
                ColLvlsObjColl.Add(acEntBlock)
                Dim iclCount As Integer
                ' The original is column 0; copies 1 to nColumns - 1 go beside it.
                For iclCount = 1 To nColumns - 1
                    acEntClone = acEntBlock.Clone
                    ColLvlsObjColl.Add(acEntClone)
                    CalPtMove(pt2dTopLeft, dDirAng, ColumnOffset, iclCount, acEntClone, acBlkTblRec, acTrans)
                Next

                Dim irwCount As Integer
                Dim acEntClone2 As Entity
                Dim dCol90Ang As Double = Math.PI / 2
                ' Rows run perpendicular to columns, at the column angle plus 90 degrees.
                dDirAng = dDirAng + dCol90Ang
                ClmnLvlsObjColl = New DBObjectCollection()
                For Each EntCloneObj As DBObject In ColLvlsObjColl
                    ClmnLvlsObjColl.Add(EntCloneObj)
                Next


                ' The original and each column copy are row 0 and get rows 1 to nRows - 1: nRows ×
                ' nColumns - 1 new entities, 5 for nColumns = 3 and nRows = 2.
                For Each tmpEnt As Entity In ColLvlsObjColl
                    For irwCount = 1 To nRows - 1
                        acEntClone2 = tmpEnt.Clone
                        ClmnLvlsObjColl.Add(acEntClone2)
                        CalPtMove(pt2dTopLeft, dDirAng, RowOffset, irwCount, acEntClone2, acBlkTblRec, acTrans)
                    Next
                Next
                acTrans.Commit()

            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Moves the clone dOffset × nCount along dArrayAng, then appends it and registers it
    ''' with the transaction. For offset 10, count 3 and angle 0, the move is (30, 0, 0).
    ''' </summary>
    Private Sub CalPtMove(ByVal acPt2dArrayBase As Point2d, ByVal dArrayAng As Double, ByVal dOffset As Double, ByVal nCount As Double, ByVal acEntClone As Entity, ByVal ZcBlkTblRec As BlockTableRecord, ByVal ZcTrans As Transaction)
        Dim acPt2dBCornerFinal As Point2d = PolarPoints(acPt2dArrayBase, dArrayAng, dOffset * nCount)
        Dim acVecFinal As Vector2d = acPt2dArrayBase.GetVectorTo(acPt2dBCornerFinal)
        Dim acVec3dFinal As Vector3d = New Vector3d(acVecFinal.X, acVecFinal.Y, 0)

        acEntClone.TransformBy(Matrix3d.Displacement(acVec3dFinal))
        acDBObjCollLvlsID.Add(ZcBlkTblRec.AppendEntity(acEntClone))
        ZcTrans.AddNewlyCreatedDBObject(acEntClone, True)

        nCount = nCount + 1

    End Sub

    ''' <summary>
    ''' Point dDist away from pPt at dAng radians, counter-clockwise from +X. For (1,1), π/2 and 5,
    ''' the result is about (1,6).
    ''' </summary>
    Public Function PolarPoints(ByVal pPt As Point2d, ByVal dAng As Double, ByVal dDist As Double) As Object
        Return New Point2d(pPt.X + (dDist * Math.Cos(dAng)), pPt.Y + (dDist * Math.Sin(dAng)))
    End Function

End Module
