/*
 * Signature for handlers of document collection events: the sender plus
 * DocumentCollectionEventArgs.
 */
namespace EvnoTec.ZaldeLix.ApplicationServices
{
    public delegate void DocumentCollectionEventHandler(object sender, DocumentCollectionEventArgs e);
}
