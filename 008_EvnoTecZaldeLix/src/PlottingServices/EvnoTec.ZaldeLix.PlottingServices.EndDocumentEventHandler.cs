/*
 * Signature for handlers called when a plot document ends.
 */
namespace EvnoTec.ZaldeLix.PlottingServices
{
    public delegate void EndDocumentEventHandler(object sender, EndDocumentEventArgs e);
}
