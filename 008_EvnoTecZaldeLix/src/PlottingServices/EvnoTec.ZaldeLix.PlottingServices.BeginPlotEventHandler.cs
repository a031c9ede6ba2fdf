/*
 * Signature for handlers called when a plot begins.
 */
namespace EvnoTec.ZaldeLix.PlottingServices
{
    public delegate void BeginPlotEventHandler(object sender, BeginPlotEventArgs e);
}
