/*
 * Signature for handlers called when a document begins to close.
 */
namespace EvnoTec.ZaldeLix.ApplicationServices
{
    public delegate void DocumentBeginCloseEventHandler(object sender, DocumentBeginCloseEventArgs e);
}
