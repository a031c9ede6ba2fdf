// Stand-in for the CAD program zaldelix.exe (not rebuilt here). It starts the managed API the way
// the CAD does, loads the plug-ins it is given, opens a drawing and reads typed commands.
using System;
using System.Collections.Generic;
using System.IO;

namespace ZaldeLix.Host
{
    public static class Program
    {
        [STAThread]
        public static int Main(string[] args)
        {
            return Run(args, Console.In, Console.Out);
        }

        /// <summary>
        /// Runs one session: the options, then every typed line until QUIT or the end of input.
        /// Tests start the program in-process through this entry.
        /// </summary>
        public static int Run(string[] args, TextReader input, TextWriter output)
        {
            CommandLine.Attach(input, output);
            string line;
            while ((line = CommandLine.Prompt(Environment.NewLine + "Command: ")) != null)
            {
                if (line.Length == 0)
                    continue;
                if (!Execute(line))
                    break;
            }
            return 0;
        }

        /// <summary>Runs one typed line; returns false when the session ends.</summary>
        internal static bool Execute(string line)
        {
            string[] words = line.Split((char[])null, StringSplitOptions.RemoveEmptyEntries);
            string name = words[0];
            if (string.Equals(name, "QUIT", StringComparison.OrdinalIgnoreCase))
                return false;
            Action<string[]> hostCommand;
            if (HostCommands.Table.TryGetValue(name, out hostCommand))
            {
                string[] rest = new string[words.Length - 1];
                Array.Copy(words, 1, rest, 0, rest.Length);
                hostCommand(rest);
            }
            else
            {
                CommandLine.Write("Unknown command \"" + name.ToUpperInvariant() + "\".  Press F1 for help." + Environment.NewLine);
            }
            return true;
        }
    }

    internal static partial class HostCommands
    {
        private static void AddCadCommands(Dictionary<string, Action<string[]>> table)
        {
        }
    }
}
