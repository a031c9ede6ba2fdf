/*
 * Signature for handlers called before unloading; it carries plain EventArgs with no payload.
 */
using System;

namespace EvnoTec.ZaldeLix.GraphicsSystem
{
    public delegate void GsToBeUnloadedEventHandler(object sender, EventArgs e);
}
