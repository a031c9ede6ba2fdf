/*
 * Read-only view of a native plot page summary. Each property calls its Module1 function on the
 * wrapped pointer every time it is read, so no value is cached and each read reflects the native
 * object at that moment.
 */
using System;
using EvnoTec.ZaldeLix.Runtime;
#pragma warning disable 1591

namespace EvnoTec.ZaldeLix.PlottingServices {
  [Wrapper( "AcPlPlotPageInfo" )]
  public sealed class PlotPageInfo : RXObject {

    internal unsafe ZcPlPlotPageInfo* GetImpObj() {
      return (ZcPlPlotPageInfo*) this.UnmanagedObject.ToPointer();
    }

    internal PlotPageInfo(System.IntPtr unmanagedPointer, bool autoDelete )
      : base( unmanagedPointer, autoDelete ) {
    }
    public unsafe int EntityCount { get { return Module1.PlotPageInfoEntityCount( GetImpObj() ); } }
    public unsafe int RasterCount { get { return Module1.PlotPageInfoRasterCount( GetImpObj() ); } }
    public unsafe int OleObjectCount { get { return Module1.PlotPageInfoOleObjectCount( GetImpObj() ); } }
    public unsafe int GradientCount { get { return Module1.PlotPageInfoGradientCount( GetImpObj() ); } }
    /// <summary>
    /// Returned as a plain int and not mapped to an enum, so callers interpret the number
    /// themselves.
    /// </summary>
    public unsafe int ShadedViewportType { get { return Module1.PlotPageInfoShadedViewportType( GetImpObj() ); } }
  }
}
