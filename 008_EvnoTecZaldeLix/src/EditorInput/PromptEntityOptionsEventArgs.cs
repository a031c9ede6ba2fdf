/*
 * Event arguments carrying a PromptEntityOptions instance, set through the internal constructor
 * and exposed read-only through Options.
 */
using System;

namespace EvnoTec.ZaldeLix.EditorInput
{
    //------------------------------------------------------

    public sealed class PromptEntityOptionsEventArgs : System.EventArgs
    {
        private PromptEntityOptions entOptions;

        /// <summary>
        /// The parameter has the same name as the field, which is why the assignment uses this.
        /// </summary>
        internal PromptEntityOptionsEventArgs(PromptEntityOptions entOptions
        )
        {
            this.entOptions = entOptions;
        }
        //------------------------------------------------------
        public PromptEntityOptions Options
        {
            get
            {
                return entOptions;
            }
        }
    }
}
