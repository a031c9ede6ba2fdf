/*
 * Exposes a native list of plot entries as a non-generic IList. Count is the int at offset 8 of
 * the native list, and the slot array's address is at offset 16. Indexing, the enumerator and
 * CopyTo read these fields directly instead of calling Module1. The indexer and enumerator wrap
 * elements without taking ownership, while CopyTo copy-constructs each element into a new owned
 * wrapper. Insertions and removals go through DsdEntryArrayInsertAt, DsdEntryArrayRemoveAt and
 * DsdEntryArrayRemoveSubArray.
 */
using System;
using System.Collections;
using EvnoTec.ZaldeLix.Internal;
using EvnoTec.ZaldeLix.Geometry;
using EvnoTec.ZaldeLix.Runtime;
#pragma warning disable 1591

namespace EvnoTec.ZaldeLix.PlottingServices {
  /// <summary>
  /// The position starts at -1 and Count is read again on every call. Changes made to the list
  /// during enumeration therefore show up in later steps and are not reported as errors.
  /// </summary>
  public class DsdEntryCollectionEnumerator : IEnumerator {
    private DsdEntryCollection m_DECcol;
    private int m_Ii;
    protected internal DsdEntryCollectionEnumerator( DsdEntryCollection collection ) {
      this.m_DECcol = collection;
      this.m_Ii = -1;
    }
    public virtual unsafe object Current {
      get {
        // Valid only after a MoveNext that returned true. Before the first MoveNext, or once the
        // position has passed the end, this throws InvalidOperationException.
        if( ( m_Ii >= 0 ) && ( m_Ii < m_DECcol.Count ) ) {
          // The list keeps the address of its slots at 16, and each slot is 8 bytes wide: index 3
          // is at offset 24. The wrapper does not own the entry (autoDelete false).
          return new DsdEntry( new IntPtr( ( m_Ii * 8 /* sizeof( AcPlDSDEntry * ) */ ) + *(nint*) ( (nint) m_DECcol.GetImpObj() + 16 ) ), false );
        } else {
          throw new InvalidOperationException();
        }
      }
    }
    /// <summary>
    /// MoveNext keeps counting past the end. With Count 2, successive calls reach positions 0, 1
    /// and 2 and return true, true and false.
    /// </summary>
    public virtual bool MoveNext() { this.m_Ii++; return ( ( m_Ii < m_DECcol.Count ) ? 1 : 0 ) != 0; }
    public virtual void Reset() { this.m_Ii = ( -1 ); }
  }

  [Wrapper( "AcPlDSDEntries" )]
  public partial class DsdEntryCollection : DisposableWrapper, ICollection, IEnumerable, IList {
    /// <summary>
    /// Runs DsdEntryArrayDestroy on the list before freeing its memory. Both calls are skipped for a null handle.
    /// </summary>
    protected override unsafe void DeleteUnmanagedObject() {
      DsdEntryArray* ptr = GetImpObj();
      if( ptr != null ) {
        Module1.DsdEntryArrayDestroy( ptr );
        Module1.delete( (void*) ptr );
      }
    }
    internal unsafe DsdEntryArray* GetImpObj() {
      return (DsdEntryArray*) this.UnmanagedObject.ToPointer();
    }
    public DsdEntryCollection( IntPtr unmanagedPointer, bool autoDelete )
      : base( unmanagedPointer, autoDelete ) {
    }
    /// <summary>
    /// A new, empty list that this wrapper owns.
    /// </summary>
    public unsafe DsdEntryCollection()
      : this( new IntPtr( Module1.DsdEntryArrayInit( (DsdEntryArray*) Module1.@new( (ulong) sizeof( DsdEntryArray ) ), 0, 8 ) ), true ) {
    }
    /// <summary>
    /// Builds an owned empty list and copies the source into it with DsdEntryArrayAssign. The
    /// caller keeps the source list.
    /// </summary>
    public static unsafe DsdEntryCollection CopyFromUnmanagedObject( IntPtr unmanagedPointer ) {
      DsdEntryCollection ret = new DsdEntryCollection();
      Module1.DsdEntryArrayAssign( ret.GetImpObj(), (DsdEntryArray*) unmanagedPointer.ToPointer() );
      return ret;
    }
    public virtual IEnumerator GetEnumerator() { return new DsdEntryCollectionEnumerator( this ); }
    /// <summary>
    /// size acts as the start index in the destination. The array must be one-dimensional and
    /// satisfy size + Count &lt;= Length. With Length 5 and Count 3, size 2 fits exactly, while
    /// size 3 throws ArgumentException.
    /// </summary>
    public virtual unsafe void CopyTo( Array array, int size ) {
      if( null == array ) {
        throw new System.ArgumentNullException();
      } else if( size < 0 ) {
          throw new System.ArgumentOutOfRangeException();
      } else if( ( ( array.Rank == 1 ) && ( size <= array.Length ) ) && ( ( size + this.Count ) <= array.Length ) ) {
          for( int i = 0; i < *(int*) ( (nint) GetImpObj() + 8 ); i++ ) {
            void* ptr = Module1.Allocate( 8/*sizeof( AcPlDSDEntry )*/ );

            try {
              ZcPlDSDEntry* retVal = Module1.CopyConstructDsdEntry( (ZcPlDSDEntry*) ptr, (ZcPlDSDEntry*) ( i * 8 /* sizeof( AcPlDSDEntry *) */ + *(nint*) ( (nint) GetImpObj() + 16 ) ) );
              array.SetValue( new DsdEntry( new IntPtr( retVal ), true ), ( int ) ( i + size ) );
            } catch {
              // If a copy constructor throws, its block is freed and the exception rethrown.
              // Elements already written to the array stay there.
              Module1.___CxxCallUnwindDelDtor( &Module1.Free, ptr );
              throw;
            }
        }
      } else {
        throw new System.ArgumentException();
      }
    }
    public virtual unsafe int Count { get { return *(int*) ( (nint) GetImpObj() + 8 ); } }
    /// <summary>
    /// Returns null, so callers cannot lock on this collection through SyncRoot.
    /// </summary>
    public virtual object SyncRoot { get { return null; } }
    public virtual bool IsSynchronized { get { return false; } }
    public virtual bool IsFixedSize { get { return false; } }
    public virtual bool IsReadOnly { get { return false; } }
    public virtual unsafe object this[int index] {
      get {
        // Returns a non-owning wrapper at slot base + index * 8, valid for index 0 to Count - 1.
        // Index 2 is at offset 16 from the slot base.
        if( ( index >= 0 ) && ( index < *(int*) ( (nint) GetImpObj() + 8 ) ) ) {
          return new DsdEntry( new IntPtr( ( ( index * 8 ) /* sizeof( AcPlDSDEntry * ) */ + *(nint*) ( (nint) GetImpObj() + 16 ) ) ), false );
        } else {
          throw new System.ArgumentOutOfRangeException();
        }
      }
      // Copies value's contents into the existing slot with AssignDsdEntry rather than replacing
      // it. A value that is not a DsdEntry throws InvalidCastException, and a null value throws
      // NullReferenceException.
      set {
        if( ( index >= 0 ) && ( index < *(int*) ( (nint) GetImpObj() + 8 ) ) ) {
          ZcPlDSDEntry* ptr = *(ZcPlDSDEntry**) ( (nint) GetImpObj() + 16 );
          Module1.AssignDsdEntry( (ZcPlDSDEntry*) ( index * 8 /* sizeof( ZcPlDSDEntry * ) */ + (nint) ptr ), ( (DsdEntry) value ).GetImpObj() );
        } else {
          throw new System.ArgumentOutOfRangeException();
        }
      }
    }
    /// <summary>
    /// Inserts at the current Count, which appends, and returns the new Count minus one. A list of
    /// 4 entries returns 4.
    /// </summary>
    public virtual unsafe int Add( object /* AcPlDSDEntry* */ value ) {
      ZcPlDSDEntry* impObj = ( (DsdEntry) value ).GetImpObj();
      DsdEntryArray* ptr = GetImpObj();
      Module1.DsdEntryArrayInsertAt( ptr, *(int*) ( (nint) ptr + 8 ), impObj );
      return *(int*) ( (nint) GetImpObj() + 8 ) - 1;
    }
    public virtual unsafe void Clear() {
      // On an empty list nothing is called, so DsdEntryArrayRemoveSubArray is never handed an end index of -1.
      if( ( ( *(int*) ( (nint) GetImpObj() + 8 ) == 0 ) ? 1 : 0 ) == 0 ) {
        // The range is inclusive. With Count 3, entries 0 through 2 are removed.
        int index = *(int*) ( (nint) GetImpObj() + 8 );
        Module1.DsdEntryArrayRemoveSubArray( GetImpObj(), 0, index - 1 );
      }
    }
    public virtual bool /* Boolean */ Contains( object /* AcPlDSDEntry* */ value ) { return false; }
    public virtual int /* Int32 */ IndexOf( object /* AcPlDSDEntry* */ value ) { return -1; }
    /// <summary>
    /// index may equal Count, which appends. Any value beyond Count or below zero throws.
    /// </summary>
    public virtual unsafe void Insert( int index, object /* AcPlDSDEntry* */ value ) {
      if( index >= 0 && index <= *(int*) ( (nint) GetImpObj() + 8 ) ) {
        Module1.DsdEntryArrayInsertAt( GetImpObj(), index, ( (DsdEntry) value ).GetImpObj() );
      } else {
        throw new System.ArgumentOutOfRangeException();
      }
    }
    /// <summary>
    /// Removing by value is not supported. Use RemoveAt or Clear instead.
    /// </summary>
    public virtual void Remove( object value ) { throw new System.NotSupportedException(); }
    public virtual unsafe void RemoveAt( int index ) {
      if( index >= 0 && index < *(int*) ( (nint) GetImpObj() + 8 ) ) {
        Module1.DsdEntryArrayRemoveAt( GetImpObj(), index );
      } else {
        throw new System.ArgumentOutOfRangeException();
      }
    }
  }
}
