using System; 

namespace EvnoTec.ZaldeLix.ApplicationServices 
{ 
    //
    // Summary:
    //     Provides data for the EvnoTec.ZaldeLix.ApplicationServices.CommandService.UnknownCommand
    //     event.
    public sealed class UnknownCommandEventArgs : EventArgs {
        /// <summary>
        /// Set once by the internal constructor and never changed afterwards, so the command name
        /// is fixed for the life of this event data.
        /// </summary>
        private String mglobalCmdName;

        internal UnknownCommandEventArgs(String globalCmdName) {
            mglobalCmdName = globalCmdName;
        }
        //
        // Summary:
        //     Gets the name of the command triggering the EvnoTec.ZaldeLix.ApplicationServices.CommandService.UnknownCommand
        //     event.
        //
        // Returns:
        //     Returns System.String containing the global name of the command triggering the
        //     EvnoTec.ZaldeLix.ApplicationServices.CommandService.UnknownCommand event.
        public String GlobalCommandName {
            get {
                return mglobalCmdName;
            }
        }
    }
}
