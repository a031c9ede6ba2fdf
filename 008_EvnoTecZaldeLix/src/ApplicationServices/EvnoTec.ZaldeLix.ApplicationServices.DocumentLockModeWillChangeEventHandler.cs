/*
 * Signature for handlers called before a document's lock mode changes.
 */
namespace EvnoTec.ZaldeLix.ApplicationServices
{
    public delegate void DocumentLockModeWillChangeEventHandler(object sender, DocumentLockModeWillChangeEventArgs e);
}
