using System;
#pragma warning disable 1591

namespace EvnoTec.ZaldeLix.PlottingServices {
  public sealed partial class PlotReactorManager {
    /// <summary>
    /// The one native plot reactor, which lives while any handler is subscribed: the first handler
    /// registers it with the host's plot reactor manager and the last one removed deletes it.
    /// </summary>
    private static unsafe UnmanagedPlotReactor* m_pReactor = null;

    internal static unsafe void IncrementHandlerCount() {
      if( m_nHandlers++ == 0 )
        m_pReactor = Module1.CreateUnmanagedPlotReactor();
    }

    /// <summary>
    /// A remove with no handler left (Delegate.Remove of one never added) does not take the count
    /// below zero.
    /// </summary>
    internal static unsafe void DecrementHandlerCount() {
      if( m_nHandlers > 0 && --m_nHandlers == 0 ) {
        Module1.DeleteUnmanagedPlotReactor( m_pReactor );
        m_pReactor = null;
      }
    }
  }
}
