/*
 * Signature for handlers called when an unrecognized command is entered.
 */
namespace EvnoTec.ZaldeLix.ApplicationServices
{
    public delegate void UnknownCommandEventHandler(object sender, UnknownCommandEventArgs e);
}
