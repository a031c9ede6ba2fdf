/*
 * Parameterless, value-less action used by tabbed dialog code.
 */
namespace EvnoTec.ZaldeLix.ApplicationServices
{
    public delegate void TabbedDialogAction();
}
