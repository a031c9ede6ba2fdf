using System;
using EvnoTec.ZaldeLix.Runtime;
#pragma warning disable 1591

namespace EvnoTec.ZaldeLix.PlottingServices {
  /// <summary>
  /// The layout a plot document or page is plotting, as the plot notifications hand it on.
  /// </summary>
  [Wrapper( "AcPlPlotInfo" )]
  public sealed class PlotInfo : RXObject {
    internal unsafe ZcPlPlotInfo* GetImpObj() {
      return (ZcPlPlotInfo*) this.UnmanagedObject.ToPointer();
    }

    internal PlotInfo( IntPtr unmanagedPointer, bool autoDelete )
      : base( unmanagedPointer, autoDelete ) {
    }
  }
}
