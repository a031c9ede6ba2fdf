using System; 

namespace EvnoTec.ZaldeLix.ApplicationServices 
{
    //
    // Summary:
    //     Provides data for the EvnoTec.ZaldeLix.ApplicationServices.DocumentCollection.DocumentOpening
    //     and EvnoTec.ZaldeLix.ApplicationServices.DocumentCollection.DocumentOpened events.
    public sealed class DrawingOpenEventArgs : EventArgs 
    {
        private Document mDoc;
        private String mFName;

        internal DrawingOpenEventArgs(Document doc, String fName) {
            mFName = fName;
            mDoc = doc;
        }

        //
        // Summary:
        //     Gets the Database associated with EvnoTec.ZaldeLix.ApplicationServices.Document.
        //     This Database represents the back-end drawing.
        //
        // Returns:
        //     Returns Database of the document.
        public EvnoTec.ZaldeLix.DatabaseServices.Database Database {
            get {
                // Read from the document on every access rather than stored. mDoc must not be
                // null, or this getter throws NullReferenceException.
                return mDoc.TryGetDatabase();
            }
        }
        //
        // Summary:
        //     Gets the path to the drawing file about to be opened.
        //
        // Returns:
        //     Returns System.String containing the name of the drawing about to be opened. The
        //     opening event occurs before the drawing opened.
        public String FileName {
            get {
                // Returns the name exactly as passed in; no path normalization is done here.
                return mFName;
            }
        }
    }
}
