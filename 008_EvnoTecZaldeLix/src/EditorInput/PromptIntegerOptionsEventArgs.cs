/*
 * Event arguments carrying a PromptIntegerOptions instance, given to the internal constructor and
 * exposed read-only through Options.
 */
using System;

namespace EvnoTec.ZaldeLix.EditorInput
{
    public sealed class PromptIntegerOptionsEventArgs : System.EventArgs
    {
        private PromptIntegerOptions mIntOptions;
        internal PromptIntegerOptionsEventArgs(PromptIntegerOptions intOPtions)
        {
            mIntOptions = intOPtions;
        }
        //------------------------------------------------------
        public PromptIntegerOptions Options
        {
            get
            {
                return mIntOptions;
            }
        }
    }
}
