/*
 * Wraps a native document pointer, with Create reusing the wrapper that the document manager
 * already holds for that pointer. Document events are subscribed lazily. The first handler added
 * to an event sets that event's bit on a native editor reactor, which is itself created on first
 * need, and removing the last handler clears the bit again. The internal Fire methods invoke the
 * stored delegates with the document as sender. The Editor and the UserData table are also created
 * on first access. DocumentLock releases its unmanaged object on Dispose, and
 * DocumentBeginCloseEventArgs carries a one-way veto flag.
 */
using System;
using System.Collections.Generic;
using EvnoTec.ZaldeLix.Runtime;
using EvnoTec.ZaldeLix.Internal;

namespace EvnoTec.ZaldeLix.ApplicationServices {
public partial class DocumentLock : IDisposable
{
    /// <summary>
    /// Only stores the document; it takes no native action here.
    /// </summary>
    internal DocumentLock( Document doc )
    {
        mDocument = doc;
    }   

    /// <summary>
    /// With disposing true, the unmanaged object is released through DeleteUnmanagedObject.
    /// </summary>
    protected virtual void Dispose( bool disposing )
    {
        if( disposing )
            DeleteUnmanagedObject();
        else
            this.GetType().BaseType.GetMethod( "Finalize", 
                System.Reflection.BindingFlags.Instance | 
                System.Reflection.BindingFlags.InvokeMethod |
                System.Reflection.BindingFlags.NonPublic ).Invoke( this, null );
    }

    /// <summary>
    /// Releases the unmanaged object, then suppresses finalization.
    /// </summary>
    public void Dispose()
    {
        Dispose( true );
        GC.SuppressFinalize( this );
    }

    private Document mDocument;
}

/// <summary>
/// Passed to BeginDocumentClose handlers; after firing, the caller reads IsVetoed.
/// </summary>
public sealed class DocumentBeginCloseEventArgs : EventArgs
{
    public DocumentBeginCloseEventArgs()
    {
        mbIsVeto = false;
    }
    
    /// <summary>
    /// Once any handler calls Veto, the flag stays true, because no member resets it.
    /// </summary>
    public void Veto()
    {
        mbIsVeto = true;
    }

    internal bool IsVetoed 
    { 
        get 
        { 
            return mbIsVeto;
        } 
    }

    private bool mbIsVeto;
}
    
[Wrapper("AcApDocument")]
public sealed unsafe partial class Document : DisposableWrapper
{
    static Document()
    {
    }

    /// <summary>
    /// Reinterprets the wrapped UnmanagedObject handle as the native document pointer. Native calls
    /// such as PushDbmod and addReactorFlag rely on it.
    /// </summary>
    internal ZcApDocument* GetImpObj()
    {
        return (ZcApDocument*)UnmanagedObject.ToPointer();
    }

    public static Document Create( IntPtr unmanagedPointer )
    {
        return Create( ( ZcApDocument* )unmanagedPointer.ToPointer() );
    }

    /// <summary>
    /// Looks up the existing wrapper first, so repeated calls with the same pointer return the same
    /// object. For example, the first call for pointer P creates and registers a wrapper, and a
    /// second call for P returns that same wrapper.
    /// </summary>
    internal static Document Create( ZcApDocument* doc )
    {
        Document wrapper;
        DocumentCollection docMgr = Application.DocumentManager;
        wrapper = docMgr.LookupDocument( doc );
        if( wrapper == null )
        {
            wrapper = new Document( doc );
            // Registering the new wrapper is what lets the next LookupDocument find it.
            docMgr.AddDocument( doc, wrapper );
        }

        return wrapper;
    }

    /// <summary>
    /// Each event owns one distinct power-of-two bit, from 1 up to 16384. This add sets bit 8192
    /// only when the handler list goes from empty to non-empty, so the reactor sees one flag change
    /// per event rather than one per handler.
    /// </summary>
    public event DrawingOpenEventHandler BeginDwgOpen
    {
       add
       {
           if( mEBeginDwgOpen == null )
               addReactorFlag( 8192 );
           mEBeginDwgOpen += value;
        }
        remove
        {
            // Delegate.Remove leaves the list unchanged if the handler was never added. The bit is
            // cleared only when the list becomes null. For example, with handlers A and B
            // subscribed, removing A keeps bit 8192 set, and removing B then clears it.
            DrawingOpenEventHandler delHandler = (DrawingOpenEventHandler) Delegate.Remove( mEBeginDwgOpen ,value);
            mEBeginDwgOpen = delHandler;
            if( mEBeginDwgOpen == null )
                removeReactorFlag( 8192 );
       }
   }

    public event DrawingOpenEventHandler EndDwgOpen
    {
        add
        {
            if( mEEndDwgOpen == null )
                addReactorFlag( 16384 );
            mEEndDwgOpen += value;
        }
        remove
        {
            DrawingOpenEventHandler delHandler = (DrawingOpenEventHandler) Delegate.Remove( mEEndDwgOpen ,value);
            mEEndDwgOpen = delHandler;
            if( mEEndDwgOpen == null )
                removeReactorFlag( 16384 );
       }
   }

	/// <summary>
	/// Handlers receive DocumentBeginCloseEventArgs and can call Veto on it. This event uses bit
	/// 256.
	/// </summary>
	public event DocumentBeginCloseEventHandler BeginDocumentClose
    {
        add
        {
            if( mEBeginDocumentClose == null )
                addReactorFlag( 256 );
            mEBeginDocumentClose += value;
        }
        remove
        {
            DocumentBeginCloseEventHandler delHandler = (DocumentBeginCloseEventHandler) Delegate.Remove( mEBeginDocumentClose, value );
            mEBeginDocumentClose = delHandler;
            if( mEBeginDocumentClose == null )
                removeReactorFlag( 256 );
       }
   }

    /// <summary>
    /// The close-related events use bits 512 (CloseAborted) and 1024 (CloseWillStart).
    /// </summary>
    public event EventHandler CloseAborted
    {
        add
        {
            if( mECloseAborted == null )
                addReactorFlag( 512 );
            mECloseAborted += value;
        }
        remove
        {
            EventHandler delHandler = (EventHandler) Delegate.Remove( mECloseAborted, value );
            mECloseAborted = delHandler;
            if( mECloseAborted == null )
                removeReactorFlag( 512 );
       }
   }

    public event EventHandler CloseWillStart
    {
        add
        {
            if( mECloseWillStart == null )
                addReactorFlag( 1024 );
            mECloseWillStart += value;
        }
        remove
        {
            EventHandler delHandler = (EventHandler) Delegate.Remove( mECloseWillStart, value);
            mECloseWillStart = delHandler;
            if( mECloseWillStart == null )
                removeReactorFlag( 1024 );
       }
   }

    public event EventHandler ImpliedSelectionChanged
        {
            add
            {
                if( mEImpliedSelectionChanged == null )
                    addReactorFlag( 2048 );
                mEImpliedSelectionChanged += value;
            }
            remove
            {
                EventHandler delHandler = (EventHandler) Delegate.Remove( mEImpliedSelectionChanged, value);
                mEImpliedSelectionChanged = delHandler;
                if( mEImpliedSelectionChanged == null )
                    removeReactorFlag( 2048 );
       }
   }

    public event EventHandler ViewChanged
        {
            add
            {
                if( mEViewChanged == null )
                    addReactorFlag( 4096 );
                mEViewChanged += value;
            }
            remove
            {
                EventHandler delHandler = (EventHandler) Delegate.Remove( mEViewChanged, value );
                mEViewChanged = delHandler;
                if( mEViewChanged == null )
                    removeReactorFlag( 4096 );
       }
   }

    /// <summary>
    /// The four command events use bits 2 (WillStart), 4 (Ended), 8 (Cancelled) and 16 (Failed).
    /// </summary>
    public event CommandEventHandler CommandCancelled
        {
            add
            {
                if( mECommandCancelled == null )
                    addReactorFlag( 8 );
                mECommandCancelled += value;
            }
            remove
            {
                CommandEventHandler delHandler = (CommandEventHandler) Delegate.Remove( mECommandCancelled, value );
                mECommandCancelled = delHandler;
                if( mECommandCancelled == null )
                    removeReactorFlag( 8 );
       }
   }

    public event CommandEventHandler CommandEnded
        {
            add
            {
                if( mECommandEnded == null )
                    addReactorFlag( 4 );
                mECommandEnded += value;
            }
            remove
            {
                CommandEventHandler delHandler = (CommandEventHandler) Delegate.Remove( mECommandEnded, value);
                mECommandEnded = delHandler;
                if( mECommandEnded == null )
                    removeReactorFlag( 4 );
       }
   }

    public event CommandEventHandler CommandFailed
        {
            add
            {
                if( mECommandFailed == null )
                    addReactorFlag( 16 );
                mECommandFailed += value;
            }
            remove
            {
                CommandEventHandler delHandler = (CommandEventHandler) Delegate.Remove( mECommandFailed, value);
                mECommandFailed = delHandler;
                if( mECommandFailed == null )
                    removeReactorFlag( 16 );
       }
   }

    public event CommandEventHandler CommandWillStart
        {
            add
            {
                if( mECommandWillStart == null )
                    addReactorFlag( 2 );
                mECommandWillStart += value;
            }
            remove
            {
                CommandEventHandler delHandler = (CommandEventHandler) Delegate.Remove( mECommandWillStart, value);
                mECommandWillStart = delHandler;
                if( mECommandWillStart == null )
                    removeReactorFlag( 2 );
       }
   }

    /// <summary>
    /// The Lisp events use bits 32 (WillStart), 64 (Ended) and 128 (Cancelled).
    /// </summary>
    public event EventHandler LispCancelled
        {
            add
            {
                if( mELispCancelled == null )
                    addReactorFlag( 128 );
                mELispCancelled += value;
            }
            remove
            {
                EventHandler delHandler = (EventHandler) Delegate.Remove( mELispCancelled, value );
                mELispCancelled = delHandler;
                if( mELispCancelled == null )
                    removeReactorFlag( 128 );
       }
   }

    public event EventHandler LispEnded
        {
            add
            {
                if( mELispEnded == null )
                    addReactorFlag( 64 );
                mELispEnded += value;
            }
            remove
            {
                EventHandler delHandler = (EventHandler) Delegate.Remove( mELispEnded, value);
                mELispEnded = delHandler;
                if( mELispEnded == null )
                    removeReactorFlag( 64 );
       }
   }

    public event LispWillStartEventHandler LispWillStart
        {
            add
            {
                if( mELispWillStart == null )
                    addReactorFlag( 32 );
                mELispWillStart += value;
            }
            remove
            {
                LispWillStartEventHandler delHandler = (LispWillStartEventHandler) Delegate.Remove( mELispWillStart, value);
                mELispWillStart = delHandler;
                if( mELispWillStart == null )
                    removeReactorFlag( 32 );
       }
   }

    /// <summary>
    /// Uses bit 1, the lowest of the reactor flags.
    /// </summary>
    public event UnknownCommandEventHandler UnknownCommand
        {
            add
            {
                if( mEUnknownCommand == null )
                    addReactorFlag( 1 );
                mEUnknownCommand += value;
            }
            remove
            {
                UnknownCommandEventHandler delHandler = (UnknownCommandEventHandler) Delegate.Remove( mEUnknownCommand, value);
                mEUnknownCommand = delHandler;
                if( mEUnknownCommand == null )
                    removeReactorFlag( 1 );
	   }
   }

    /// <summary>
    /// Created on first access and cached, so every later call returns the same Editor instance.
    /// </summary>
    public EvnoTec.ZaldeLix.EditorInput.Editor Editor
    {
        get
        {
            if( mEditor == null )
                mEditor = new EvnoTec.ZaldeLix.EditorInput.Editor( this );
            return mEditor;
        }
    }

    public System.Drawing.Bitmap CapturePreviewImage( uint width, uint height )
    {
        return null;
    }

    /// <summary>
    /// Both close methods funnel into CloseInternal. Discard passes true with no file name, while
    /// save passes false with the target name.
    /// </summary>
    public void CloseAndDiscard()
    {
        CloseInternal( true, null );
    }

    public void CloseAndSave( string fileName )
    {
        CloseInternal( false, fileName );
    }

    /// <summary>
    /// Forwards to the overload with true.
    /// </summary>
    public DocumentLockMode LockMode()
    {
        return LockMode( true );
    }

    public void UpgradeDocOpen()
    {
    }

    public void DowngradeDocOpen( bool bPromptForSave )
    {
    }

    public void PushDbmod()
    {
        // Forwards directly to the native document through GetImpObj.
        Module1.zcapDocumentPushDbmod( GetImpObj() );
    }

    public void PopDbmod()
    {
        Module1.zcapDocumentPopDbmod( GetImpObj() );
    }

    protected sealed override void DeleteUnmanagedObject()
    {
        // never delete unmanaged memory in this class
        // since all Document objects are owned by Doc manager 
    }

    /// <summary>
    /// Each Fire method does nothing when there are no subscribers. Otherwise the handlers run
    /// synchronously in subscription order, with this document as sender. An exception thrown by a
    /// handler propagates and skips the remaining handlers.
    /// </summary>
    internal void FireBeginDwgOpen(DrawingOpenEventArgs e)
    {
        if(mEBeginDwgOpen != null)
            mEBeginDwgOpen(this, e);
    }

    internal void FireEndDwgOpen(DrawingOpenEventArgs e)
    {
        if(mEEndDwgOpen != null)
            mEEndDwgOpen(this, e);
    }

    /// <summary>
    /// Handlers share the same args object, so the caller can check e.IsVetoed after this returns.
    /// </summary>
    internal void FireBeginDocumentClose(DocumentBeginCloseEventArgs e)
    {
        if(mEBeginDocumentClose != null)
            mEBeginDocumentClose(this, e);
    }

    internal void FireCloseAborted(EventArgs e)
    {
        if(mECloseAborted != null)
            mECloseAborted(this, e);
    }

    internal void FireCloseWillStart(EventArgs e)
    {
        if(mECloseWillStart != null)
            mECloseWillStart(this, e);
    }

    internal void FireImpliedSelectionChanged(EventArgs e)
    {
        if(mEImpliedSelectionChanged != null)
            mEImpliedSelectionChanged(this, e);
    }

    internal void FireViewChanged(EventArgs e)
    {
        if(mEViewChanged != null)
            mEViewChanged(this, e);
    }

    internal void FireCommandCancelled(CommandEventArgs e)
    {
        if(mECommandCancelled != null)
            mECommandCancelled(this, e);
    }

    internal void FireCommandEnded(CommandEventArgs e)
    {
        if(mECommandEnded != null)
            mECommandEnded(this, e);
    }

    internal void FireCommandFailed(CommandEventArgs e)
    {
        if(mECommandFailed != null)
            mECommandFailed(this, e);
    }

    internal void FireCommandWillStart(CommandEventArgs e)
    {
        if(mECommandWillStart != null)
            mECommandWillStart(this, e);
    }

    internal void FireLispCancelled(EventArgs e)
    {
        if(mELispCancelled != null)
            mELispCancelled(this, e);
    }

    internal void FireLispEnded(EventArgs e)
    {
        if(mELispEnded != null)
            mELispEnded(this, e);
    }

    internal void FireLispWillStart(LispWillStartEventArgs e)
    {
        if(mELispWillStart != null)
            mELispWillStart(this, e);
    }

    internal void FireUnknownCommand(UnknownCommandEventArgs e)
    {
        if(mEUnknownCommand != null)
            mEUnknownCommand(this, e);
    }

    /// <summary>
    /// Created on first access. The same Hashtable is then returned for the life of this wrapper.
    /// </summary>
    public System.Collections.Hashtable UserData
    {
        get
        {
            if( mUserResources == null )
                mUserResources = new System.Collections.Hashtable();
            return mUserResources;
        }
    }

    /// <summary>
    /// The reactor is shared by all events and created only on the first flag request. A raw
    /// 20-byte block is constructed in place with this document. If that returns null or throws,
    /// the block is freed and mDocEditorReactor stays null, so the next call tries again.
    /// </summary>
    internal void addReactorFlag( int flag )
    {
        if( mDocEditorReactor == null )
        {
            MgDocEditorReactorImp* pTmpReactorImpl = (MgDocEditorReactorImp*)Module1.@new( 20u );
            try
            {
                mDocEditorReactor = pTmpReactorImpl != null ? Module1.zcapDocumentEditorReactorCreateP( pTmpReactorImpl, this ) : null;
            }
            finally
            {
                if( mDocEditorReactor == null )
                    Module1.delete( pTmpReactorImpl );
            }
        }
        // Runs on every call, whether or not the reactor was just created.
        Module1.EditorReactorAddFlag( mDocEditorReactor, flag );
    }

    System.Collections.Hashtable mUserResources;
    EditorInput.Editor mEditor;
    GraphicsSystem.Manager mGsManager;
    /// <summary>
    /// Null until the first event subscription, and shared by every event accessor afterwards.
    /// </summary>
    internal MgDocEditorReactorImp* mDocEditorReactor;
    /// <summary>
    /// A null delegate field means the event has no subscribers, and that null state is what the
    /// accessors check to decide when to set or clear the reactor bit.
    /// </summary>
    internal DrawingOpenEventHandler mEBeginDwgOpen;
    internal DrawingOpenEventHandler mEEndDwgOpen;
    internal DocumentBeginCloseEventHandler mEBeginDocumentClose;
    internal EventHandler mECloseAborted;
    internal EventHandler mECloseWillStart;
    internal EventHandler mEImpliedSelectionChanged;
    internal EventHandler mEViewChanged;
    internal CommandEventHandler mECommandCancelled;
    internal CommandEventHandler mECommandEnded;
    internal CommandEventHandler mECommandFailed;
    internal CommandEventHandler mECommandWillStart;
    internal EventHandler mELispCancelled;
    internal EventHandler mELispEnded;
    internal LispWillStartEventHandler mELispWillStart;
    internal UnknownCommandEventHandler mEUnknownCommand;
}
}
