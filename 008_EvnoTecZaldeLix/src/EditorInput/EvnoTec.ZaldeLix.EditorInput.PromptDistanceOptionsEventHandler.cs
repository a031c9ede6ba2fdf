/*
 * Signature for handlers given distance prompt options.
 */
namespace EvnoTec.ZaldeLix.EditorInput
{
    public delegate void PromptDistanceOptionsEventHandler(object sender, PromptDistanceOptionsEventArgs e);
}
