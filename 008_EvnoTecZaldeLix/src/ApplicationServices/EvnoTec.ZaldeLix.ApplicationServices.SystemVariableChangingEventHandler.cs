/*
 * Signature for handlers called while a system variable is about to change.
 */
namespace EvnoTec.ZaldeLix.ApplicationServices
{
    public delegate void SystemVariableChangingEventHandler(object sender, SystemVariableChangingEventArgs e);
}
