using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using ZaldeLix.Host;

[assembly: Xunit.CollectionBehavior(DisableTestParallelization = true)]

namespace LanmeZo.Tests
{
    /// <summary>
    /// Runs a zaldelix session in-process on typed lines, on the sample drawing of a room. The host
    /// shows each dialog modally; each step acts on the next window that opens, through its
    /// controls, and should close it.
    /// </summary>
    internal static class Session
    {
        private static readonly string Room = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "room.dwg");

        public static string Run(string script, params Action<Form>[] steps) { return Run(null, script, steps); }

        /// <summary>As above; opened runs once the drawing has opened, before the first typed line.</summary>
        public static string Run(Action opened, string script, params Action<Form>[] steps)
        {
            var pending = new Queue<Action<Form>>(steps);
            var served = new HashSet<Form>();
            Exception failure = null;
            DateTime deadline = DateTime.Now.AddSeconds(60);
            var output = new StringWriter();
            // Several timers: one that is inside a step which opened a nested dialog does not
            // tick again until the step returns, so another one serves the nested dialog.
            var timers = Enumerable.Range(0, 3).Select(i => new Timer { Interval = 30 + 7 * i }).ToList();
            EventHandler tick = (s, e) =>
            {
                Form top = Application.OpenForms.Cast<Form>().LastOrDefault(f => f.Visible);
                if (top == null)
                    return;
                if (DateTime.Now > deadline || (!served.Contains(top) && (pending.Count == 0 || failure != null)))
                {
                    failure = failure ?? new TimeoutException("Window left open: " + top.Text);
                    top.Close();
                    return;
                }
                if (served.Contains(top))
                    return;
                served.Add(top);
                try { pending.Dequeue()(top); }
                catch (Exception ex) { failure = ex; top.Close(); }
            };
            foreach (Timer timer in timers)
            {
                timer.Tick += tick;
                timer.Start();
            }
            Program.Run(new[] { Room }, new Typed(script, opened), output);
            foreach (Timer timer in timers)
                timer.Dispose();
            if (failure != null)
                throw new Exception("Step failed; output:\n" + output, failure);
            if (pending.Count > 0)
                throw new Exception(pending.Count + " step(s) found no window; output:\n" + output);
            return output.ToString();
        }

        private sealed class Typed : StringReader
        {
            private Action m_Opened;
            public Typed(string script, Action opened) : base(script) { m_Opened = opened; }
            public override string ReadLine() { m_Opened?.Invoke(); m_Opened = null; return base.ReadLine(); }
        }

        public static T Get<T>(this Control root, string name) where T : Control
        {
            return (T)root.Controls.Find(name, true).Single();
        }

        /// <summary>A toolbar or menu item, found in the tool strips and context menus under root.</summary>
        public static ToolStripItem Item(this Control root, string name)
        {
            foreach (Control c in All(root))
                foreach (ToolStrip strip in new[] { c as ToolStrip, c.ContextMenuStrip })
                    if (strip != null)
                        foreach (ToolStripItem item in Items(strip.Items))
                            if (item.Name == name)
                                return item;
            throw new ArgumentException(name);
        }

        private static IEnumerable<ToolStripItem> Items(ToolStripItemCollection items)
        {
            foreach (ToolStripItem item in items)
            {
                yield return item;
                if (item is ToolStripDropDownItem)
                    foreach (ToolStripItem sub in Items(((ToolStripDropDownItem)item).DropDownItems))
                        yield return sub;
            }
        }

        public static IEnumerable<Control> All(Control root)
        {
            yield return root;
            foreach (Control c in root.Controls)
                foreach (Control d in All(c))
                    yield return d;
        }

        /// <summary>Raises a control's event as the user's input would, through its protected On... method.</summary>
        public static void Raise(this Control c, string onMethod, EventArgs e)
        {
            c.GetType().GetMethod(onMethod, BindingFlags.Instance | BindingFlags.NonPublic, null, new[] { e.GetType() }, null).Invoke(c, new object[] { e });
        }

        public static T Field<T>(this object o, string name)
        {
            return (T)o.GetType().GetField(name, BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic).GetValue(o);
        }
    }
}
