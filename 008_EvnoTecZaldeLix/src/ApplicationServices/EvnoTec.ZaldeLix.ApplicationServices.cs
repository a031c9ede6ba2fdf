/*
 * Connects host callbacks to .NET events and shows Windows Forms dialogs and WPF windows under the
 * host's main window. When the host opens one of its three tabbed dialogs, it calls a function
 * registered in registerExtendedTabs. That function raises the matching Displaying…Dialog event so
 * handlers can fill the TabList, and addTabs passes the result to the native tab manager. The quit
 * and system-variable events share one lazily built native reactor: the first subscriber to an
 * event sets that event's bit flag, and removing the last subscriber clears it. Dialog bounds are
 * saved and restored through per-dialog UserConfigurationManager sections.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Security;
using System.Windows.Forms;
using System.Windows.Interop;
using System.Reflection;
using System.IO;

using EvnoTec.ZaldeLix.PlottingServices;
using EvnoTec.ZaldeLix.Publishing;
using EvnoTec.ZaldeLix.Windows;

using Window = System.Windows.Window;
using IWin32Window = System.Windows.Forms.IWin32Window;
using Rect = System.Windows.Rect;
using ResizeMode = System.Windows.ResizeMode;
using SystemParameters = System.Windows.SystemParameters;
using StatusBar = EvnoTec.ZaldeLix.Windows.StatusBar;

namespace EvnoTec.ZaldeLix.ApplicationServices
{
   public partial class Application
   {
      /// <summary>
      /// The host calls this when its customize dialog opens (registered as index 1). Handlers of
      /// DisplayingCustomizeDialog add entries to dialogArgs.TabList, and that table is then handed
      /// to the native tab manager.
      /// </summary>
      internal static unsafe void addCuiDlgTab(CZdUiTabExtensionManager* pTabMgr)
      {
         TabbedDialogEventArgs dialogArgs = new TabbedDialogEventArgs();
         FireDisplayingCustomizeDialog(dialogArgs);
         addTabs(pTabMgr, dialogArgs.TabList);
      }

      /// <summary>
      /// Same flow as addCuiDlgTab, but for the options dialog (registered as index 0) and the
      /// DisplayingOptionDialog handlers.
      /// </summary>
      internal static unsafe void addOptionsDlgTab(CZdUiTabExtensionManager* pTabMgr)
      {
         TabbedDialogEventArgs dialogArgs = new TabbedDialogEventArgs();
         FireDisplayingOptionDialog(dialogArgs);
         addTabs(pTabMgr, dialogArgs.TabList);
      }

      /// <summary>
      /// Hands each tab that handlers put in the table to the dialog's tab manager, with its
      /// control and its OK, Cancel and Help actions. The tabs are kept until the next dialog,
      /// so their actions stay callable while this one is open.
      /// </summary>
      internal static unsafe void addTabs(CZdUiTabExtensionManager* pTabMgr, Hashtable tabs)
      {
         // GetFunctionPointerForDelegate does not keep its delegate alive. Holding the table in a
         // static field keeps every extension and its actions reachable, so the garbage collector
         // cannot collect a delegate while the native dialog may still call through its pointer.
         mTabExtensions = tabs;
         // Each key must be a string (the tab name) and each value a TabbedDialogExtension, or the
         // casts throw InvalidCastException. Hashtable enumeration order is not insertion order,
         // so tabs may not appear in the order the handlers added them.
         foreach (DictionaryEntry entry in tabs)
         {
            TabbedDialogExtension extension = (TabbedDialogExtension)entry.Value;
            // fixed pins the string for the duration of the native call, so the char pointer is
            // only valid inside this block.
            fixed (char* name = (string)entry.Key)
            {
               // Reading Control.Handle creates the control's native window if it does not exist
               // yet. Each missing action reaches the native side as a null pointer.
               Module1.ZcUiTabExtensionManagerAddTab(pTabMgr, name, (HWND__*)extension.Control.Handle,
                  ActionPointer(extension.OnOk), ActionPointer(extension.OnCancel), ActionPointer(extension.OnHelp));
            }
         }
      }

      /// <summary>
      /// Each addTabs call replaces this table, after which the previous dialog's extensions and
      /// delegates are no longer referenced from here.
      /// </summary>
      private static Hashtable mTabExtensions;

      /// <summary>
      /// Returns null for a missing action so that no callback is registered. Otherwise it returns
      /// a native thunk that stays callable only while the delegate is referenced, which
      /// mTabExtensions ensures.
      /// </summary>
      private static unsafe void* ActionPointer(TabbedDialogAction action)
      {
         return action == null ? null : Marshal.GetFunctionPointerForDelegate(action).ToPointer();
      }

      internal static unsafe void addTabs(CZdUiTabExtensionManager* pTabMgr)
      {
      }

      /// <summary>
      /// Same flow for the drafting settings dialog (registered as index 2) and the
      /// DisplayingDraftingSettingsDialog handlers.
      /// </summary>
      internal static unsafe void addDrawingSettingsDlgTab(CZdUiTabExtensionManager* pTabMgr)
      {
         TabbedDialogEventArgs dialogArgs = new TabbedDialogEventArgs();
         FireDisplayingDraftingSettingsDialog(dialogArgs);
         addTabs(pTabMgr, dialogArgs.TabList);
      }

      /// <summary>
      /// The private constructor prevents instances, so every member is used statically.
      /// </summary>
      private Application() { }
      //
      // Static and Nested Types.
      //
      private static unsafe CApplicationReactorImpl* mApplicationReactor = null;
      /// <summary>
      /// Holds the default context menu extensions registered through
      /// AddDefaultContextMenuExtension. Membership is checked with ArrayList.Contains, so
      /// duplicates are kept out.
      /// </summary>
      private static ArrayList mDefCtxMenus;
      /// <summary>
      /// DocumentManager creates this on its first read and returns the same instance afterwards.
      /// </summary>
      private static DocumentCollection mDocmentCollection;
      /// <summary>
      /// For these five event fields, null means there are no subscribers. The add and remove
      /// accessors use that null state to decide when to set or clear the event's reactor flag.
      /// </summary>
      private static System.EventHandler mEBeginQuit;
      private static System.EventHandler mEQuitAborted;
      private static System.EventHandler mEQuitWillStart;
      private static SystemVariableChangedEventHandler mESystemVariableChanged;
      private static SystemVariableChangingEventHandler mESystemVariableChanging;
      private static EvnoTec.ZaldeLix.Publishing.Publisher mPublisher;
      private static UserConfigurationManager mUserConfigManager;
      private static ArrayList mObjCtxMenus;

      /// <summary>
      /// The Fire… methods invoke handlers with a null sender. With no subscribers the field is
      /// null and the call does nothing.
      /// </summary>
      internal static void FireBeginQuit(EventArgs e)
      {
         if (null != mEBeginQuit)
         {
            mEBeginQuit(null, e);
         }
      }

      /// <summary>
      /// These three Fire… methods go through raise_…, which copies the handler field to a local
      /// before testing it for null.
      /// </summary>
      internal static void FireDisplayingCustomizeDialog(TabbedDialogEventArgs e)
      {
         raise_DisplayingCustomizeDialog(null, e);
      }

      internal static void FireDisplayingDraftingSettingsDialog(TabbedDialogEventArgs e)
      {
         raise_DisplayingDraftingSettingsDialog(null, e);
      }

      internal static void FireDisplayingOptionDialog(TabbedDialogEventArgs e)
      {
         raise_DisplayingOptionDialog(null, e);
      }

      internal static void FireQuitAborted(EventArgs e)
      {
         if (null != mEQuitAborted)
         {
            mEQuitAborted(null, e);
         }
      }

      internal static void FireQuitWillStart(EventArgs e)
      {
         if (null != mEQuitWillStart)
         {
            mEQuitWillStart(null, e);
         }
      }

      internal static void FireSystemVariableChanged(SystemVariableChangedEventArgs e)
      {
         if (null != mESystemVariableChanged)
         {
            mESystemVariableChanged(null, e);
         }
      }

      internal static void FireSystemVariableChanging(SystemVariableChangingEventArgs e)
      {
         if (null != mESystemVariableChanging)
         {
            mESystemVariableChanging(null, e);
         }
      }

      /// <summary>
      /// On close, writes the form's current Bounds as "Bounds" into the form's dialog section. The
      /// finally block closes the section even if the write throws.
      /// </summary>
      private static void OnFormClosedInternal(object sender, EventArgs e)
      {
         Form form = sender as Form;
         if (null != form)
         {
            IConfigurationSection section = UserConfigurationManager.OpenDialogSection(form);
            try
            {
               Rectangle bounds = form.Bounds;
               section.WriteProperty("Bounds", bounds);
            }
            finally
            {
               section.Close();
            }
         }
      }

      /// <summary>
      /// Loads the saved "Bounds", falling back to the form's current bounds so a first showing
      /// keeps its designed layout. Sizable forms take the whole rectangle; fixed-border forms take
      /// only the location, so their designed size is never overwritten.
      /// </summary>
      private static void OnFormLoadInternal(object sender, EventArgs e)
      {
         Form form = sender as Form;

         if (null != form)
         {
            IConfigurationSection section = UserConfigurationManager.OpenDialogSection(form);
            try
            {
               try
               {
                  Rectangle defaultValue = form.Bounds;
                  Rectangle bounds = (Rectangle)section.ReadProperty("Bounds", defaultValue);
                  if ((form.FormBorderStyle == FormBorderStyle.Sizable) ||
                       (form.FormBorderStyle == FormBorderStyle.SizableToolWindow))
                  {
                     form.Bounds = bounds;
                  }
                  else
                  {
                     Point location = bounds.Location;
                     form.Location = location;
                  }
               }
               catch (System.Exception) {}
            }
            finally
            {
               section.Close();
            }
         }
      }

      /// <summary>
      /// Runs on SourceInitialized, when the window's native handle exists. The application icon is
      /// sent to the window only when the window has no Icon of its own.
      /// </summary>
      private static void OnWpfFormLoadIcon(object sender, EventArgs e)
      {
         Window window = sender as Window;
         if (null != window)
         {
            if (null == window.Icon)
            {
               unsafe
               {
                  IntPtr icon = new IntPtr(Module1.ZcUiGetApplicationIcon(0, false));
                  IntPtr hwnd = new WindowInteropHelper(window).Handle;
                  Module1.SendMessageW((HWND__*)hwnd.ToPointer(), 0x0080, 0, (HICON__*)icon.ToPointer());
               }
            }
         }
      }

      /// <summary>
      /// Restores the saved size (resizable windows only) and position, then clamps the window into
      /// the virtual screen. Left and top are clamped first, then right and bottom, so for a window
      /// larger than the screen the right and bottom clamps win. Example: width 2000 on a 1920-wide
      /// screen starting at 0 gives Left = 1920 - 2001 = -81.
      /// </summary>
      private static void OnWpfFormLoadPosition(object sender, EventArgs e)
      {
         Window window = sender as Window;
         if (null != window)
         {
            IConfigurationSection section = UserConfigurationManager.OpenDialogSection(window);
            try
            {
               Rect defaultValue = window.RestoreBounds;
               // Unlike the Forms loader there is no catch here, so a failed read or cast
               // propagates out of the SourceInitialized handler. The section is still closed by
               // the finally block.
               Rect location = (Rect)section.ReadProperty("Bounds", defaultValue);
               if ((window.ResizeMode == ResizeMode.CanResize) || (window.ResizeMode == ResizeMode.CanResizeWithGrip))
               {
                  window.Width = location.Width;
                  window.Height = location.Height;
               }

               window.Left = location.Left;
               window.Top = location.Top;

               // Example: a saved Left of -50 on a virtual screen starting at 0 becomes 0.
               if (window.Left < SystemParameters.VirtualScreenLeft)
               {
                  window.Left = SystemParameters.VirtualScreenLeft;
               }
               if (window.Top < SystemParameters.VirtualScreenTop)
               {
                  window.Top = SystemParameters.VirtualScreenTop;
               }
               // The right and bottom edges are the virtual screen's origin plus its size. Example:
               // width 400 on a 1920-wide screen starting at 0 whose right edge is overflowed sets
               // Left to 1920 - 401 = 1519.
               if ((window.Width + window.Left) > SystemParameters.VirtualScreenLeft + SystemParameters.VirtualScreenWidth)
               {
                  window.Left = SystemParameters.VirtualScreenLeft + SystemParameters.VirtualScreenWidth - (window.Width + 1);
               }
               if ((window.Height + window.Top) > SystemParameters.VirtualScreenTop + SystemParameters.VirtualScreenHeight)
               {
                  window.Top = SystemParameters.VirtualScreenTop + SystemParameters.VirtualScreenHeight - (window.Height + 1);
               }
            }
            finally
            {
               section.Close();
            }
         }
      }

      /// <summary>
      /// Saves Width and Height even for non-resizable windows; OnWpfFormLoadPosition applies them
      /// only when ResizeMode allows resizing.
      /// </summary>
      private static void OnWpfFormClosedPosition(object sender, EventArgs e)
      {
         Window window = sender as Window;
         if (null != window)
         {
            IConfigurationSection section = UserConfigurationManager.OpenDialogSection(window);
            try
            {
               Rect location = new Rect(window.Left, window.Top, window.Width, window.Height);
               section.WriteProperty("Bounds", location);
            }
            finally
            {
               section.Close();
            }
         }
      }

      /// <summary>
      /// Creates the shared native reactor on first use by allocating 12 bytes with the native new
      /// and constructing the reactor in place, then registers the given event flag on it.
      /// </summary>
      private static unsafe void addReactorFlag(int flag)
      {
         if (null == mApplicationReactor)
         {
            //
            // Note that we're admitting a memory leak for the simple reason that we can't be sure
            // the Editor won't be closed while the gateway assembly is still in memory.  If the
            // gateway is reloaded, our original instance wouldn't be populated with the handlers.
            //
            CApplicationReactorImpl* memory = (CApplicationReactorImpl*)Module1.@new(12u);
            CApplicationReactorImpl* reactor = null;
            bool constructed = false;
            try
            {
               if (memory != null)
               {
                  reactor = Module1.ConstructApplicationReactor(memory);
               }
               // constructed becomes true only if construction did not throw. On an exception the
               // finally block frees the raw memory, mApplicationReactor stays null, and the next
               // call tries again.
               constructed = true;
            }
            finally
            {
               if (!constructed)
               {
                  Module1.@delete(memory);
               }
            }
            mApplicationReactor = reactor;
         }
         // Runs on every call, so each event's flag is registered whether or not the reactor
         // already existed.
         Module1.AddApplicationReactor(mApplicationReactor, flag);
      }

      /// <summary>
      /// Picks an owner window in this order: the given owner if non-null, then the host main
      /// window if it is enabled, and otherwise the most recently active popup owned by the main
      /// window. ShowModelessDialog and ShowModelessWindow repeat the same choice inline.
      /// </summary>
      private static unsafe HWND__* GetSafeOwner(HWND__* owner)
      {
         if (owner != ((HWND__*)0))
         {
            return owner;
         }
         owner = Module1.zdsw_zcadMainWnd();
         if (Module1.IsWindowEnabled(owner) != 0)
         {
            return owner;
         }
         return Module1.GetLastActivePopup(owner);
      }

      //
      // Public Members.
      //
      public static void AddDefaultContextMenuExtension(ContextMenuExtension menuExtension)
      {
         if (menuExtension == null)
         {
            throw new ArgumentNullException();
         }
         if (mDefCtxMenus == null)
         {
            mDefCtxMenus = new ArrayList();
         }
         if (!mDefCtxMenus.Contains(menuExtension))
         {
            mDefCtxMenus.Add(menuExtension);
            menuExtension.doRegister();
         }
      }

      public static void InvokeContextHelp(IntPtr window, int contextId)
      {
      }

      /// <summary>
      /// Reads a window handle stored at a fixed byte offset inside the host frame object and sends
      /// it a message. SendMessageA blocks until that window has processed the message.
      /// </summary>
      public static void Quit()
      {
         unsafe
         {
            Module1.SendMessageA(*(HWND__**)((byte*)Module1.zcedGetZcadFrame() + 272), 16, 0, 0);
         }
      }

      /// <summary>
      /// Mirrors AddDefaultContextMenuExtension. Removing an extension that was never added does
      /// nothing, and unRegister runs only for an extension that was in the list.
      /// </summary>
      public static void RemoveDefaultContextMenuExtension(ContextMenuExtension menuExtension)
      {
         if (menuExtension == null)
         {
            throw new ArgumentNullException();
         }
         if (mDefCtxMenus == null)
         {
            mDefCtxMenus = new ArrayList();
         }
         if (mDefCtxMenus.Contains(menuExtension))
         {
            mDefCtxMenus.Remove(menuExtension);
            menuExtension.unRegister();
         }
      }

      /// <summary>
      /// These overloads forward with persistSizeAndPosition set to true; the parameterless-owner
      /// overload passes a null owner.
      /// </summary>
      public static DialogResult ShowModalDialog(IWin32Window owner, Form formToShow)
      {
         return ShowModalDialog(owner, formToShow, true);
      }

      public static DialogResult ShowModalDialog(IntPtr owner, Form formToShow)
      {
         return ShowModalDialog(owner, formToShow, true);
      }

      public static DialogResult ShowModalDialog(Form formToShow)
      {
         return ShowModalDialog((IWin32Window)null, formToShow);
      }

      /// <summary>
      /// Reading formToShow.Handle creates the native window first. A Form owner becomes the .NET
      /// Owner. Any other owner is applied to the native window by handle, and a null or zero owner
      /// falls back to the main window or its last active popup. Show returns at once without
      /// waiting for the form to close.
      /// </summary>
      public static unsafe void ShowModelessDialog(IWin32Window owner, Form formToShow, bool persistSizeAndPosition)
      {
         //
         // Hook into main window.
         //
         IntPtr child = formToShow.Handle;
         HWND__* childWindow = (HWND__*)child;
         if (childWindow != ((HWND__*)0))
         {
            Form ownerForm = owner as Form;
            if (null != ownerForm)
            {
               formToShow.Owner = ownerForm;
            }
            else
            {
               HWND__* parentWindow = (HWND__*)0;
               if (null != owner)
               {
                  IntPtr parent = owner.Handle;
                  parentWindow = (HWND__*)parent;
               }
               if (parentWindow == ((HWND__*)0))
               {
                  HWND__* mainWindow = Module1.zdsw_zcadMainWnd();
                  if (Module1.IsWindowEnabled(mainWindow) != 0)
                  {
                     parentWindow = mainWindow;
                  }
                  else
                  {
                     parentWindow = Module1.GetLastActivePopup(mainWindow);
                  }
               }
               Module1.SetWindowLongW(childWindow, -8, (IntPtr)parentWindow);
            }
         }
         // The handlers are added on every call, so showing the same form twice attaches them
         // twice and the bounds are read and written twice.
         if (persistSizeAndPosition)
         {
            //
            // Manage size & position.
            //
            formToShow.Load += new System.EventHandler(OnFormLoadInternal);
            formToShow.Closed += new System.EventHandler(OnFormClosedInternal);
         }

         HICON__* iconHandle = Module1.ZcUiGetApplicationIcon(0, false);
         IntPtr icon = new IntPtr(iconHandle);
         formToShow.Icon = Icon.FromHandle(icon);
         formToShow.Show();
      }

      /// <summary>
      /// Forwards with persistSizeAndPosition set to true; the overload taking only the form passes
      /// a null owner.
      /// </summary>
      public static void ShowModelessDialog(IWin32Window owner, Form formToShow)
      {
         ShowModelessDialog(owner, formToShow, true);
      }

      public static void ShowModelessDialog(IntPtr owner, Form formToShow)
      {
         ShowModelessDialog(owner, formToShow, true);
      }

      public static void ShowModelessDialog(Form formToShow)
      {
         ShowModelessDialog((IWin32Window)null, formToShow);
      }

      /// <summary>
      /// A null owner becomes IntPtr.Zero. WindowInteropHelper.Handle is also IntPtr.Zero while the
      /// owner has no native window yet.
      /// </summary>
      public static bool? ShowModalWindow(Window owner, Window formToShow, bool persistSizeAndPosition)
      {
         IntPtr hwnd = IntPtr.Zero;
         if (null != owner)
         {
            hwnd = new WindowInteropHelper(owner).Handle;
         }
         return ShowModalWindow(hwnd, formToShow, persistSizeAndPosition);
      }

      public static bool? ShowModalWindow(Window owner, Window formToShow)
      {
         IntPtr hwnd = IntPtr.Zero;
         if (null != owner)
         {
            hwnd = new WindowInteropHelper(owner).Handle;
         }
         return ShowModalWindow(hwnd, formToShow, true);
      }

      public static bool? ShowModalWindow(IntPtr owner, Window formToShow)
      {
         return ShowModalWindow(owner, formToShow, true);
      }

      public static bool? ShowModalWindow(Window formToShow)
      {
         return ShowModalWindow(IntPtr.Zero, formToShow, true);
      }

      /// <summary>
      /// Turns the owner Window into its handle (IntPtr.Zero when the owner is null) and forwards
      /// to the IntPtr overload.
      /// </summary>
      public static void ShowModelessWindow(Window owner, Window formToShow, bool persistSizeAndPosition)
      {
         IntPtr hwnd = IntPtr.Zero;
         if (null != owner)
         {
            hwnd = new WindowInteropHelper(owner).Handle;
         }
         ShowModelessWindow(hwnd, formToShow, persistSizeAndPosition);
      }

      /// <summary>
      /// The icon and position handlers run on SourceInitialized, once the native handle exists but
      /// before the window is displayed. The icon handler is always attached; the position handlers
      /// only when persistSizeAndPosition is true.
      /// </summary>
      public static unsafe void ShowModelessWindow(IntPtr owner, Window formToShow, bool persistSizeAndPosition)
      {
         //
         // Icon workaround.
         //
         formToShow.SourceInitialized += new System.EventHandler(OnWpfFormLoadIcon);

         //
         // Position workaround.
         //
         if (persistSizeAndPosition)
         {
            formToShow.SourceInitialized += new System.EventHandler(OnWpfFormLoadPosition);
            formToShow.Closed += new System.EventHandler(OnWpfFormClosedPosition);
         }

         //
         // Hook into main window.
         //
         HWND__* parentWindow = (HWND__*)owner;
         HWND__* window;
         if (parentWindow != ((HWND__*)0))
         {
            window = parentWindow;
         }
         else
         {
            HWND__* mainWindow = Module1.zdsw_zcadMainWnd();
            if (Module1.IsWindowEnabled(mainWindow) != 0)
            {
               window = mainWindow;
            }
            else
            {
               window = Module1.GetLastActivePopup(mainWindow);
            }
         }
         // The owner is set on the interop helper before Show, so the chosen native window owns
         // the WPF window from the moment its handle is created.
         WindowInteropHelper helper = new WindowInteropHelper(formToShow);
         helper.Owner = (IntPtr)window;
         formToShow.Show();
      }

      /// <summary>
      /// These overloads pass persistSizeAndPosition as true; a null owner Window or the form-only
      /// overload yields IntPtr.Zero, so the main-window fallback applies.
      /// </summary>
      public static void ShowModelessWindow(Window owner, Window formToShow)
      {
         IntPtr hwnd = IntPtr.Zero;
         if (null != owner)
         {
            hwnd = new WindowInteropHelper(owner).Handle;
         }
         ShowModelessWindow(hwnd, formToShow, true);
      }

      public static void ShowModelessWindow(IntPtr owner, Window formToShow)
      {
         ShowModelessWindow(owner, formToShow, true);
      }

      public static void ShowModelessWindow(Window formToShow)
      {
         ShowModelessWindow(IntPtr.Zero, formToShow, true);
      }

      public static void UpdateScreen()
      {
         Module1.zcedUpdateDisplay();
      }

      // Properties
      public static object ZcadApplication
      {
         get
         {
            unsafe
            {
               IntPtr pApp = new IntPtr(Module1.ZaldelixGetIDispatch(1));
               return Marshal.GetObjectForIUnknown(pApp);
            }
         }
      }

      public static DocumentCollection DocumentManager
      {
         get
         {
            if (mDocmentCollection == null)
            {
               mDocmentCollection = new DocumentCollection();
            }
            return mDocmentCollection;
         }
      }

      /// <summary>
      /// Created on first read and reused afterwards, like DocumentManager and
      /// UserConfigurationManager.
      /// </summary>
      public static EvnoTec.ZaldeLix.Publishing.Publisher Publisher
      {
         get
         {
            if (mPublisher == null)
            {
               mPublisher = new EvnoTec.ZaldeLix.Publishing.Publisher();
            }
            return mPublisher;
         }
      }

      /// <summary>
      /// Each read wraps the host's current status bar by calling StatusBar.Create again.
      /// </summary>
      public static StatusBar StatusBar
      {
         get
         {
            unsafe
            {
               return EvnoTec.ZaldeLix.Windows.StatusBar.Create(Module1.zcedGetApplicationStatusBar());
            }
         }
      }

      public static UserConfigurationManager UserConfigurationManager
      {
         get
         {
            if (mUserConfigManager == null)
            {
               mUserConfigManager = UserConfigurationManager.Create();
            }
            return mUserConfigManager;
         }
      }

      /// <summary>
      /// Returns the version of this assembly as read from its metadata, not a version reported by
      /// the host.
      /// </summary>
      public static Version Version
      {
         get
         {
            return Assembly.GetExecutingAssembly().GetName().Version;
         }
      }

      /// <summary>
      /// The static constructor runs before any member of the class is used, so the host idle
      /// callback is registered before anyone can subscribe to Idle.
      /// </summary>
      static unsafe Application()
      {
         mApplicationReactor = null;
         Module1.zcedRegisterIdle(&OnIdle);
      }

      /// <summary>The host calls this when it waits for the user's next command.</summary>
      private static void OnIdle()
      {
         raise_Idle(null, EventArgs.Empty);
      }
      // Event handlers - Accessors
      public static event System.EventHandler BeginQuit
      {
         // The first subscriber sets reactor flag 4. Each reactor-backed event has its own bit: 1
         // SystemVariableChanged, 2 SystemVariableChanging, 4 BeginQuit, 8 QuitWillStart, 0x10
         // QuitAborted.
         add
         {
            if (mEBeginQuit == null)
            {
               unsafe
               {
                  addReactorFlag(4);
               }
            }
            mEBeginQuit = (System.EventHandler)Delegate.Combine(mEBeginQuit, value);
         }
         // When Delegate.Remove leaves no handlers, the event's flag is cleared again.
         remove
         {
            mEBeginQuit = (System.EventHandler)Delegate.Remove(mEBeginQuit, value);
            if (mEBeginQuit == null)
            {
               unsafe
               {
                  removeReactorFlag(4);
               }
            }
         }
      }

      static TabbedDialogEventHandler mCustomizeDialogHandlers;

      /// <summary>
      /// Subscribers are kept in mCustomizeDialogHandlers; FireDisplayingCustomizeDialog
      /// reaches them through raise_DisplayingCustomizeDialog.
      /// </summary>
      public static event TabbedDialogEventHandler DisplayingCustomizeDialog
      {
         // Synchronized on a static accessor locks the type, so concurrent adds and removes are
         // serialized. The matching raise_… copies the field to a local so a concurrent remove
         // cannot null it between the test and the call.
         [MethodImpl(MethodImplOptions.Synchronized)]
         add
         {
            mCustomizeDialogHandlers = (TabbedDialogEventHandler)Delegate.Combine(mCustomizeDialogHandlers, value);
         }
         [MethodImpl(MethodImplOptions.Synchronized)]
         remove
         {
            mCustomizeDialogHandlers = (TabbedDialogEventHandler)Delegate.Remove(mCustomizeDialogHandlers, value);
         }
      }
      protected static void raise_DisplayingCustomizeDialog(object value0, TabbedDialogEventArgs value1)
      {
         TabbedDialogEventHandler handler = mCustomizeDialogHandlers;
         if (handler != null)
         {
            handler(value0, value1);
         }
      }


      static TabbedDialogEventHandler mDraftingSettingsDialogHandlers;

      /// <summary>
      /// Same locking and raise pattern as DisplayingCustomizeDialog;
      /// FireDisplayingDraftingSettingsDialog is its only raiser in this class.
      /// </summary>
      public static event TabbedDialogEventHandler DisplayingDraftingSettingsDialog
      {
         [MethodImpl(MethodImplOptions.Synchronized)]
         add
         {
            mDraftingSettingsDialogHandlers = (TabbedDialogEventHandler)Delegate.Combine(mDraftingSettingsDialogHandlers, value);
         }
         [MethodImpl(MethodImplOptions.Synchronized)]
         remove
         {
            mDraftingSettingsDialogHandlers = (TabbedDialogEventHandler)Delegate.Remove(mDraftingSettingsDialogHandlers, value);
         }
      }
      protected static void raise_DisplayingDraftingSettingsDialog(object value0, TabbedDialogEventArgs value1)
      {
         TabbedDialogEventHandler handler = mDraftingSettingsDialogHandlers;
         if (handler != null)
         {
            handler(value0, value1);
         }
      }


      static TabbedDialogEventHandler mOptionDialogHandlers;

      /// <summary>
      /// Same pattern; FireDisplayingOptionDialog raises it when the options dialog asks
      /// addOptionsDlgTab for tabs.
      /// </summary>
      public static event TabbedDialogEventHandler DisplayingOptionDialog
      {
         [MethodImpl(MethodImplOptions.Synchronized)]
         add
         {
            mOptionDialogHandlers = (TabbedDialogEventHandler)Delegate.Combine(mOptionDialogHandlers, value);
         }
         [MethodImpl(MethodImplOptions.Synchronized)]
         remove
         {
            mOptionDialogHandlers = (TabbedDialogEventHandler)Delegate.Remove(mOptionDialogHandlers, value);
         }
      }
      protected static void raise_DisplayingOptionDialog(object value0, TabbedDialogEventArgs value1)
      {
         TabbedDialogEventHandler handler = mOptionDialogHandlers;
         if (handler != null)
         {
            handler(value0, value1);
         }
      }


      /// <summary>
      /// Backed by reactor flag 0x10 and raised through FireQuitAborted.
      /// </summary>
      public static event EventHandler QuitAborted
      {
         add
         {
            if (mEQuitAborted == null)
            {
               unsafe
               {
                  addReactorFlag(0x10);
               }
            }
            mEQuitAborted = (System.EventHandler)Delegate.Combine(mEQuitAborted, value);
         }
         remove
         {
            mEQuitAborted = (System.EventHandler)Delegate.Remove(mEQuitAborted, value);
            if (mEQuitAborted == null)
            {
               unsafe
               {
                  removeReactorFlag(0x10);
               }
            }
         }
      }

      /// <summary>
      /// Backed by reactor flag 8 and raised through FireQuitWillStart.
      /// </summary>
      public static event EventHandler QuitWillStart
      {
         add
         {
            if (mEQuitWillStart == null)
            {
               unsafe
               {
                  addReactorFlag(8);
               }
            }
            mEQuitWillStart = (System.EventHandler)Delegate.Combine(mEQuitWillStart, value);
         }
         remove
         {
            mEQuitWillStart = (System.EventHandler)Delegate.Remove(mEQuitWillStart, value);
            if (mEQuitWillStart == null)
            {
               unsafe
               {
                  removeReactorFlag(8);
               }
            }
         }
      }

      /// <summary>
      /// Backed by reactor flag 1 and raised through FireSystemVariableChanged.
      /// </summary>
      public static event SystemVariableChangedEventHandler SystemVariableChanged
      {
         add
         {
            if (mESystemVariableChanged == null)
            {
               unsafe
               {
                  addReactorFlag(1);
               }
            }
            mESystemVariableChanged = (SystemVariableChangedEventHandler)Delegate.Combine(mESystemVariableChanged, value);
         }
         remove
         {
            mESystemVariableChanged = (SystemVariableChangedEventHandler)Delegate.Remove(mESystemVariableChanged, value);
            if (mESystemVariableChanged == null)
            {
               unsafe
               {
                  removeReactorFlag(1);
               }
            }
         }
      }

      /// <summary>
      /// Backed by reactor flag 2 and raised through FireSystemVariableChanging.
      /// </summary>
      public static event SystemVariableChangingEventHandler SystemVariableChanging
      {
         add
         {
            if (mESystemVariableChanging == null)
            {
               unsafe
               {
                  addReactorFlag(2);
               }
            }
            mESystemVariableChanging = (SystemVariableChangingEventHandler)Delegate.Combine(mESystemVariableChanging, value);
         }
         remove
         {
            mESystemVariableChanging = (SystemVariableChangingEventHandler)Delegate.Remove(mESystemVariableChanging, value);
            if (mESystemVariableChanging == null)
            {
               unsafe
               {
                  removeReactorFlag(2);
               }
            }
         }
      }

      /// <summary>
      /// Needs no reactor flag, because the host callback is registered once in the static
      /// constructor and OnIdle forwards to these handlers.
      /// </summary>
      public static event System.EventHandler Idle
      {
         [MethodImpl(MethodImplOptions.Synchronized)]
         add
         {
            mIdleHandlers = (EventHandler)Delegate.Combine(mIdleHandlers, value);
         }
         [MethodImpl(MethodImplOptions.Synchronized)]
         remove
         {
            mIdleHandlers = (EventHandler)Delegate.Remove(mIdleHandlers, value);
         }
      }
      protected static void raise_Idle(object value0, EventArgs value1)
      {
         EventHandler handler = mIdleHandlers;
         if (handler != null)
         {
            handler(value0, value1);
         }
      }
      static EventHandler mIdleHandlers;
      /// <summary>
      /// Subscribers are combined into mEPreTranslateMessage without locking and without any host
      /// registration.
      /// </summary>
      public static event PreTranslateMessageEventHandler PreTranslateMessage
      {
         add
         {
            mEPreTranslateMessage = (PreTranslateMessageEventHandler)Delegate.Combine(mEPreTranslateMessage, value);
         }
         remove
         {
            mEPreTranslateMessage = (PreTranslateMessageEventHandler)Delegate.Remove(mEPreTranslateMessage, value);
         }
      }
      static PreTranslateMessageEventHandler mEPreTranslateMessage;

      /// <summary>Tells the host which functions add the extension tabs of its three tabbed dialogs.</summary>
      internal static unsafe void registerExtendedTabs()
      {
         // The first argument selects the host dialog: 0 options, 1 customize, 2 drafting
         // settings.
         Module1.ZcUiRegisterTabExtension(0, &addOptionsDlgTab);
         Module1.ZcUiRegisterTabExtension(1, &addCuiDlgTab);
         Module1.ZcUiRegisterTabExtension(2, &addDrawingSettingsDlgTab);
      }
   }
}
