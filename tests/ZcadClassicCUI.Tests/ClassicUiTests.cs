/*
 * Runs the host with no drawing and feeds it CUILOAD and CUISAVE lines. The printed text is
 * compared with the expected classic customization listing. Test parallelization is off for the
 * assembly, so the in-process sessions run one at a time.
 */
using System;
using System.IO;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace ZcadClassicCUI.Tests
{
    /// <summary>The classic UI's jobs, run through the host's CUILOAD and CUISAVE commands.</summary>
    public class ClassicUiTests
    {
        /// <summary>
        /// The sample customization file beside the test binaries; ParsingRuleTests loads it too.
        /// </summary>
        internal static readonly string Sample = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "classic.cust");

        /// <summary>
        /// The lines are joined with the platform newline and read as typed input; the run's whole
        /// printed output is returned.
        /// </summary>
        internal static string Run(params string[] lines)
        {
            var output = new StringWriter();
            ZaldeLix.Host.Program.Run(new string[0], new StringReader(string.Join(Environment.NewLine, lines)), output);
            return output.ToString();
        }

        /// <summary>What the first CUILOAD of a session showed, from its loaded state on.</summary>
        private static string Shown(string output)
        {
            // Starts at the first Loaded: and stops before the next Command: prompt. Substring
            // throws if either marker is missing.
            int start = output.IndexOf("Loaded:");
            return output.Substring(start, output.IndexOf(Environment.NewLine + "Command:", start) - start);
        }

        private static string Lines(params string[] lines) => string.Join(Environment.NewLine, lines);

        [Fact]
        public void Cuiload_shows_workspaces_menus_and_toolbars()
        {
            // Because the lines are joined into one block, they must appear consecutively and in
            // this order.
            Assert.Contains(Lines(
                "Workspaces (default Drafting, current Drafting):",
                "  Drafting (current): menu bar on, navigation bar on, ribbon off",
                "  Classic: menu bar on, navigation bar off, ribbon off",
                "  Review (hidden): menu bar off, navigation bar off, ribbon on",
                "Menus of Classic:",
                "  &File",
                "    &New  [^C^C_new]",
                "    &Open...  [^C^C_open]",
                "  &View",
                "    &Model  [^C^C_model]  enable $(if,$(getvar,tilemode),~)",
                "    ----",
                "    &Display",
                "      &Grid  [^C^C_grid]  check $(if,$(getvar,gridmode),!.)",
                "  Hatch patterns (image menu)",
                "    Brick  [^C^C_-hatch p brick]",
                "Toolbars of Classic:",
                "  Draw (Left)",
                "    Line  [^C^C_line]",
                "    Circle  [^C^C_circle]",
                "  Layers (Floating)",
                "    LayerControl (control)",
                "    ----",
                "    OPTColorControl (control)"), Run("CUILOAD " + Sample));
        }

        [Fact]
        public void Manager_answers_loaded_state_groups_and_saves()
        {
            // Deleted first, so the first CUISAVE writes a new file and the second finds an
            // existing one.
            string saved = Path.Combine(Path.GetTempPath(), "cuisave-test.cust");
            File.Delete(saved);
            // The second save to the same path is answered No, which gives AlreadyExists. Nowhere
            // is not a loaded group, which gives InvalidInput.
            string output = Run("CUILOAD " + Sample, "CUISAVE Classic " + saved, "CUISAVE Classic " + saved, "No",
                "CUISAVE Nowhere " + saved);
            Assert.Contains(Lines("Loaded: yes", "Menu groups: Classic"), output);
            Assert.Contains("Saved Classic to \"" + saved + "\".", output);
            Assert.Contains("Not saved: AlreadyExists.", output);
            Assert.Contains("Not saved: InvalidInput.", output);

            // The saved file shows the same classic UI.
            string reloaded = Run("CUILOAD " + saved);
            Assert.Contains("Customization file: " + saved, reloaded);
            // The reloaded listing must match the original from Loaded: on.
            Assert.Equal(Shown(output), Shown(reloaded));
        }

        [Fact]
        public void Load_of_a_missing_file_reports_its_status()
        {
            Assert.Contains("Cannot load \"nothere.cust\": FileNotFound.", Run("CUILOAD nothere.cust"));
        }
    }
}
