/*
 * Disposable wrapper over a native plot progress pointer. Its release step does nothing, so
 * disposing this wrapper leaves the native object alone.
 */
using System;
using EvnoTec.ZaldeLix.Runtime;
#pragma warning disable 1591

namespace EvnoTec.ZaldeLix.PlottingServices {
  [Wrapper( "AcPlPlotProgress" )]
  public class PlotProgress : DisposableWrapper {
    internal unsafe ZcPlPlotProgress* GetImpObj() {
      return (ZcPlPlotProgress*) this.UnmanagedObject.ToPointer();
    }

    internal PlotProgress( IntPtr unmanagedPointer, bool autoDelete )
      : base( unmanagedPointer, autoDelete ) {
    }

    protected override void DeleteUnmanagedObject() {}
  }
}
