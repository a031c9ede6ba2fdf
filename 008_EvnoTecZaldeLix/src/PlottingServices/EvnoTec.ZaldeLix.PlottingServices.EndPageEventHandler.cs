/*
 * Signature for handlers called when a plot page ends.
 */
namespace EvnoTec.ZaldeLix.PlottingServices
{
    public delegate void EndPageEventHandler(object sender, EndPageEventArgs e);
}
