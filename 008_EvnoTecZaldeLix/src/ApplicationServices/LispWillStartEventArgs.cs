using System; 

namespace EvnoTec.ZaldeLix.ApplicationServices 
{
    //
    // Summary:
    //     Provides data for the EvnoTec.ZaldeLix.ApplicationServices.LispService.LispWillStart
    //     events.
    public sealed class LispWillStartEventArgs : EventArgs 
    {
        /// <summary>
        /// Stored as received, with no parsing or trimming; it is null if the raiser passes null.
        /// </summary>
        private String mFrstLine;

        internal LispWillStartEventArgs(String frstLine) {
            mFrstLine = frstLine;
        }

        //
        // Summary:
        //     Gets the first expression of a LISP statement or file being loaded.
        //
        // Returns:
        //     Returns System.String containing the first expression that is about to load.
        public String FirstLine {
            get {
                return mFrstLine;
            }
        }
    }
}
