/*
 * Signature for handlers called when a plot ends.
 */
namespace EvnoTec.ZaldeLix.PlottingServices
{
    public delegate void EndPlotEventHandler(object sender, EndPlotEventArgs e);
}
