/*
 * Event arguments carrying a PromptDistanceOptions instance, given to the internal constructor and
 * read back through Options.
 */
using System;

namespace EvnoTec.ZaldeLix.EditorInput
{
    public sealed class PromptDistanceOptionsEventArgs : System.EventArgs
    {

        PromptDistanceOptions mDistOptions;

        internal PromptDistanceOptionsEventArgs(PromptDistanceOptions distOptions)
        {
            mDistOptions = distOptions;
        }

        public PromptDistanceOptions Options
        {
            get
            {
                return mDistOptions;
            }
        }
    }
}
