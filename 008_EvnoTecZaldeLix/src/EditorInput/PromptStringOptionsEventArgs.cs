/*
 * Event arguments carrying a PromptStringOptions instance, given to the internal constructor and
 * exposed read-only through Options.
 */
using System;

namespace EvnoTec.ZaldeLix.EditorInput
{
    public sealed class PromptStringOptionsEventArgs : System.EventArgs
    {
        private PromptStringOptions mStringOptions;
        internal PromptStringOptionsEventArgs(PromptStringOptions stringOptions)
        {
            mStringOptions = stringOptions;
        }
        //------------------------------------------------------
        public PromptStringOptions Options
        {
            get
            {
                return mStringOptions;
            }
        }
    }
}
