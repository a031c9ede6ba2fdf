using System;

namespace EvnoTec.ZaldeLix.ApplicationServices {
    //
    // Summary:
    //     Provides data for the EvnoTec.ZaldeLix.ApplicationServices.CommandService.CommandWillStart
    //     and EvnoTec.ZaldeLix.ApplicationServices.CommandService.CommandEnded events.
    public sealed class CommandEventArgs : EventArgs {
        /// <summary>
        /// Assigned only by the internal constructor, so it stays null for instances made with the
        /// public parameterless constructor.
        /// </summary>
        private String mGlobalCmdName;

        internal CommandEventArgs(String globalCmdName) {
            mGlobalCmdName = globalCmdName;
        }

        /// <summary>
        /// Public so callers can build an instance; GlobalCommandName then returns null.
        /// </summary>
        public CommandEventArgs() {

        }
        //
        // Summary:
        //     Gets the name of the command triggering the event. This commands are also translated
        //     with _-.
        //
        // Returns:
        //     Returns System.String containing the global name of the command triggering the
        //     EvnoTec.ZaldeLix.ApplicationServices.CommandService.CommandWillStart and EvnoTec.ZaldeLix.ApplicationServices.CommandService.CommandEnded
        //     event.
        public String GlobalCommandName {
            get {
                return mGlobalCmdName;
            }
        }
    }
}
