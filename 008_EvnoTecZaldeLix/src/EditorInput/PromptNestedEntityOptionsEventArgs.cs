/*
 * Event arguments carrying a PromptNestedEntityOptions instance, handed to the internal
 * constructor and exposed read-only through Options.
 */
using System;

namespace EvnoTec.ZaldeLix.EditorInput
{
    public sealed class PromptNestedEntityOptionsEventArgs : System.EventArgs
    {
        private PromptNestedEntityOptions mNesteEntOptions;

        /// <summary>
        /// Only this assembly can construct one; the reference is stored as given.
        /// </summary>
        internal PromptNestedEntityOptionsEventArgs(PromptNestedEntityOptions nesteEntOptions)
        {
            mNesteEntOptions = nesteEntOptions;
        }
        //------------------------------------------------------
        public PromptNestedEntityOptions Options
        {
            get
            {
                return mNesteEntOptions;
            }
        }
    }
}
