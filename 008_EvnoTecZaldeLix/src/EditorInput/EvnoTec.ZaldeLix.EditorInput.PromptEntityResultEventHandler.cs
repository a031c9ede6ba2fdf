/*
 * Signature for handlers given the result of an entity prompt.
 */
namespace EvnoTec.ZaldeLix.EditorInput
{
    public delegate void PromptEntityResultEventHandler(object sender, PromptEntityResultEventArgs e);
}
