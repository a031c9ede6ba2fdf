/*
 * Signature for handlers of drawing open events, receiving DrawingOpenEventArgs.
 */
namespace EvnoTec.ZaldeLix.ApplicationServices
{
    public delegate void DrawingOpenEventHandler(object sender, DrawingOpenEventArgs e);
}
