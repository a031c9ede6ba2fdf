/*
 * Signature for handlers called when a plot document begins.
 */
namespace EvnoTec.ZaldeLix.PlottingServices
{
    public delegate void BeginDocumentEventHandler(object sender, BeginDocumentEventArgs e);
}
