/*
 * Signature for handlers called once a document has been destroyed.
 */
namespace EvnoTec.ZaldeLix.ApplicationServices
{
    public delegate void DocumentDestroyedEventHandler(object sender, DocumentDestroyedEventArgs e);
}
