/*
 * Signature for config-change handlers; it carries plain EventArgs, so only the sender conveys
 * data.
 */
using System;

namespace EvnoTec.ZaldeLix.GraphicsSystem
{
	public delegate void ConfigWasModifiedEventHandler(object sender, EventArgs e);
}
