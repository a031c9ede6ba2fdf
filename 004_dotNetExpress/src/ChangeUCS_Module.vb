Imports EvnoTec.ZaldeLix.DatabaseServices 'Clase principal que controla
'los elementos y objetos de la base de datos, la geometría
'se guarda como entidades y son clases derivadas de esta
Imports EvnoTec.ZaldeLix.ApplicationServices 'Document i application
Imports EvnoTec.ZaldeLix.Runtime 'Command Reflection i exception
Imports EvnoTec.ZaldeLix.Geometry 'Point3d ...
Imports EvnoTec.ZaldeLix.EditorInput 'Select Object, entity selection ...

Module ChangeUCS_Module
    ''' <summary>
    ''' RotationAng is in radians. The UCS origin is kept, and both of the database's current UCS axes
    ''' turn by RotationAng about Z. With RotationAng 0 the UCS stays as it is.
    ''' </summary>
    Public Sub RotateUCS(ByVal RotationAng As Double)
        Dim acActiveDoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim acCurDb As Database = acActiveDoc.Database
        Dim acCurEd As Editor = acActiveDoc.Editor

        'Get the UCS location and orientation information
        Dim acVec2DUcsxdir As Vector2d = New EvnoTec.ZaldeLix.Geometry.Vector2d(acCurDb.Ucsxdir.X, acCurDb.Ucsxdir.Y)
        Dim dUcsAng As Double = acVec2DUcsxdir.Angle
        Dim acPt3dUcsOrg As Point3d = acCurDb.Ucsorg
        Dim acVec3dNewUcsxdir As Vector3d = New Vector3d(acCurDb.Ucsxdir.X * Math.Cos(RotationAng) - acCurDb.Ucsxdir.Y * Math.Sin(RotationAng),
                                                          acCurDb.Ucsxdir.X * Math.Sin(RotationAng) + acCurDb.Ucsxdir.Y * Math.Cos(RotationAng), 0)
        Dim acVec3dNewUcsydir As Vector3d = New Vector3d(acCurDb.Ucsydir.X * Math.Cos(RotationAng) - acCurDb.Ucsydir.Y * Math.Sin(RotationAng),
                                                         acCurDb.Ucsydir.X * Math.Sin(RotationAng) + acCurDb.Ucsydir.Y * Math.Cos(RotationAng), 0)
        ' The Z axis is the cross product, so it stays perpendicular to both new in-plane axes.
        Dim acVec3dUcsZ As Vector3d = acVec3dNewUcsxdir.CrossProduct(acVec3dNewUcsydir)

        'Define the new UCS by rotating the current UCS
        Dim acMatNewUcsBase As Matrix3d = Matrix3d.AlignCoordinateSystem(Point3d.Origin, Vector3d.XAxis,
        Vector3d.YAxis, Vector3d.ZAxis, acPt3dUcsOrg, acVec3dNewUcsxdir, acVec3dNewUcsydir,
        acVec3dUcsZ)

        'Set the new UCS to be current
        acCurEd.CurrentUserCoordinateSystem = acMatNewUcsBase

    End Sub

    ''' <summary>
    ''' 获取指定文件中的UCS
    ''' </summary>
    ''' <param name="filename">块文件名</param>
    ''' <returns></returns>
    Public Function getUCSTransform(ByVal filename As String) As Matrix3d
        ' Returns a translation by the file's insertion base point. A file that fails to read
        ' yields Identity, which cannot be told apart from a base point at the origin.
        Dim db As New Database()
        Try
            ' Opens with read sharing and code-page conversion allowed, and passes an empty
            ' password.
            db.ReadDwgFile(filename, System.IO.FileShare.Read, True, "")
            Dim vDwgInsertPoint As Point3d = db.Insbase
            ' create a Matrix3d to move the clone
            Return Matrix3d.Displacement(New Vector3d(vDwgInsertPoint.X, vDwgInsertPoint.Y, vDwgInsertPoint.Z))
        Catch ex As EvnoTec.ZaldeLix.Runtime.Exception
            Return Matrix3d.Identity
        Finally
            db.Dispose()
        End Try
    End Function

End Module
