/*
 * Signature for handlers called when a plot page begins.
 */
namespace EvnoTec.ZaldeLix.PlottingServices
{
    public delegate void BeginPageEventHandler(object sender, BeginPageEventArgs e);
}
