// Stand-in for the CAD program's native API that the managed API calls (not rebuilt here): memory,
// the main window, documents, reactors, commands, LISP, system variables and the registry, in the
// shapes the API's declarations give them. Win32 window calls map onto WinForms.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using EvnoTec.ZaldeLix.DatabaseServices;
using EvnoTec.ZaldeLix.Runtime;
using Microsoft.Win32;

namespace ZaldeLix.Host
{
    /// <summary>The main frame window: its window handle sits where the frame's layout keeps it.</summary>
    public unsafe struct CMDIFrameWnd
    {
        private fixed byte m_header[272];
        public HWND__* m_hWnd;
    }

    public static unsafe partial class Native
    {
        // ---- memory ----

        public static void* Allocate(ulong size)
        {
            IntPtr p = Marshal.AllocHGlobal((IntPtr)(long)Math.Max(size, 1UL));
            for (ulong i = 0; i < size; i++)
                ((byte*)p)[i] = 0;
            return (void*)p;
        }

        public static void Free(void* p)
        {
            if (p != null)
                Marshal.FreeHGlobal((IntPtr)p);
        }

        /// <summary>Frees a buffer the program handed out and clears the pointer to it.</summary>
        public static void zcutDelBuffer(void** p)
        {
            Free(*p);
            *p = null;
        }

        public static void MemMove(void* destination, void* source, ulong count) =>
            Buffer.MemoryCopy(source, destination, count, count);

        /// <summary>Runs a function when the process ends, as the C runtime's atexit does.</summary>
        public static void AtExit(delegate*<void> function)
        {
            IntPtr f = (IntPtr)function;
            AppDomain.CurrentDomain.ProcessExit += (s, e) => ((delegate*<void>)f)();
        }

        // ---- OLE automation ----

        public static int VariantClear(tagVARIANT* variant)
        {
            if (variant->vt == 8 && variant->value != IntPtr.Zero)
                Marshal.FreeBSTR(variant->value);
            variant->vt = 0;
            variant->value = IntPtr.Zero;
            return 0;
        }

        public static char* SysAllocString(char* text) => text == null ? null : (char*)Marshal.StringToBSTR(new string(text));

        public static void ThrowHResult(int hr) => Marshal.ThrowExceptionForHR(hr);

        // ---- the main window and the drawing view ----

        private static Form s_mainForm;
        private static Control s_dwgView;
        private static CMDIFrameWnd* s_frame;
        private static CView* s_view;

        /// <summary>The program's main window, made and shown when something first needs it.</summary>
        public static Form MainForm
        {
            get
            {
                if (s_mainForm == null || s_mainForm.IsDisposed)
                {
                    s_mainForm = new Form { Text = "ZaldeLix", ShowInTaskbar = false, Size = new Size(800, 600) };
                    s_dwgView = new Panel { Dock = DockStyle.Fill, Name = "DrawingView" };
                    s_mainForm.Controls.Add(s_dwgView);
                    s_mainForm.Show();
                }
                return s_mainForm;
            }
        }

        /// <summary>
        /// Lets the program's windows paint what they show: the stand-in reads typed lines instead of
        /// running a message loop, so it does this before it waits for the next line.
        /// </summary>
        public static void PaintWindows()
        {
            List<Form> shown = new List<Form>();
            foreach (Form f in Application.OpenForms)
                if (f.Visible)
                    shown.Add(f);
            foreach (Form f in shown)
                f.Refresh();
            Application.DoEvents();
        }

        public static HWND__* zdsw_zcadMainWnd() => (HWND__*)MainForm.Handle;

        public static void* zcedGetZcadFrame()
        {
            if (s_frame == null)
                s_frame = (CMDIFrameWnd*)Allocate((ulong)sizeof(CMDIFrameWnd));
            s_frame->m_hWnd = zdsw_zcadMainWnd();
            return s_frame;
        }

        public static CView* zcedGetZcadDwgView()
        {
            Form main = MainForm;
            if (s_view == null)
                s_view = (CView*)Allocate((ulong)sizeof(CView));
            s_view->m_hWnd = (HWND__*)s_dwgView.Handle;
            return s_view;
        }

        /// <summary>Gives the window the input focus (the MFC window's SetFocus).</summary>
        public static CWnd* SetFocus(CWnd* wnd)
        {
            Control c = wnd == null ? null : Control.FromHandle((IntPtr)wnd->m_hWnd);
            c?.Focus();
            return wnd;
        }

        public static void zcedUpdateDisplay() { s_dwgView?.Invalidate(); }

        /// <summary>The program's floating windows (palette frames and the like), hidden while a dialog is up.</summary>
        public static readonly List<Form> FloatingWindows = new List<Form>();
        private static readonly List<Form> s_hidden = new List<Form>();

        public static void ZcUiShowFloatingWindows(bool show)
        {
            if (!show)
            {
                foreach (Form f in FloatingWindows)
                    if (f.Visible)
                    {
                        s_hidden.Add(f);
                        f.Hide();
                    }
            }
            else
            {
                foreach (Form f in s_hidden)
                    if (!f.IsDisposed)
                        f.Show();
                s_hidden.Clear();
            }
        }

        public static HICON__* ZcUiGetApplicationIcon(int kind, bool large) => (HICON__*)SystemIcons.Application.Handle;

        /// <summary>The program's automation object.</summary>
        public static IDispatch* ZaldelixGetIDispatch(int addRef) => (IDispatch*)Marshal.GetIDispatchForObject(ZcadApplicationObject.Instance);

        // ---- Win32 windows over WinForms ----

        private static Control ControlOf(HWND__* h) => h == null ? null : Control.FromHandle((IntPtr)h);

        public static int IsWindowEnabled(HWND__* h) => ControlOf(h)?.Enabled == true ? 1 : 0;

        /// <summary>The window's most recently active owned form, or the window itself.</summary>
        public static HWND__* GetLastActivePopup(HWND__* h)
        {
            Form f = ControlOf(h) as Form;
            if (f != null)
                foreach (Form owned in f.OwnedForms)
                    if (owned.Visible && owned.Enabled)
                        return (HWND__*)owned.Handle;
            return h;
        }

        /// <summary>The active form; with no window manager to report one (Xvfb), the form that has the focus.</summary>
        public static HWND__* GetActiveWindow()
        {
            Form f = Form.ActiveForm;
            if (f == null)
                foreach (Form open in Application.OpenForms)
                    if (open.ContainsFocus)
                        f = open;
            return f == null ? null : (HWND__*)f.Handle;
        }

        /// <summary>Only GWL_HWNDPARENT (-8) is served: it sets the window's owner.</summary>
        public static IntPtr SetWindowLongW(HWND__* h, int index, IntPtr value)
        {
            Form f = ControlOf(h) as Form;
            if (f == null || index != -8)
                return IntPtr.Zero;
            IntPtr old = f.Owner?.Handle ?? IntPtr.Zero;
            f.Owner = Control.FromHandle(value) as Form;
            return old;
        }

        /// <summary>Set when the main window is asked to close: the program quits once the current command ends.</summary>
        public static bool QuitRequested;

        /// <summary>WM_CLOSE closes the window (the main window's ends the session); WM_SETICON sets its icon; WM_GETICON reads it.</summary>
        public static IntPtr SendMessage(HWND__* h, uint msg, ulong wParam, IntPtr lParam)
        {
            Control c = ControlOf(h);
            Form f = c as Form;
            switch (msg)
            {
                case 0x0010:
                    if (f != null && f == s_mainForm) QuitRequested = true; else if (f != null) f.Close(); else c?.Dispose();
                    return IntPtr.Zero;
                case 0x0080:
                    if (f != null && lParam != IntPtr.Zero) f.Icon = Icon.FromHandle(lParam);
                    return IntPtr.Zero;
                case 0x007F:
                    return f?.Icon?.Handle ?? IntPtr.Zero;
            }
            return IntPtr.Zero;
        }

        // ---- documents ----

        public static void zcapDocumentPushDbmod(ZcApDocument* doc) { HostDocument.From(doc).DbmodDepth++; }

        public static void zcapDocumentPopDbmod(ZcApDocument* doc)
        {
            HostDocument d = HostDocument.From(doc);
            if (d.DbmodDepth > 0)
                d.DbmodDepth--;
        }

        public static ZcApDocument* zcapCurDocument() => DocManager.Current == null ? null : DocManager.Current.Pointer;

        public static int zcapDocumentCount() => DocManager.Documents.Count;

        public static ZcApDocument* zcapDocumentAt(int index) =>
            index >= 0 && index < DocManager.Documents.Count ? DocManager.Documents[index].Pointer : null;

        public static char* zcapDocumentFileName(ZcApDocument* doc) => HostDocument.From(doc).FileName;

        public static ZcDbDatabase* zcapDocumentDatabase(ZcApDocument* doc) => (ZcDbDatabase*)HostDocument.From(doc).Database.UnmanagedObject;

        public static ZcAp.DocLockMode zcapDocumentLockMode(ZcApDocument* doc) => HostDocument.From(doc).LockMode;

        public static bool zcapDocumentLock(ZcApDocument* doc, ZcAp.DocLockMode mode, char* command) =>
            DocManager.Lock(HostDocument.From(doc), mode, command == null ? null : new string(command));

        public static void zcapDocumentUnlock(ZcApDocument* doc) { DocManager.Unlock(HostDocument.From(doc), null); }

        public static void zcapDocumentActivate(ZcApDocument* doc) { DocManager.Activate(HostDocument.From(doc)); }

        /// <summary>Closes a document, saving it to the file name when one is given; false when vetoed.</summary>
        public static bool zcapDocumentClose(ZcApDocument* doc, bool discard, char* fileName)
        {
            HostDocument d = HostDocument.From(doc);
            return DocManager.Close(d, discard ? null : fileName == null ? d.Name : new string(fileName));
        }

        /// <summary>Opens a drawing (a new one for a null name) and makes it current.</summary>
        public static ZcApDocument* zcapDocumentOpen(char* fileName) =>
            DocManager.Open(fileName == null ? null : new string(fileName)).Pointer;

        /// <summary>Opens a new drawing that starts with the template's contents (none for a null or empty name).</summary>
        public static ZcApDocument* zcapDocumentNew(char* templateName) =>
            DocManager.Open(null, templateName == null ? null : new string(templateName)).Pointer;

        /// <summary>An iterator over the open documents: the index of the one it is at.</summary>
        private sealed class DocumentIteratorState { public int Index; }

        public static ZcApDocumentIterator* zcapDocumentIteratorCreate() => (ZcApDocumentIterator*)NativeBlock.Alloc(new DocumentIteratorState());

        public static bool zcapDocumentIteratorDone(ZcApDocumentIterator* it) =>
            ((DocumentIteratorState)NativeBlock.Target((IntPtr)it)).Index >= DocManager.Documents.Count;

        public static void zcapDocumentIteratorStep(ZcApDocumentIterator* it) { ((DocumentIteratorState)NativeBlock.Target((IntPtr)it)).Index++; }

        public static ZcApDocument* zcapDocumentIteratorDocument(ZcApDocumentIterator* it) =>
            zcapDocumentAt(((DocumentIteratorState)NativeBlock.Target((IntPtr)it)).Index);

        public static void zcapDocumentIteratorDelete(ZcApDocumentIterator* it) { NativeBlock.Free((IntPtr)it); }

        /// <summary>The host's own base object holds no state before a derived class fills it.</summary>
        public static void RxObjectConstruct(ZcRxObject* obj) { *(IntPtr*)obj = IntPtr.Zero; }

        // ---- reactors ----

        public static void zcedEditorAddReactor(void* reactor)
        {
            if (!Reactors.Editor.Contains((IntPtr)reactor))
                Reactors.Editor.Add((IntPtr)reactor);
        }

        public static void zcedEditorRemoveReactor(void* reactor) { Reactors.Editor.Remove((IntPtr)reactor); }

        public static void zcapDocumentAddReactor(ZcApDocument* doc, void* reactor)
        {
            HostDocument d = HostDocument.From(doc);
            if (d != null && !d.Reactors.Contains((IntPtr)reactor))
                d.Reactors.Add((IntPtr)reactor);
        }

        public static void zcapDocumentRemoveReactor(ZcApDocument* doc, void* reactor) { HostDocument.From(doc)?.Reactors.Remove((IntPtr)reactor); }

        public static void zcapDocManagerAddReactor(void* reactor)
        {
            if (!Reactors.DocManager.Contains((IntPtr)reactor))
                Reactors.DocManager.Add((IntPtr)reactor);
        }

        public static void zcapDocManagerRemoveReactor(void* reactor) { Reactors.DocManager.Remove((IntPtr)reactor); }

        /// <summary>A reactor that is being notified refuses what it is told about.</summary>
        public static void zcReactorVeto(void* reactor) { Reactors.Vetoed = true; }

        // ---- commands and LISP ----

        public static void zcedRegCmdsAddCommand(char* group, char* globalName, char* localName, int flags, void* function) =>
            CommandTable.Add(new string(group), new string(globalName), localName == null ? null : new string(localName), flags, (IntPtr)function);

        public static void zcedRegCmdsRemoveGroup(char* group) { CommandTable.RemoveGroup(new string(group)); }

        public static void zcedDefun(char* name, short funcNumber) { CommandTable.Defun(new string(name), funcNumber); }

        public static void zcedUndef(char* name, short funcNumber) { CommandTable.Undef(new string(name), funcNumber); }

        public static void zcedRegFunc(void* function, short funcNumber) { CommandTable.RegFunc((IntPtr)function, funcNumber); }

        public static resbuf* zcedGetArgs() => CommandTable.GetArgs();

        public static void zcedRetVal(resbuf* value) { CommandTable.SetResult(value); }

        public static void zcedRetNil() { CommandTable.SetResult(new TypedValue(5019)); }

        public static void zcedRetT() { CommandTable.SetResult(new TypedValue(5021)); }

        public static void zcedRetVoid() { CommandTable.SetResult(new TypedValue(5014)); }

        // ---- command line ----

        private static IntPtr s_onIdle;

        /// <summary>A function the program calls each time it waits for the next command.</summary>
        public static void zcedRegisterIdle(delegate*<void> onIdle) { s_onIdle = (IntPtr)onIdle; }

        public static void Idle()
        {
            DispatchPostedMessages();
            if (s_onIdle != IntPtr.Zero)
                ((delegate*<void>)s_onIdle)();
            PaintWindows();
        }

        public static void zcutPrintf(char* text) { CommandLine.Write(new string(text)); }

        // ---- system variables ----

        /// <summary>Reads a variable into a one-link result buffer; RTNORM (5100) or RTERROR (-5001).</summary>
        public static int zcedGetVar(char* name, resbuf* result)
        {
            object value = SysVars.Get(new string(name));
            if (value == null)
                return -5001;
            int code = value is string ? 5005 : value is short ? 5003 : value is int ? 5010 : value is double ? 5001 : 5009;
            resbuf* rb = (resbuf*)Marshaler.TypedValuesToResbuf(new[] { new TypedValue(code, value) });
            *result = *rb;
            result->rbnext = null;
            Marshal.FreeHGlobal((IntPtr)rb);
            return 5100;
        }

        public static int zcedSetVar(char* name, resbuf* value)
        {
            TypedValue[] v = Marshaler.ResbufToTypedValues((IntPtr)value);
            return v.Length == 1 && SysVars.Set(new string(name), v[0].Value) ? 5100 : -5001;
        }

        // ---- registry: the Win32 registry functions over the framework's registry ----

        private static RegistryKey KeyOf(HKEY__* key)
        {
            long k = (long)key;
            if (k == unchecked((int)0x80000001) || k == 0x80000001L) return Registry.CurrentUser;
            if (k == unchecked((int)0x80000002) || k == 0x80000002L) return Registry.LocalMachine;
            return NativeBlock.Target((IntPtr)key) as RegistryKey;
        }

        private static int Handle(RegistryKey key, HKEY__** result)
        {
            if (key == null)
                return 2;
            *result = (HKEY__*)NativeBlock.Alloc(key);
            return 0;
        }

        /// <summary>Opens a key, creating it unless read-only access is asked; 0 on success, 2 when absent.</summary>
        public static int RegCreateKeyExW(HKEY__* parent, char* subKey, bool readOnly, HKEY__** result)
        {
            RegistryKey root = KeyOf(parent);
            string name = new string(subKey);
            return Handle(readOnly ? root?.OpenSubKey(name, false) : root?.CreateSubKey(name), result);
        }

        public static int RegOpenKeyExW(HKEY__* parent, char* subKey, bool readOnly, HKEY__** result) =>
            Handle(KeyOf(parent)?.OpenSubKey(new string(subKey), !readOnly), result);

        /// <summary>Reads a value: its type (1 text, 3 bytes, 4 number) and bytes; with no buffer, only the size.</summary>
        public static int RegQueryValueExW(HKEY__* key, char* name, int* type, byte* data, int* size)
        {
            RegistryKey k = KeyOf(key);
            object value = k?.GetValue(new string(name));
            if (value == null)
                return 2;
            byte[] bytes = value is string s ? System.Text.Encoding.Unicode.GetBytes(s + "\0")
                         : value is int n ? BitConverter.GetBytes(n) : (byte[])value;
            *type = value is string ? 1 : value is int ? 4 : 3;
            if (data != null)
            {
                if (*size < bytes.Length)
                    return 234;
                Marshal.Copy(bytes, 0, (IntPtr)data, bytes.Length);
            }
            *size = bytes.Length;
            return 0;
        }

        public static int RegSetValueExW(HKEY__* key, char* name, int type, byte* data, int size)
        {
            RegistryKey k = KeyOf(key);
            if (k == null)
                return 6;
            byte[] bytes = new byte[size];
            Marshal.Copy((IntPtr)data, bytes, 0, size);
            if (type == 1)
                k.SetValue(new string(name), System.Text.Encoding.Unicode.GetString(bytes).TrimEnd('\0'), RegistryValueKind.String);
            else if (type == 4)
                k.SetValue(new string(name), BitConverter.ToInt32(bytes, 0), RegistryValueKind.DWord);
            else
                k.SetValue(new string(name), bytes, RegistryValueKind.Binary);
            return 0;
        }

        public static int RegDeleteValueW(HKEY__* key, char* name)
        {
            RegistryKey k = KeyOf(key);
            if (k?.GetValue(new string(name)) == null)
                return 2;
            k.DeleteValue(new string(name));
            return 0;
        }

        public static int RegDeleteTreeW(HKEY__* key, char* subKey)
        {
            RegistryKey k = KeyOf(key);
            if (k?.OpenSubKey(new string(subKey)) == null)
                return 2;
            k.DeleteSubKeyTree(new string(subKey));
            return 0;
        }

        public static int RegCloseKey(HKEY__* key)
        {
            RegistryKey k = NativeBlock.Target((IntPtr)key) as RegistryKey;
            if (k == null)
                return 6;
            k.Dispose();
            NativeBlock.Free((IntPtr)key);
            return 0;
        }
    }
}
