/*
 * Declares HostAppServices, which has no members and cannot be instantiated because its only
 * constructor is private, and PlotLogger, a disposable handle over a native logger pointer.
 */
using System;
using EvnoTec.ZaldeLix.Runtime;

#pragma warning disable 1591

namespace EvnoTec.ZaldeLix.PlottingServices {
  [Wrapper( "AcPlHostAppServices" )]
	public sealed class HostAppServices {
    private HostAppServices() {}
	}

  [Wrapper( "AcPlPlotLogger" )]
  public class PlotLogger : DisposableWrapper {
    internal unsafe ZcPlPlotLogger* GetImpObj() {
      return (ZcPlPlotLogger*) this.UnmanagedObject.ToPointer();
    }
    internal PlotLogger( IntPtr unmanagedPointer, bool autoDelete )
      : base( unmanagedPointer, autoDelete ) {
    }
  }
}
