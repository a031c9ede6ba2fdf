/*
 * Signature for handlers given nested-entity prompt options.
 */
namespace EvnoTec.ZaldeLix.EditorInput
{
    public delegate void PromptNestedEntityOptionsEventHandler(object sender, PromptNestedEntityOptionsEventArgs e);
}
