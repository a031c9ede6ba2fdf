/*
 * Signature for plot-cancelled handlers; it carries plain EventArgs only.
 */
using System;

namespace EvnoTec.ZaldeLix.PlottingServices
{
	public delegate void PlotCancelledEventHandler(object sender, EventArgs e);
}
