/*
 * Event arguments carrying a PromptDoubleOptions instance, passed to the internal constructor and
 * exposed read-only through Options.
 */
using System;

namespace EvnoTec.ZaldeLix.EditorInput
{
    public sealed class PromptDoubleOptionsEventArgs : System.EventArgs
    {

        private PromptDoubleOptions mDoubleOpitons;
        /// <summary>
        /// Stores the reference as given; only this assembly can construct one.
        /// </summary>
        internal PromptDoubleOptionsEventArgs(PromptDoubleOptions doubleOptions)
        {
            mDoubleOpitons = doubleOptions;
        }
        //------------------------------------------------------
        public PromptDoubleOptions Options
        {
            get
            {
                return mDoubleOpitons;
            }
        }
    }
}
