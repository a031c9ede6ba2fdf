/*
 * Signature for handlers given angle prompt options.
 */
namespace EvnoTec.ZaldeLix.EditorInput
{
    public delegate void PromptAngleOptionsEventHandler(object sender, PromptAngleOptionsEventArgs e);
}
