/*
 * Signature for handlers called after a system variable has changed.
 */
namespace EvnoTec.ZaldeLix.ApplicationServices
{
    public delegate void SystemVariableChangedEventHandler(object sender, SystemVariableChangedEventArgs e);
}
