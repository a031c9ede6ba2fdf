// Stand-in for the CAD program zaldelix.exe (not rebuilt here). It starts the managed API the way
// the CAD does, loads the plug-ins it is given, opens a drawing and reads typed commands.
extern alias api;
using System;
using System.Collections.Generic;
using System.IO;
using System.Runtime.CompilerServices;
using EvnoTec.ZaldeLix.DatabaseServices;
using ApiLoader = api::EvnoTec.ZaldeLix.ApplicationServices.ExtensionLoader;

namespace ZaldeLix.Host
{
    public static unsafe class Program
    {
        private static bool s_started;

        /// <summary>
        /// zaldelix [--load plugin.dll]... [drawing]: starts the API, loads the plug-ins, opens the
        /// drawing (or a new one) and runs the typed commands until QUIT or the end of input.
        /// </summary>
        [STAThread]
        public static int Main(string[] args)
        {
            return Run(args, Console.In, Console.Out);
        }

        /// <summary>
        /// Runs one session. The API is started once per process, as the CAD starts it once; a
        /// session ends with its drawings closed and its plug-ins' commands unloaded. Tests start
        /// the program in-process through here.
        /// </summary>
        public static int Run(string[] args, TextReader input, TextWriter output)
        {
            CommandLine.Attach(input, output);
            if (!s_started)
            {
                ApiLoader.Initialize();
                // The CAD's own modules start with it, before any drawing opens: the render module reads each drawing's scene.
                RuntimeHelpers.RunClassConstructor(typeof(HostCommands).TypeHandle);
                s_started = true;
            }
            string drawing = null;
            for (int i = 0; i < args.Length; i++)
            {
                if (args[i] == "--load" && i + 1 < args.Length)
                    Load(args[++i]);
                else
                    drawing = args[i];
            }
            try
            {
                DocManager.Open(drawing);
            }
            catch (EvnoTec.ZaldeLix.Runtime.Exception e)
            {
                CommandLine.Write("Cannot open " + drawing + ": " + e.Message + Environment.NewLine);
                DocManager.Open(null);
            }
            string line;
            Native.QuitRequested = false;
            while (true)
            {
                Native.Idle();
                // The main window was closed (Application.Quit): the program quits as a typed QUIT does.
                if (Native.QuitRequested)
                {
                    Native.QuitRequested = false;
                    if (Quit())
                        break;
                }
                if ((line = CommandLine.Prompt(Environment.NewLine + "Command: ")) == null)
                    break;
                if (line.Length > 0 && !Execute(line))
                    break;
            }
            DocManager.CloseAll();
            // The program's end unloads the plug-ins' commands.
            ApiLoader.Terminate();
            return 0;
        }

        internal static void Load(string path)
        {
            try
            {
                ApiLoader.Load(Path.GetFullPath(path));
            }
            catch (Exception e) when (e is IOException || e is BadImageFormatException || e is ArgumentException)
            {
                CommandLine.Write("Cannot load " + path + ": " + e.Message + Environment.NewLine);
            }
        }

        /// <summary>Runs one typed line; returns false when the session ends.</summary>
        internal static bool Execute(string line)
        {
            if (line.StartsWith("(", StringComparison.Ordinal))
            {
                EvaluateLisp(line);
                return true;
            }
            string[] words = line.Split((char[])null, StringSplitOptions.RemoveEmptyEntries);
            string name = words[0];
            if (string.Equals(name, "QUIT", StringComparison.OrdinalIgnoreCase))
                return !Quit();
            string[] rest = new string[words.Length - 1];
            Array.Copy(words, 1, rest, 0, rest.Length);
            Action<string[]> hostCommand;
            RegisteredCommand command = CommandTable.Find(name);
            if (command != null)
                CommandTable.Run(command);
            else if (HostCommands.Table.TryGetValue(name, out hostCommand))
                CommandTable.RunBuiltIn(name, () => hostCommand(rest));
            else
            {
                CommandTable.Unknown(name);
                CommandLine.Write("Unknown command \"" + name.ToUpperInvariant() + "\".  Press F1 for help." + Environment.NewLine);
            }
            return true;
        }

        /// <summary>
        /// Quits: the reactors hear that the quit begins, each drawing is closed (a vetoed close
        /// aborts the quit), then that the quit will go on. Returns false when the quit was aborted.
        /// </summary>
        private static unsafe bool Quit()
        {
            Reactors.EachEditor(null, (r, v) => { var f = (delegate*<void*, void>)((ZcEditorReactorVtbl*)v)->beginQuit; if (f != null) f(r.ToPointer()); });
            foreach (HostDocument d in new List<HostDocument>(DocManager.Documents))
            {
                if (!DocManager.Close(d, null))
                {
                    Reactors.EachEditor(null, (r, v) => { var f = (delegate*<void*, void>)((ZcEditorReactorVtbl*)v)->quitAborted; if (f != null) f(r.ToPointer()); });
                    CommandLine.Write("Quit cancelled." + Environment.NewLine);
                    return false;
                }
            }
            Reactors.EachEditor(null, (r, v) => { var f = (delegate*<void*, void>)((ZcEditorReactorVtbl*)v)->quitWillStart; if (f != null) f(r.ToPointer()); });
            return true;
        }

        /// <summary>Calls a registered LISP function, "(name arg ...)", and prints its value.</summary>
        private static void EvaluateLisp(string line)
        {
            string body = line.Trim();
            body = body.Substring(1, body.EndsWith(")", StringComparison.Ordinal) ? body.Length - 2 : body.Length - 1).Trim();
            int space = body.IndexOfAny(new[] { ' ', '\t', '(', '"', '\'' });
            string name = space < 0 ? body : body.Substring(0, space);
            if (!CommandTable.IsLispFunction(name))
            {
                CommandLine.Write("; error: no function definition: " + name.ToUpperInvariant() + Environment.NewLine);
                return;
            }
            TypedValue[] args = CommandTable.ParseArguments(space < 0 ? "" : body.Substring(space));
            TypedValue[] result = CommandTable.CallLisp(line.Trim(), name, args);
            CommandLine.Write(CommandTable.Format(result) + Environment.NewLine);
        }
    }

    internal static partial class HostCommands
    {
        /// <summary>The commands a CAD has itself: drawings, the current space, system variables, NETLOAD.</summary>
        private static void AddCadCommands(Dictionary<string, Action<string[]>> table)
        {
            table["NETLOAD"] = args =>
            {
                string path = args.Length > 0 ? string.Join(" ", args) : CommandLine.Prompt("Assembly file name: ");
                if (!string.IsNullOrEmpty(path))
                    Program.Load(path);
            };
            table["NEW"] = args => DocManager.Open(null);
            table["OPEN"] = args =>
            {
                string path = args.Length > 0 ? string.Join(" ", args) : CommandLine.Prompt("Drawing file name: ");
                if (!string.IsNullOrEmpty(path))
                    DocManager.Open(path);
            };
            table["CLOSE"] = args =>
            {
                if (DocManager.Current != null && !DocManager.Close(DocManager.Current, null))
                    CommandLine.Write("The drawing was not closed." + Environment.NewLine);
            };
            table["SAVEAS"] = args =>
            {
                string path = args.Length > 0 ? string.Join(" ", args) : CommandLine.Prompt("File name: ");
                if (!string.IsNullOrEmpty(path) && DocManager.Current != null)
                {
                    // A drawing saved under a new name becomes that drawing.
                    DocManager.Current.Database.SaveAs(path, DwgVersion.Current);
                    DocManager.Current.SetName(DocManager.Current.Database.Filename);
                }
            };
            table["DOCUMENTS"] = args =>
            {
                foreach (HostDocument d in DocManager.Documents)
                    CommandLine.Write((d == DocManager.Current ? "* " : "  ") + d.Name + Environment.NewLine);
            };
            table["SWITCH"] = args =>
            {
                string name = args.Length > 0 ? string.Join(" ", args) : CommandLine.Prompt("Drawing name: ");
                foreach (HostDocument d in DocManager.Documents)
                    if (string.Equals(Path.GetFileName(d.Name), name, StringComparison.OrdinalIgnoreCase) || d.Name == name)
                    {
                        DocManager.Activate(d);
                        return;
                    }
                CommandLine.Write("No open drawing \"" + name + "\"." + Environment.NewLine);
            };
            table["LIST"] = args =>
            {
                if (DocManager.Current == null)
                    return;
                foreach (Entity e in DocManager.Current.Database.CurrentSpaceEntities())
                {
                    IFileEntity fe = e as IFileEntity;
                    CommandLine.Write((fe != null ? fe.FileType + " " + string.Join(" ", fe.FileData()) : e.GetType().Name)
                        + "  layer " + e.Layer + Environment.NewLine);
                }
            };
            table["SETVAR"] = args =>
            {
                string name = args.Length > 0 ? args[0] : CommandLine.Prompt("Enter variable name: ");
                if (string.IsNullOrEmpty(name))
                    return;
                if (!SysVars.Exists(name))
                {
                    CommandLine.Write("Unknown variable name." + Environment.NewLine);
                    return;
                }
                string value = args.Length > 1 ? string.Join(" ", args, 1, args.Length - 1)
                    : CommandLine.Prompt("Enter new value for " + name.ToUpperInvariant() + " <" + SysVars.Get(name) + ">: ");
                if (string.IsNullOrEmpty(value))
                    return;
                if (!SysVars.SetText(name, value))
                    CommandLine.Write("Cannot set " + name.ToUpperInvariant() + " to that value." + Environment.NewLine);
            };
            table["OPTIONS"] = args => Native.ShowTabbedDialog(0, "Options", "Files");
            table["CUI"] = args => Native.ShowTabbedDialog(1, "Customize User Interface", "Customize");
            table["DSETTINGS"] = args => Native.ShowTabbedDialog(2, "Drafting Settings", "Snap and Grid");
            table["GETVAR"] = args =>
            {
                string name = args.Length > 0 ? args[0] : CommandLine.Prompt("Enter variable name: ");
                if (!string.IsNullOrEmpty(name))
                    CommandLine.Write(name.ToUpperInvariant() + " = " + (SysVars.Get(name) ?? "(unknown)") + Environment.NewLine);
            };
        }
    }
}
