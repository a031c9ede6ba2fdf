// Stand-in for the CAD program's native functions that the dotNetExpress plug-in calls through its
// FromZRX class (not rebuilt here): the program's string table and its help call.
using System;

namespace ZaldeLix.Host
{
    public static unsafe partial class Native
    {
        /// <summary>The program's own string with this id; the stand-in program ships no string table.</summary>
        public static string zcedLoadString(int id) => null;

        /// <summary>Opens a help file at a topic: the stand-in names them on the command line.</summary>
        public static int zcedHelp(string file, string topic, int command)
        {
            CommandLine.Write("Help: " + file + ", topic " + topic + Environment.NewLine);
            return 5100;
        }
    }
}
