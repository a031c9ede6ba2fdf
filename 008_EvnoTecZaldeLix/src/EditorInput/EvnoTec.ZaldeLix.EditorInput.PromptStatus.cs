/*
 * Outcome codes of a prompt, not flags. Cancel, Error, and Keyword are negative; the rest are
 * positive. A default value of 0 matches no member.
 */
using Microsoft.VisualC;
using EvnoTec.ZaldeLix.Runtime;
using EvnoTec.ZaldeLix.Geometry;

namespace EvnoTec.ZaldeLix.EditorInput
{
    public enum PromptStatus
    {
        Cancel = -5002,
        Error = -5001,
        Keyword = -5005,
        None = 5000,
        OK = 5100,
        Modeless = 5027,
        Other = 5028
    }
}
