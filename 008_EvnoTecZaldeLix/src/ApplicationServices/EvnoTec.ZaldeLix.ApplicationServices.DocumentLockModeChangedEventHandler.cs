/*
 * Signature for handlers called after a document's lock mode has changed.
 */
namespace EvnoTec.ZaldeLix.ApplicationServices
{
    public delegate void DocumentLockModeChangedEventHandler(object sender, DocumentLockModeChangedEventArgs e);
}
