/*
 * Disposable wrapper over a native record of how a plot preview ended. Status reads the first int
 * of the record and casts it to PreviewEndPlotStatus, and release deletes the record with
 * Module1.delete.
 */
using System;
using EvnoTec.ZaldeLix.Runtime;
#pragma warning disable 1591

namespace EvnoTec.ZaldeLix.PlottingServices {
  [Wrapper( "ACPL_PREVIEWENDPLOT" )]
  public sealed class PreviewEndPlotInfo : DisposableWrapper {

    internal unsafe ZCPL_PREVIEWENDPLOT* GetImpObj() {
      return (ZCPL_PREVIEWENDPLOT*) this.UnmanagedObject.ToPointer();
    }

    internal PreviewEndPlotInfo( IntPtr unmanagedPointer, bool autoDelete )
      : base( unmanagedPointer, autoDelete ) {
    }
    public unsafe PreviewEndPlotStatus Status { get { return (PreviewEndPlotStatus) ( *(int*) GetImpObj() ); } }
    protected sealed override unsafe void DeleteUnmanagedObject() { Module1.delete( (void*) GetImpObj() ); }
  }
}
