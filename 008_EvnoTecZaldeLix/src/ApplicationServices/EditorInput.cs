/*
 * Wraps the editor's native user-interaction context and the result objects that prompts return.
 * EditorUserInteraction allocates a native context only when the given WPF window or WinForms
 * control is the current active window, and frees it through Dispose or End. PromptResult holds a
 * status and a string. Its subclasses add an integer, a double, a picked entity with its pick
 * point, or a nested entity's transform and container ids. Constructors that take native pointers
 * copy the values into managed fields, and each ToString wraps the base text in its own
 * parentheses.
 */
using System;
using System.Runtime.CompilerServices;
using System.Windows;
using System.Windows.Interop;
using EvnoTec.ZaldeLix.DatabaseServices;

namespace EvnoTec.ZaldeLix.ApplicationServices {
    /// <summary>
    /// Has only a private constructor, so it cannot be instantiated and serves as a holder for the
    /// nested PromptResult enum.
    /// </summary>
    public sealed class CommandLinePrompts
    {
        private CommandLinePrompts()
        {
        }

        static CommandLinePrompts()
        {
        }

        public enum PromptResult
        {
            OK,
            Cancelled
        }
    }
}

namespace EvnoTec.ZaldeLix.EditorInput {
    /// <summary>
    /// Owns at most one native interaction context at a time, held in mUserInteraction from a
    /// successful construction until CleanupL runs.
    /// </summary>
    public sealed unsafe class EditorUserInteraction : IDisposable
    {
        // called by Editor class only
        internal EditorUserInteraction( Editor editor, Window window )
        {
            // The field starts as null so that the finally block below can tell whether
            // construction succeeded.
            mUserInteraction = null;
            if( window == null )
                throw new ArgumentException( "Invalid window" );
            WindowInteropHelper h = new WindowInteropHelper( window );
            if( h == null )
                throw new ArgumentException( "Invalid window" );
            IntPtr hWnd = h.Handle;
            // The check runs before any native memory is allocated, so a window that does not have
            // focus throws without leaking anything.
            if( (void*)hWnd != (void*)Module1.GetActiveWindow() )
                throw new ArgumentException( "Window is not active" );
            // A raw 32-byte block is allocated and then constructed in place. If the allocation
            // returns null or the constructor throws, mUserInteraction stays null and the finally
            // block frees the raw block.
            MgUserInteractionContext* pInteract = (MgUserInteractionContext*)Module1.@new( 32u );
            try
            {
                // The context is bound to the native document behind editor.Document.
                mUserInteraction = pInteract != null ? Module1.ConstructUserInteractionContext( pInteract, editor.Document.GetImpObj(), true ) : null;
            }
            finally
            {
                if( mUserInteraction == null )
                    Module1.delete( pInteract );
            }
        }

        // called by Editor class only
        internal EditorUserInteraction( Editor editor, System.Windows.Forms.Control form )
        {
            mUserInteraction = null;
            IntPtr hWnd = form.Handle;
            if( (void*)hWnd != (void*)Module1.GetActiveWindow() )
                throw new ArgumentException( "Form is not active" );
            // Follows the same allocate, construct and free-on-failure sequence as the Window
            // overload.
            MgUserInteractionContext* pInteract = (MgUserInteractionContext*)Module1.@new( 32u );
            try
            {
                mUserInteraction = pInteract != null ? Module1.ConstructUserInteractionContext( pInteract, editor.Document.GetImpObj(), true ) : null;
            }
            finally
            {
                if( mUserInteraction == null )
                    Module1.delete( pInteract );
            }
        }

        /// <summary>
        /// Destroys the context before freeing its memory, then nulls the field. A second call
        /// therefore does nothing, which makes End followed by Dispose harmless.
        /// </summary>
        private void CleanupL()
        {
            if( mUserInteraction != null )
            {
                MgUserInteractionContext* impObj = mUserInteraction;
                Module1.DestroyUserInteractionContext( impObj );
                Module1.delete( impObj );
                mUserInteraction = null;
            }
        }

        public void End()
        {
            if( this != null )
                ( (IDisposable)this).Dispose();
        }

        protected void Dispose( bool disposing )
        {
            if( disposing )
                CleanupL();
            else
                this.GetType().BaseType.GetMethod( "Finalize", 
                    System.Reflection.BindingFlags.Instance | 
                    System.Reflection.BindingFlags.InvokeMethod |
                    System.Reflection.BindingFlags.NonPublic ).Invoke( this, null );
        }

        /// <summary>
        /// Releases the native context, then suppresses finalization because nothing is left to
        /// clean up.
        /// </summary>
        public void Dispose()
        {
            Dispose( true );
            GC.SuppressFinalize( this );
        }

        private MgUserInteractionContext* mUserInteraction;
    }

    public partial class PromptResult
    {

        internal PromptResult( PromptStatus status, string result )
        {
            mStatus = status;
            mRetString = result;
        }

        /// <summary>
        /// The integer is cast straight to PromptStatus, so native return codes must use the same
        /// numeric values as the enum members.
        /// </summary>
        internal PromptResult( int retcode, string result ) : this( (PromptStatus)retcode, result )
        {
        }

        /// <summary>
        /// new string(char*) reads up to the null terminator and copies the characters, so the
        /// native buffer is not referenced afterwards.
        /// </summary>
        internal unsafe PromptResult( Zcad.PromptStatus retcode, char* stringResult )
        {
            mStatus = (PromptStatus)retcode;
            mRetString = new string( stringResult );
        }

        internal void SetStatus( PromptStatus value )
        {
            mStatus = value;
        }

        internal void SetStringResult( string value )
        {
            mRetString = value;
        }

        /// <summary>
        /// The base version expects a string and throws InvalidCastException for any other type.
        /// The subclasses override it to store their typed value instead.
        /// </summary>
        internal virtual void SetValue( object value )
        {
            mRetString = (string)value;
        }

        public string ToString( IFormatProvider provider )
        {
            // For example, status OK with result "abc" gives "(OK,abc)". A null provider falls
            // back to the current culture.
            return (String.Format( provider, "({0},{1})", mStatus, mRetString ));
        }

        public override string ToString()
        {
            return( ToString( null ) );
        }

        public PromptStatus Status
        {
            get
            {
                return mStatus;
            }
        }

        public string StringResult
        {
            get
            {
                return mRetString;
            }
        }

        private PromptStatus mStatus;

        private string mRetString;
    }

    public sealed class PromptIntegerResult : PromptResult
    {
        /// <summary>
        /// The value is stored only when retcode equals 5100; with any other code, Value stays 0.
        /// For example, retcode 5100 with value 7 gives Value 7, while retcode 0 with value 7 gives
        /// Value 0.
        /// </summary>
        internal PromptIntegerResult( int retcode, string stringResult, int value ) : base( retcode, stringResult )
        {
            if( retcode == 5100 )
                mIntValue = value;
        }

        internal PromptIntegerResult( PromptStatus status, string result, int value ) : base( status, result )
        {
            mIntValue = value;
        }

        internal unsafe PromptIntegerResult( Zcad.PromptStatus returnStatus, int retValue, char* pKeyword ) : base( returnStatus, pKeyword )
        {
            mIntValue = retValue;
        }

        internal override void SetValue( object value )
        {
            mIntValue = (int)value;
        }


        public string ToString( IFormatProvider provider )
        {
            // Nests the base text. For example, OK with an empty string and value 7 gives
            // "((OK,),7)".
            return (String.Format( provider, "({0},{1})", base.ToString( provider ), mIntValue ));
        }

        public sealed override string ToString()
        {
            return ToString( null );
        }

        public int Value
        {
            get
            {
                return mIntValue;
            }
        }

        private int mIntValue;
    }

    public sealed class PromptDoubleResult : PromptResult
    {
        /// <summary>
        /// As in the integer result, the value is kept only when retcode is 5100; otherwise Value
        /// stays 0.0.
        /// </summary>
        internal PromptDoubleResult( int retcode, string stringResult, double value ) : base( retcode, stringResult )
        {
            if( retcode == 5100 )
                mDblValue = value;
        }

        internal PromptDoubleResult( PromptStatus status, string result, double value ) : base( status, result )
        {
            mDblValue = value;
        }

        internal unsafe PromptDoubleResult( Zcad.PromptStatus retcode, double value, char* stringResult ) : base( retcode, stringResult )
        {
            mDblValue = value;
        }

        internal override void SetValue( object value )
        {
            mDblValue = (double)value;
        }

        public string ToString( IFormatProvider provider )
        {
            // The double is formatted with the provider, so 2.5 under a culture that uses a
            // decimal comma gives "((OK,),2,5)".
            return (String.Format( provider, "({0},{1})", base.ToString( provider ), mDblValue ));
        }

        public sealed override string ToString()
        {
            return ToString( null );
        }

        public double Value
        {
            get
            {
                return mDblValue;
            }
        }

        private double mDblValue;
    }

    /// <summary>
    /// Not sealed, because PromptNestedEntityResult extends it with a transform and containers.
    /// </summary>
    public class PromptEntityResult : PromptResult
    {
        internal PromptEntityResult(PromptStatus status, string result, ObjectId value, Geometry.Point3d pickPoint) : base( status, result )
        {
            mObjectId = value;
            mPickPoint = pickPoint;
        }

        internal unsafe PromptEntityResult( Zcad.PromptStatus status, ZcDbObjectId* entPicked, ZcGePoint3d* pickPoint, char* keyword ) : base( status, keyword )
        {
            // The native id's m_id is wrapped in an IntPtr, and the three coordinates are copied
            // one by one, so no native pointer is kept.
            mObjectId = new ObjectId( new IntPtr( entPicked->m_id ) );
            mPickPoint = new Geometry.Point3d( pickPoint->x, pickPoint->y, pickPoint->z );
        }

        public string ToString( IFormatProvider provider )
        {
            return (String.Format( provider, "({0},{1},{2})", base.ToString( provider ), mObjectId, mPickPoint ));
        }

        public override string ToString()
        {
            return ToString( null );
        }

        public ObjectId ObjectId
        {
            get
            {
                return mObjectId;
            }
        }

        public Geometry.Point3d PickedPoint
        {
            get
            {
                return mPickPoint;
            }
        }

        private Geometry.Point3d mPickPoint;

        private ObjectId mObjectId;
    }

    public sealed class PromptNestedEntityResult : PromptEntityResult
    {
        internal PromptNestedEntityResult( PromptStatus status, string result, ObjectId value, Geometry.Point3d pickPoint, Geometry.Matrix3d mat, ObjectId[] containers ) : base( status, result, value, pickPoint )
        {
            // The caller's array is stored by reference. GetContainers returns that same array, so
            // later changes through either reference are visible to both.
            mMatrix = mat;
            mContainers = containers;
        }

        /// <summary>
        /// The containers come as a list of object ids; the transform is the native row-major matrix.
        /// </summary>
        internal unsafe PromptNestedEntityResult( Zcad.PromptStatus status, ZcDbObjectId entPicked, ZcGePoint3d* pickPoint, ZcGeMatrix3d* xform, resbuf* referenceStack, char* keyword )
            : base( status, &entPicked, pickPoint, keyword )
        {
            // All 16 entries are copied in native order before the managed matrix is built from
            // them.
            double[] entries = new double[16];
            for( int i = 0; i < 16; i++ )
                entries[i] = xform->entry[i];
            mMatrix = new Geometry.Matrix3d( entries );
            // A null reference stack yields an empty array, so mContainers is zero-length rather
            // than null. Each element's Value is cast to ObjectId, which throws if the stack holds
            // any other value type.
            TypedValue[] path = referenceStack == null ? new TypedValue[0] : ResultBuffer.Create( new IntPtr( referenceStack ), false ).AsArray();
            mContainers = new ObjectId[path.Length];
            for( int i = 0; i < path.Length; i++ )
                mContainers[i] = (ObjectId)path[i].Value;
        }

        public ObjectId[] GetContainers()
        {
            return mContainers;
        }

        public string ToString( IFormatProvider provider )
        {
            return (String.Format( provider, "({0},{1},{2})", base.ToString( provider ), mMatrix.ToString( provider ), mContainers ));
        }
        public sealed override string ToString()
        {
            return ToString( null );
        }

        public Geometry.Matrix3d Transform
        {
            get
            {
                return mMatrix;
            }
        }

        private ObjectId[] mContainers;

        private Geometry.Matrix3d mMatrix;
    }

    public partial class PromptFileNameResult : PromptResult
    {
        public string ToString( IFormatProvider provider )
        {
            return null;
        }

        public override string ToString()
        {
            return ToString( null );
        }

        public bool ReadOnly
        {
            get
            {
                return m_readOnly;
            }
        }

        private bool m_readOnly;

        private string[] m_files;
    }
}
