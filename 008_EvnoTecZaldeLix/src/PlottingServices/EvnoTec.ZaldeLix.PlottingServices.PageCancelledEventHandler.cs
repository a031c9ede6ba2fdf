/*
 * Signature for page-cancelled handlers; it carries plain EventArgs only.
 */
using System;

namespace EvnoTec.ZaldeLix.PlottingServices
{
	public delegate void PageCancelledEventHandler(object sender, EventArgs e);
}
