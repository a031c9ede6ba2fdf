/*
 * Signature for handlers called before Lisp starts, receiving LispWillStartEventArgs.
 */
namespace EvnoTec.ZaldeLix.ApplicationServices
{
    public delegate void LispWillStartEventHandler(object sender, LispWillStartEventArgs e);
}
