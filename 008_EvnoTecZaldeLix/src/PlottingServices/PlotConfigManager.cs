/*
 * Declares a sealed type with a private constructor and no members, so it cannot be instantiated.
 */
using EvnoTec.ZaldeLix.DatabaseServices;
using EvnoTec.ZaldeLix.Geometry;
using EvnoTec.ZaldeLix.Internal;
using EvnoTec.ZaldeLix.Runtime;
using EvnoTec.ZaldeLix.Windows;
using EvnoTec.ZaldeLix.ApplicationServices;
#pragma warning disable 1591

namespace EvnoTec.ZaldeLix.PlottingServices {
  [Wrapper( "AcPlPlotConfigManager" )]
  public sealed class PlotConfigManager {
    private PlotConfigManager() {}
  }
}
