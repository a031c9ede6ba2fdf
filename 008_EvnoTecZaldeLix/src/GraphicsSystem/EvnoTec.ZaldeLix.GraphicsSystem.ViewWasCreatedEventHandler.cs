/*
 * Signature for handlers called after a view is created, with ViewEventArgs.
 */
namespace EvnoTec.ZaldeLix.GraphicsSystem
{
    public delegate void ViewWasCreatedEventHandler(object sender, ViewEventArgs e);
}
