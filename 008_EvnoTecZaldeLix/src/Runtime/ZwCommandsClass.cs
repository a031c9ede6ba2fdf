/*
 * Command registration and dispatch: each CommandProxy pairs a command's global and local names
 * with a MethodInfo and a delegate that native code can call through a function pointer, and the
 * owning CommandClass runs the method when that delegate fires. PerDocumentCommandClass overrides
 * Invoke so that methods run on one object per active document, created on first use and disposed
 * when that document is about to be destroyed. It subscribes to the document manager's
 * DocumentToBeDestroyed event in its constructor and unsubscribes on dispose, so Dispose must be
 * called to drop that subscription.
 */
using System;
using System.Windows.Forms;
using System.Reflection;
using System.Resources;
using System.Collections.Generic;

using EvnoTec.ZaldeLix.Runtime;
using EvnoTec.ZaldeLix.Windows;
using EvnoTec.ZaldeLix.Colors;
using EvnoTec.ZaldeLix.ApplicationServices;
using EvnoTec.ZaldeLix.EditorInput;
using EvnoTec.ZaldeLix.DatabaseServices;
using System.Runtime.InteropServices;

namespace EvnoTec.ZaldeLix.Runtime
{
    internal partial class CommandClass : IDisposable
    {

        protected partial class CommandProxy
        {
            /// <summary>
            /// Sequential number for Lisp functions, and -1 for ordinary commands.
            /// </summary>
            private int   mFuncNumber;
            private string      mGlobal;
            private Delegate    mManagedInvoker;
            private string      mLocal;
            private MethodInfo  mMethodInfo;
            private CommandClass mCmdClass;

            // Current starting offset for command function numbers
            private static int s_funcNumberIndex;
            //-------------------------------------------------------------

            public CommandProxy(CommandClass pClass, string pGlobal, string pLocal,
                                MethodInfo method, bool isLisp)
            {
                // Lisp functions take the next number from a static counter shared by all proxies,
                // starting at 0 (first proxy 0, next 1); ordinary commands get -1 and leave the
                // counter unchanged.
                if ( isLisp ) {
                    mFuncNumber = s_funcNumberIndex++;
                } else {
                    mFuncNumber = -1;
                }
                mMethodInfo = method;
                mCmdClass = pClass;
                mGlobal = pGlobal;
                mLocal = pLocal;
                // The delegate type chooses the dispatch path: LispInvokeHandler for Lisp
                // functions, CommandInvokeHandler bound to invokeMethod for commands.
                if ( isLisp ) {
                    mManagedInvoker = new LispInvokeHandler(invokeLispMethod);
                } else {
                    mManagedInvoker = new CommandInvokeHandler(invokeMethod);
                }
            }
            //-------------------------------------------------------------

            public short funcNumber() { 
                // Narrowed to short; non-Lisp commands keep -1.
                return ( short) mFuncNumber;
            }

            //-------------------------------------------------------------

            public unsafe void* funcAddr()
            {
                // The function pointer does not keep the delegate alive; holding it in
                // mManagedInvoker keeps the pointer valid for as long as this proxy is referenced.
                return Marshal.GetFunctionPointerForDelegate(mManagedInvoker).ToPointer();
            }

            //-------------------------------------------------------------

            public Delegate managedDelegate()
            { 
                return mManagedInvoker;
            }

            //-------------------------------------------------------------

            public string globalName() { return mGlobal; }

            //-------------------------------------------------------------

            public string localName() { return mLocal; }

            //-------------------------------------------------------------

            // invoke the command
            private void invokeMethod()
            {
                // invoke the command function
                try
                {
                    // Runs as a plain command with the Lisp flag false; any exception is
                    // swallowed, so none escapes from the delegate.
                    mCmdClass.Invoke(mMethodInfo, false);
                }
                catch(System.Exception)
                {
                    // Do nothing
                }
            }
        }

        private List<string> mCmdGroups;
        private List<CommandProxy> mCmdProxies;
        private unsafe ContextMenuExtImpl * mCtxMenuImp;

        public unsafe CommandClass()
        {
            // Collect commands
            mCmdProxies = new List<CommandProxy>();
            // Collect group of commands
            mCmdGroups = new List<string>();

            // No context menu extension exists at construction.
            mCtxMenuImp = null;
        }
        //
        // Invoke the method
        //
        public virtual void Invoke(MethodInfo mi, bool bLispFunction)
        {
            // The base behaviour passes null as the target object; PerDocumentCommandClass
            // overrides this to pass a per-document instance.
            InvokeHelperWithExceptionFilter(mi, null, bLispFunction);
        }

        /// <summary>
        /// Only the disposing path does work here; the false branch does nothing.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (disposing) {
                // Free any other managed objects here.
                Cleanup();
            }
        }

        public void Dispose() {
            // Finalization is suppressed after cleanup has already run.
            Dispose(true);

            // Take yourself off of the Finalization queue
            // to prevent finalization code for this object
            // from executing a second time.
            GC.SuppressFinalize(this);
        }
    }
    //
    // Provide helper function to track a document-specific command class 
    //
    internal class PerDocumentCommandClass : CommandClass
    {
        //-------------------------------------------------------------

        private Dictionary<Document, Object> mDocCmdMapper;

        //-------------------------------------------------------------
        public PerDocumentCommandClass()
        {
            // The flag becomes true only after the event subscription succeeds; if anything before
            // that throws, the finally block disposes the base part so its allocations are
            // released.
            bool bDispose = false;
            try {
                mDocCmdMapper = new Dictionary<Document, Object>();

                EvnoTec.ZaldeLix.ApplicationServices.Application.DocumentManager.DocumentToBeDestroyed += OnDocumentToBeDestroyed;
                bDispose = true;
            } finally {
                if ( bDispose == false) {
                    // The base constructor has done allocations and we are 
                    // throwing an exception. So we need to call Dispose
                    base.Dispose(true);
                }
            }
        }
        //-------------------------------------------------------------

        private void Cleanup()
        {
            // Removes the handler added in the constructor, so the document manager no longer
            // references this instance through the event.
            EvnoTec.ZaldeLix.ApplicationServices.Application.DocumentManager.DocumentToBeDestroyed -= OnDocumentToBeDestroyed;
            //-------------------------------------------------------------
        }

        //-------------------------------------------------------------
        public override void Invoke(MethodInfo mi, bool bLispFunction)
        {
            // Looks up the active document's instance; on the first command in a document, an
            // object of the method's reflected type is created through Factory and cached, so
            // later commands in that document share its state.
            Object obj = null;
            Document doc = EvnoTec.ZaldeLix.ApplicationServices.Application.DocumentManager.MdiActiveDocument;
            if(! mDocCmdMapper.TryGetValue(doc, out obj))
            {
                obj = Factory.Create(mi.ReflectedType);
                mDocCmdMapper.Add(doc, obj);
            }
            InvokeHelperWithExceptionFilter(mi, obj, bLispFunction);
        }

        //-------------------------------------------------------------
        public virtual void OnDocumentToBeDestroyed(object sender, DocumentCollectionEventArgs e)
        {
            // Disposes the closing document's object if it implements IDisposable, then removes
            // the entry so the dictionary holds neither the document nor its object.
            Object obj = null;

            // find the associated command object for the document closing...
            if(mDocCmdMapper.TryGetValue(e.Document, out obj))
            {
                IDisposable disposableObj = obj as IDisposable;
                if (disposableObj != null)
                {
                    disposableObj.Dispose();
                }

                // remove from the command mapper
                mDocCmdMapper.Remove(e.Document);
            }
        }

        //-------------------------------------------------------------
        [System.Runtime.ExceptionServices.HandleProcessCorruptedStateExceptions]
        protected override void Dispose(bool disposing)
        {
            if (disposing) {
                // Free any other managed objects here.
                try {
                    // Unsubscribes first; the finally block still runs the base dispose if Cleanup
                    // throws.
                    Cleanup();
                } finally {
                    base.Dispose(true);
                }
            } else {
                // Release any unmanaged resources not wrapped by safe handles here
                base.Dispose(false);
            }
            //-------------------------------------------------------------

        }
        //-------------------------------------------------------------    
    }
}
