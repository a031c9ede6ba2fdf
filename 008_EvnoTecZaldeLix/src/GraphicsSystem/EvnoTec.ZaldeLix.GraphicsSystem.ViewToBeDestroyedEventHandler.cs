/*
 * Signature for handlers called before a view is destroyed, with ViewEventArgs.
 */
namespace EvnoTec.ZaldeLix.GraphicsSystem
{
    public delegate void ViewToBeDestroyedEventHandler(object sender, ViewEventArgs e);
}
