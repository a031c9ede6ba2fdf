/*
 * Signature for handlers of tabbed dialog events with TabbedDialogEventArgs.
 */
namespace EvnoTec.ZaldeLix.ApplicationServices
{
    public delegate void TabbedDialogEventHandler(object sender, TabbedDialogEventArgs e);
}
