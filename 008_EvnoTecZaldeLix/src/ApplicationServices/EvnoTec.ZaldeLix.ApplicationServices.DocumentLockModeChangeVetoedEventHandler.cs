/*
 * Signature for handlers told that a lock mode change was vetoed.
 */
namespace EvnoTec.ZaldeLix.ApplicationServices
{
    public delegate void DocumentLockModeChangeVetoedEventHandler(object sender, DocumentLockModeChangeVetoedEventArgs e);
}
