// Stand-in for the CAD's native types (not rebuilt here) that the render module's extern signatures name; opaque, no members are called.
using System;

namespace ArWrapX64
{
    public struct AcGePoint3d { public double x, y, z; }
    public struct AcGeVector3d { public double x, y, z; }
    public unsafe struct AcGeMatrix3d { public fixed double entry[16]; }
    public struct AcGeLine3d { }
    public struct AcGeLinearEnt3d { }
    public struct AcGeTol { public double equalPoint, equalVector; }
    public struct AcDbObjectId { public IntPtr m_Stub; }
    public struct AcDbStub { }
    public struct AcDbObject { }
    public struct AcDbEntity { }
    public struct AcDbPolyline { }
    public struct AcDbDatabase { }
    public struct AcDbDictionary { }
    public struct AcDbDictionaryIterator { }
    public struct AcDbHostApplicationServices { }
    public struct AcDbLayerTable { }
    public struct AcDbLayerTableIterator { }
    public struct AcDbLayerTableRecord { }
    public struct AcDbSymbolTableIterator { }
    public struct AcDbSymbolTableRecord { }
    public struct AcGiCommonDraw { }
    public struct AcGiGeometry { }
    public struct AcGiVertexData { }
    public struct AcGiMapper { public enum Projection { kPlanar, kBox, kCylinder, kSphere } }
    public struct AcRxClass { }
    public struct AcRxObject { }
    public struct AcApDocManager { }
    public struct resbuf { public IntPtr rbnext; public short restype; }

    /// <summary>
    /// Only eOk is defined in this stub, unlike the CAD's own Acad::ErrorStatus, which lists many
    /// error codes besides eOk.
    /// </summary>
    public static class Acad { public enum ErrorStatus { eOk = 0 } }
    public static class AcDb { public enum OpenMode { kForRead = 0, kForWrite = 1, kForNotify = 2 } }
}
