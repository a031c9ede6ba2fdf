/*
 * Signature for handlers told that document activation changed, with its event arguments.
 */
namespace EvnoTec.ZaldeLix.ApplicationServices
{
    public delegate void DocumentActivationChangedEventHandler(object sender, DocumentActivationChangedEventArgs e);
}
