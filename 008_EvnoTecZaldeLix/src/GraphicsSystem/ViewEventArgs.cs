using System; 

namespace EvnoTec.ZaldeLix.GraphicsSystem {
    //
    // Summary:
    //     The information provided to the EvnoTec.ZaldeLix.GraphicsSystem.Manager.ViewToBeDestroyed
    //     event.
    public class ViewEventArgs : EventArgs {
        private View mGSView;

        /// <summary>
        /// Leaves View null; only the internal constructor sets a view.
        /// </summary>
        public ViewEventArgs() {
        }

        internal ViewEventArgs(View view) {
            mGSView = view;
        }
        //
        // Summary:
        //     Gets the view that raised the event.
        //
        // Returns:
        //     Object View in the helper GS system.
        public View View {
            get {
                return mGSView;
            }
        }
    }
}
