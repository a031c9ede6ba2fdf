/*
 * Signature for handlers called as an entity prompt ends.
 */
namespace EvnoTec.ZaldeLix.EditorInput
{
    public delegate void PromptForEntityEndingEventHandler(object sender, PromptForEntityEndingEventArgs e);
}
