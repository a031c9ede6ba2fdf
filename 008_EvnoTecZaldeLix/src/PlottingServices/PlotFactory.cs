/*
 * Non-instantiable access point whose ProcessPlotState calls zcplProcessPlotState on every read
 * and casts the result to the managed enum.
 */
using EvnoTec.ZaldeLix.DatabaseServices;
using EvnoTec.ZaldeLix.EditorInput;
using EvnoTec.ZaldeLix.Runtime;

#pragma warning disable 1591

namespace EvnoTec.ZaldeLix.PlottingServices {
  [Wrapper( "AcPlPlotFactory" )]
	public sealed class PlotFactory {
		public static ProcessPlotState ProcessPlotState { get { return (ProcessPlotState) Module1.zcplProcessPlotState(); } }

    private PlotFactory() {}
	}
}
