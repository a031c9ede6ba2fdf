/*
 * Two event argument types for point prompts: one carries the PromptPointOptions used to prompt,
 * the other the PromptPointResult returned. Each is filled by an internal constructor and is
 * read-only afterwards.
 */
using System;
using EvnoTec.ZaldeLix.Geometry;

namespace EvnoTec.ZaldeLix.EditorInput
{
    //------------------------------------------------------
    
    public sealed class PromptPointOptionsEventArgs : System.EventArgs
    {
        private PromptPointOptions nPointOptions;

        /// <summary>
        /// Only this assembly can construct one; the options reference is kept as given.
        /// </summary>
        internal PromptPointOptionsEventArgs(PromptPointOptions pointOptions)
        {
            nPointOptions = pointOptions;
        }
        //------------------------------------------------------
        public PromptPointOptions Options
        {
            get
            {
                return nPointOptions;
            }
        }
    }

    //------------------------------------------------------
    
    public sealed class PromptPointResultEventArgs : System.EventArgs
    {
        private PromptPointResult mPointRet;

        /// <summary>
        /// Stores the result reference; Result returns this same instance.
        /// </summary>
        internal PromptPointResultEventArgs(PromptPointResult pointRet)
        {
            mPointRet = pointRet;
        }
        //------------------------------------------------------
        public PromptPointResult Result
        {
            get
            {
                return mPointRet;
            }
        }
    }
}
