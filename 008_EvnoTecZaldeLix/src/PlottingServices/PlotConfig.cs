/*
 * Sealed wrapper over a native plot configuration pointer. It offers only the typed GetImpObj cast
 * and is created through its internal constructor.
 */
using EvnoTec.ZaldeLix.Runtime;
#pragma warning disable 1591

namespace EvnoTec.ZaldeLix.PlottingServices {
  [Wrapper( "AcPlPlotConfig" )]
  public sealed class PlotConfig : RXObject {

    internal unsafe ZcPlPlotConfig* GetImpObj() {
      return (ZcPlPlotConfig*) this.UnmanagedObject.ToPointer();
    }

    internal PlotConfig( System.IntPtr unmanagedPointer, bool autoDelete )
      : base( unmanagedPointer, autoDelete ) {
    }
  }
}
