/*
 * Calls the classic UI module's parsing and buffer routines directly with fixed inputs. It then
 * loads the sample file to check how the manager sizes its outputs. Strings returned through
 * native buffers are read with new string on the char pointers. One name the database allocates is
 * freed with Marshal.FreeHGlobal.
 */
using System;
using System.Runtime.InteropServices;
using Xunit;
using ZuIp;

namespace ZcadClassicCUI.Tests
{
    /// <summary>The rules the classic UI's jobs rest on: parsing names and sizing buffers.</summary>
    public unsafe class ParsingRuleTests
    {
        [Theory]
        [InlineData("top", "Top")]
        [InlineData("floating", "Floating")]
        [InlineData("Top", "Unknown")]
        [InlineData(null, "Unknown")]
        public void Toolbar_orientation_is_exact_and_case_sensitive(string value, string expected)
        {
            // Only the exact lowercase words parse; Top and null both give Unknown.
            Assert.Equal(expected, Module1.Database_ParseToolbarOrient(null, value).ToString());
        }

        [Theory]
        [InlineData("LayerControl", "LayerControl")]
        [InlineData("UCSControl", "UCSControl")]
        [InlineData("layercontrol", "None")]
        [InlineData(null, "None")]
        public void Control_type_is_exact_and_case_sensitive(string value, string expected)
        {
            // Case matters here too: layercontrol gives None.
            Assert.Equal(expected, Module1.Database_ParseControlType(null, value).ToString());
        }

        /// <summary>
        /// In these rows, a leading $(...) containing ~ goes to enable, and one containing !. goes
        /// to check, with the other output set to null. Text without a leading $( is kept whole as
        /// the display, and empty or null input changes nothing.
        /// </summary>
        [Theory]
        [InlineData("$(x,~y)Open", "$(x,~y)", null, "Open")]
        [InlineData("$(if,$(getvar,tilemode),~)Model", "$(if,$(getvar,tilemode),~)", null, "Model")]
        [InlineData("$(!.a)Copy", null, "$(!.a)", "Copy")]
        [InlineData("$Plain", null, null, "$Plain")]
        [InlineData("Save ~ as", null, null, "Save ~ as")]
        [InlineData("", "old", "old", "old")]
        [InlineData(null, "old", "old", "old")]
        public void Name_reference_splits_into_enable_check_and_display(string value, string enable, string check, string display)
        {
            // All three start as old, so a case that assigns nothing shows through.
            string sEnable = "old", sCheck = "old", sDisplay = "old";
            Module1.Database_SplitNameReference(null, value, ref sEnable, ref sCheck, ref sDisplay);
            Assert.Equal(new[] { enable, check, display }, new[] { sEnable, sCheck, sDisplay });
        }

        [Fact]
        public void Buffers_need_room_for_the_terminator_and_names_are_counted_then_clamped()
        {
            // Nine chars hold Drafting and its terminator.
            char* buf = stackalloc char[9];
            // A size of 4 fits three characters plus the terminator and returns 1; four characters
            // do not fit and return 0.
            Assert.Equal(1, Module1.CopyStringToBuffer(buf, 4, "abc"));
            Assert.Equal("abc", new string(buf));
            Assert.Equal(0, Module1.CopyStringToBuffer(buf, 4, "abcd"));

            ClassicUiTests.Run("CUILOAD " + ClassicUiTests.Sample);
            IZcadCuiManager* manager = Module1.zuipGetCuiManager();
            // "Drafting": the size it needs when there is no room, its length once copied.
            Assert.Equal(9, manager->GetCurrentWorkspace(null, 0));
            // With 8 chars there is still no room, so the needed 9 is returned again.
            Assert.Equal(9, manager->GetCurrentWorkspace(buf, 8));
            Assert.Equal(8, manager->GetCurrentWorkspace(buf, 9));
            Assert.Equal("Drafting", new string(buf));

            // Four workspaces, one without a name: three are counted; a buffer of one gets the first.
            IZcadCuixInterOpDatabase* database = manager->GetMainDatabase();
            Assert.Equal(3u, database->GetWorkspaceNames(null, null, 0u));
            char** names = stackalloc char*[2];
            // With room for one entry, only names[0] is written, and the slot after it stays null.
            Assert.Equal(1u, database->GetWorkspaceNames(null, names, 1u));
            Assert.Equal("Drafting", new string(names[0]));
            Assert.True(names[1] == null);
            // The copied name is memory from the native side, released here with FreeHGlobal.
            Marshal.FreeHGlobal((IntPtr)names[0]);
        }
    }
}
