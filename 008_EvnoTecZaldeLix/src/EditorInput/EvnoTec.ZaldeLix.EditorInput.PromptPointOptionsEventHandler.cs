/*
 * Signature for handlers given point prompt options.
 */
using EvnoTec.ZaldeLix.EditorInput;

namespace EvnoTec.ZaldeLix.EditorInput
{
    public delegate void PromptPointOptionsEventHandler(object sender, PromptPointOptionsEventArgs e);
}
