/*
 * Disposable wrapper over a native plot engine pointer. CopyFromUnmanagedObject returns an owned
 * wrapper around a new 4-byte block from Module1.@new, or around a null pointer when @new returns
 * null. Destroy simply calls Dispose.
 */
using System;
using EvnoTec.ZaldeLix.Runtime;

#pragma warning disable 1591

namespace EvnoTec.ZaldeLix.PlottingServices {
  [Wrapper( "AcPlPlotEngine" )]
  public class PlotEngine : DisposableWrapper {

    internal unsafe ZcPlPlotEngine* GetImpObj() {
      return (ZcPlPlotEngine*) this.UnmanagedObject.ToPointer();
    }

    internal PlotEngine( System.IntPtr unmanagedPointer, bool autoDelete )
      : base( unmanagedPointer, autoDelete ) {
    }

    public static unsafe PlotEngine CopyFromUnmanagedObject( System.IntPtr unmanagedPointer ) {
      ZcPlPlotEngine* retVal = (ZcPlPlotEngine*) Module1.@new( 4 );

      try {
        if( retVal != null ) {
          unmanagedPointer.ToPointer();
          retVal = (ZcPlPlotEngine*) retVal;
        } else {
          retVal = null;
        }
      } catch {
        Module1.delete( retVal );
        throw;
      }
      return new PlotEngine( new System.IntPtr( retVal ), true );
    }

    public void Destroy() { if( this != null ) { this.Dispose(); } }
  }
}
