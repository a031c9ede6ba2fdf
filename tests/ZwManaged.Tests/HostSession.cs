using System.Collections.Generic;
using System.IO;
using ZaldeLix.Host;

[assembly: Xunit.CollectionBehavior(DisableTestParallelization = true)]

namespace ZwManaged.Tests
{
    /// <summary>Starts the program in-process with this assembly as its plug-in and typed input.</summary>
    internal static class HostSession
    {
        public static string Run(params string[] lines) => RunWith(new string[0], lines);

        public static string RunWith(string[] args, params string[] lines)
        {
            List<string> all = new List<string> { "--load", typeof(HostSession).Assembly.Location };
            all.AddRange(args);
            return RunBare(all.ToArray(), lines);
        }

        /// <summary>Starts the program with exactly the given arguments.</summary>
        public static string RunBare(string[] args, params string[] lines)
        {
            StringWriter output = new StringWriter();
            Program.Run(args, new StringReader(string.Join("\n", lines) + "\n"), output);
            return output.ToString();
        }
    }
}
