// Stand-in for the CAD program's native types that the managed API names in its signatures (the
// CAD's own headers, Win32/MFC/ATL and the C++ runtime are not rebuilt here). Most are opaque:
// the API only passes their pointers back to the host.
#pragma warning disable CS0169, CS0649
using System;
using System.Runtime.InteropServices;

namespace Zcad
{
    public enum PromptStatus { eCancel = -5002, eError = -5001, eKeyword = -5005, eNone = 5000, eNormal = 5100, eModeless = 5027, eOther = 5028 }
    /// <summary>
    /// Only three error codes are declared here, while the CAD API's ErrorStatus has many more. Any
    /// other integer still converts to this enum, but it has no name.
    /// </summary>
    public enum ErrorStatus { eOk = 0, eNotApplicable = 3, eInvalidInput = 5 }
}

namespace ZcAp
{
    public enum DocLockMode { kNone = 0, kAutoWrite = 1, kNotLocked = 2, kWrite = 4, kProtectedAutoWrite = 20, kRead = 32, kXWrite = 64 }
}

namespace ZcDb
{
    public enum Planarity { kNonPlanar = 0, kPlanar = 1, kLinear = 2 }
}

public unsafe struct HWND__ { private int unused; }
public unsafe struct HICON__ { private int unused; }
public unsafe struct HKEY__ { private int unused; }
public unsafe struct HDC__ { private int unused; }
public unsafe struct IDispatch { private IntPtr vtbl; }
public unsafe struct IUnknown { private IntPtr vtbl; }
/// <summary>An OLE variant: its type at 0 and its value at 8.</summary>
public unsafe struct tagVARIANT { public short vt; private fixed byte reserved[6]; public IntPtr value; private IntPtr extra; }
public unsafe struct IZcadDocument { private IntPtr vtbl; }
public unsafe struct IZcadDocuments { private IntPtr vtbl; }
/// <summary>
/// Here the window handle comes right after the vtable pointer. In MFC, CWnd also inherits
/// CCmdTarget's data members, which sit between the vtable pointer and m_hWnd.
/// </summary>
public unsafe struct CWnd { private IntPtr vtbl; public HWND__* m_hWnd; }
public unsafe struct CView { private IntPtr vtbl; public HWND__* m_hWnd; }

public unsafe struct ZcRxObject { private IntPtr vtbl; }
public unsafe struct ZcRxClass { private IntPtr vtbl; }
public unsafe struct ZcApDocument { private IntPtr state; }
public unsafe struct ZcApDocumentIterator { private IntPtr state; }
public unsafe struct ZcApDocManagerReactor { private IntPtr vtbl; }
public unsafe struct ZcEditorReactor { private IntPtr vtbl; }
public unsafe struct ZcTransactionManager { private IntPtr state; }
public unsafe struct ZcDbDatabase { private IntPtr state; }
public unsafe struct ZcDbObject { private IntPtr state; }
public unsafe struct ZcDbEntity { private IntPtr state; }
public unsafe struct ZcDbObjectId { public int m_id; }
public unsafe struct ZcDbSubentId { private int type; private int index; }
public unsafe struct ZcDbFullSubentPath { private IntPtr state; }
public unsafe struct ZcDbDimData { private IntPtr state; }
public unsafe struct ZcGePoint3d { public double x, y, z; }
public unsafe struct ZcGeVector3d { public double x, y, z; }
public unsafe struct ZcGeMatrix3d { public fixed double entry[16]; }
public unsafe struct ZcGePlane { private IntPtr state; }
public unsafe struct ZcGeCurve3d { private IntPtr vtbl; }
public unsafe struct ZcGiWorldDraw { private IntPtr vtbl; }
public unsafe struct ZcGiViewportDraw { private IntPtr vtbl; }
public unsafe struct ZcGiDrawable
{
    private IntPtr vtbl;
    public enum DrawableType { kGeometry = 0, kDistantLight = 1, kPointLight = 2, kSpotLight = 3 }
}
public unsafe struct ZcEdJig
{
    private IntPtr vtbl;
    public enum DragStatus { Modeless = -17, NoChange = -6, Cancel = -4, Other = -3, Null = -5, Normal = 0, KW1 = 1, KW2 = 2, KW3 = 3, KW4 = 4, KW5 = 5, KW6 = 6, KW7 = 7, KW8 = 8, KW9 = 9 }
}
/// <summary>
/// An input point as the host hands it to point monitors and filters. The managed API reads the
/// first fields at fixed offsets: draw context 0, computed flag 8, history bits 12, osnap mask 36,
/// osnap overrides 44, tooltip text 84.
/// </summary>
[StructLayout(LayoutKind.Explicit, Size = 144)]
public unsafe struct ZcEdInputPoint_Zrx
{
    [FieldOffset(0)] public IntPtr drawContext;
    [FieldOffset(8)] public byte pointComputed;
    [FieldOffset(12)] public int history;
    [FieldOffset(36)] public int osnapMask;
    [FieldOffset(44)] public int osnapOverrides;
    [FieldOffset(48)] public ZcGePoint3d computedPoint;
    [FieldOffset(84)] public char* toolTipText;
    [FieldOffset(96)] public ZcGePoint3d rawPoint;
    [FieldOffset(120)] public ZcGePoint3d lastPoint;
}
public unsafe struct ZcEdInputPointMonitor { private IntPtr vtbl; }
public unsafe struct ZcEdInputPointMonitorResult_Zrx { private IntPtr state; }
/// <summary>What a point filter hands back: a new point, whether to ask again, a glyph and a tooltip.</summary>
public unsafe struct ZcEdInputPointFilterResult
{
    public ZcGePoint3d newPoint;
    public int newPointSet;
    public int displayObjectSnapGlyph;
    public int retry;
    public char* toolTipText;
}
public unsafe struct ZcEdSelectionSetService { private IntPtr state; }
public unsafe struct ZcMgJig { private IntPtr vtbl; }
public unsafe struct ZcMgJigEntity { private IntPtr vtbl; }
public unsafe struct ZcMgEntityJig { private IntPtr vtbl; }
public unsafe struct ZcMgDrawJig { private IntPtr vtbl; }
public unsafe struct ZcApStatusBar { private IntPtr state; }
public unsafe struct ZcStatusBarItem { public void* vtbl; internal IntPtr state; }
public unsafe struct ZcPane { public void* vtbl; internal IntPtr state; }
public unsafe struct ZcTrayItem { public void* vtbl; internal IntPtr state; }
public unsafe struct CZdUiTabExtensionManager { private IntPtr state; }
public unsafe struct CZdUiPalette { public void* vtbl; public HWND__* m_hWnd; internal IntPtr state; }
public unsafe struct ZcString { private IntPtr state; }
public unsafe struct ZcGsView { private IntPtr state; }
public unsafe struct ZcGsManager { private IntPtr state; }
public unsafe struct ZcGsReactor { private IntPtr vtbl; }
public unsafe struct ZcGsClassFactory { private IntPtr vtbl; }
public unsafe struct ZcPlObject { private IntPtr state; }
public unsafe struct ZcPlDSDData { private IntPtr state; }
public unsafe struct ZcPlDSDEntry
{
    private IntPtr state;
    public enum SheetType { kSingleDWF = 0, kMultiDWF = 1, kOriginalDevice = 2, kSingleDWFx = 3, kMultiDWFx = 4, kSinglePDF = 5, kMultiPDF = 6 }
}
public unsafe struct ZcPlPlotEngine { private IntPtr vtbl; }
public unsafe struct ZcPlPlotInfo { private IntPtr state; }
public unsafe struct ZcPlPlotPageInfo { public int entityCount, rasterCount, oleObjectCount, gradientCount, shadedViewportType; }
public unsafe struct ZcPlPlotConfig { private IntPtr state; }
public unsafe struct ZcPlPlotLogger { private IntPtr vtbl; }
public unsafe struct ZcPlPlotProgressDialog { private IntPtr vtbl; }
public unsafe struct ZcPlPlotProgress
{
    private IntPtr vtbl;
    public enum PlotCancelStatus { kPlotContinue = 0, kPlotCanceledByCaller = 1, kPlotCanceledByCancelAllButton = 2 }
    public enum SheetCancelStatus { kSheetContinue = 0, kSheetCanceledByCancelButton = 1, kSheetCanceledByCancelAllButton = 2, kSheetCanceledByCaller = 3 }
}
public unsafe struct ZcPlPlotReactor
{
    private IntPtr vtbl;
    public enum PlotType { kPlot = 0, kPreview = 1, kBackgroundPackaging = 2, kBackgroundPlot = 3 }
}
public unsafe struct ZCPL_PREVIEWENDPLOT { public int nStatus; }
public unsafe struct ZcPublishReactor { private IntPtr vtbl; }
public unsafe struct ZcPublishUIReactor { private IntPtr vtbl; }
public unsafe struct ZcPublishReactorInfo { public char* dwfFileName; public char* dwfPassword; public char* tempDwfFileName; public bool isMultiSheetDwf; }
public unsafe struct ZcPublishUIReactorInfo { public ZcPlDSDData* dsdData; public bool jobWillPublishInBackground; }
public unsafe struct ZcPublishBeginJobInfo { public ZcPlDSDData* dsdData; public ZcPlPlotLogger* plotLogger; public bool jobWillPublishInBackground; }
public unsafe struct ZcPublishBeforeJobInfo { public ZcPlDSDData* dsdData; public bool jobWillPublishInBackground; }
public unsafe struct ZcPublishAggregationInfo { public ZcPlPlotLogger* plotLogger; public char* dwfFileName; public char* dwfPassword; }
public unsafe struct ZcPublishSheetInfo { public ZcPlDSDEntry* dsdEntry; public ZcPlPlotLogger* plotLogger; public char* uniqueId; }
public unsafe struct ZcDMMReactor { private IntPtr vtbl; }
public unsafe struct ZcDMMNode { private IntPtr state; }
public unsafe struct ZcDMMWideString { private IntPtr state; }
public unsafe struct ZcDMMXMLAttribute { private IntPtr state; }
public unsafe struct ZcDMMResourceInfo { private IntPtr state; }
public unsafe struct ZcDMMEPlotProperty { private IntPtr state; }
public unsafe struct ZcDMMEPlotProperties { private IntPtr state; }
public unsafe struct ZcDMMSheetReactorInfo { public ZcDbDatabase* database; public ZcPlPlotLogger* plotLogger; public ZcDbObjectId plotLayoutId; public int plotRotation, plotPaperUnit; public ZcPlPlotReactor.PlotType plotType; }
public unsafe struct ZcDMMEntityReactorInfo { public ZcDbEntity* entity; public ZcPlPlotLogger* plotLogger; public char* uniqueEntityId; public ZcDbObjectId effectiveBlockLayerId; public bool isCancelled; }
public unsafe struct ZcMg3dDwfNavigationTreeNode { private IntPtr state; }
public unsafe struct Zc3dDwfNavTreeNode { private IntPtr state; }
public unsafe struct ZcNameValuePair { private IntPtr name; private IntPtr value; }
