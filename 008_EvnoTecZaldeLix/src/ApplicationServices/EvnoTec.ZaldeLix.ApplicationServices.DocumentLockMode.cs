/*
 * Lock modes for a document. The enum is not marked [Flags], yet ProtectedAutoWrite (20 = 16 + 4)
 * shares the 4 bit with Write. None is 0, the default value.
 */
using Microsoft.VisualC;
using EvnoTec.ZaldeLix.Runtime;
using EvnoTec.ZaldeLix.Geometry;

namespace EvnoTec.ZaldeLix.ApplicationServices
{
    public enum DocumentLockMode
    {
        Read = 32,
        Write = 4,
        ExclusiveWrite = 64,
        ProtectedAutoWrite = 20,
        NotLocked = 2,
        AutoWrite = 1,
        None = 0
    }
}
