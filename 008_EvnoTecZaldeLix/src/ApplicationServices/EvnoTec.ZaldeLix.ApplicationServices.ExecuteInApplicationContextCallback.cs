/*
 * Callback that takes one untyped user-data object and returns nothing.
 */
using EvnoTec.ZaldeLix.Runtime;

namespace EvnoTec.ZaldeLix.ApplicationServices
{
    public delegate void ExecuteInApplicationContextCallback(object userData);
}
