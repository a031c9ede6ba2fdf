/*
 * Signature for handlers of command events: the sender plus a CommandEventArgs.
 */
namespace EvnoTec.ZaldeLix.ApplicationServices
{
    public delegate void CommandEventHandler(object sender, CommandEventArgs e);
}
