// Stand-in for the CAD program's command line (not rebuilt here): the text the API prints goes to
// the host's output, and every prompt reads the next typed line from the host's input.
using System;
using System.IO;

namespace ZaldeLix.Host
{
    public static class CommandLine
    {
        /// <summary>Marks a prompt that was cancelled (typed *Cancel* or end of input).</summary>
        public const string CancelToken = "*Cancel*";

        public static TextReader In { get; private set; } = TextReader.Null;
        public static TextWriter Out { get; private set; } = TextWriter.Null;

        /// <summary>Set when a prompt was cancelled since the running command started.</summary>
        public static bool Cancelled { get; set; }

        public static void Attach(TextReader input, TextWriter output)
        {
            In = input ?? TextReader.Null;
            Out = output ?? TextWriter.Null;
        }

        public static void Write(string text)
        {
            Out.Write(text);
            Out.Flush();
        }

        /// <summary>
        /// Shows the prompt and reads the answer. Returns null when the user cancels or the input
        /// has ended; an empty string is a plain Enter.
        /// </summary>
        public static string Prompt(string prompt)
        {
            Native.Idle();
            if (!string.IsNullOrEmpty(prompt))
                Write(prompt);
            string line = In.ReadLine();
            if (line == null || line.Trim() == CancelToken)
            {
                Cancelled = true;
                Write(Environment.NewLine + CancelToken + Environment.NewLine);
                return null;
            }
            Write(line + Environment.NewLine);
            return line.Trim();
        }
    }
}
