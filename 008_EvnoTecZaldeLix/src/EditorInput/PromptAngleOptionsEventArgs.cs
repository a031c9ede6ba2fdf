/*
 * Event arguments carrying a PromptAngleOptions instance, handed over at internal construction and
 * exposed read-only through Options.
 */
using System;

namespace EvnoTec.ZaldeLix.EditorInput
{
    public sealed class PromptAngleOptionsEventArgs : System.EventArgs
    {
        private PromptAngleOptions mAngleOptions;

        /// <summary>
        /// Stores the reference as given, with no copy.
        /// </summary>
        internal PromptAngleOptionsEventArgs(PromptAngleOptions angleOptions)
        {
            mAngleOptions = angleOptions;
        }
        //------------------------------------------------------
        public PromptAngleOptions Options
        {
            get
            {
                return mAngleOptions;
            }
        }
    }
}
