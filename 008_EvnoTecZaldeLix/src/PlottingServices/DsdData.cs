using System;
using EvnoTec.ZaldeLix.DatabaseServices;
using EvnoTec.ZaldeLix.Runtime;
#pragma warning disable 1591

namespace EvnoTec.ZaldeLix.PlottingServices {
  [Wrapper( "AcPlDSDData" )]
  public sealed partial class DsdData : RXObject {
    /// <summary>
    /// Reinterprets the handle held by the base wrapper, so the pointer is valid only while that
    /// native object is alive.
    /// </summary>
    internal unsafe ZcPlDSDData* GetImpObj() {
      return (ZcPlDSDData*) this.UnmanagedObject.ToPointer();
    }

    /// <summary>
    /// autoDelete decides whether disposing this wrapper also frees the native object.
    /// </summary>
    internal DsdData( IntPtr unmanagedPointer, bool autoDelete )
      : base( unmanagedPointer, autoDelete ) {
    }
    /// <summary>
    /// A new, empty description that this wrapper owns.
    /// </summary>
    public unsafe DsdData()
      : this( new IntPtr( Module1.ConstructDsdData( (ZcPlDSDData*) Module1.yec( 8/*sizeof( AcPlDSDData )*/ ) ) ), true ) {
    }
    public unsafe DsdData Copy() {
      DsdData ret = new DsdData();
      Module1.yer( ret.GetImpObj(), GetImpObj() );
      return ret;
    }
    /// <summary>
    /// Constructs into a fresh 8-byte block from the given pointer, and the new wrapper owns that
    /// block (autoDelete true). If construction throws, the raw block is released before rethrowing
    /// so it does not leak.
    /// </summary>
    public static unsafe DsdData CopyFromUnmanagedObject( IntPtr unmanagedPointer ) {
      void* ptr = Module1.yec( 8/*sizeof( AcPlDSDData )*/ );

      try {
        ZcPlDSDData* retVal = Module1.yeq( (ZcPlDSDData*) ptr, (ZcPlDSDData*) unmanagedPointer.ToPointer() );
        return new DsdData( new IntPtr( retVal ), true );
      } catch {
        Module1.___CxxCallUnwindDelDtor( &Module1.riz, ptr );
        throw;
      }
    }
    /// <summary>
    /// Every string getter copies the native text into a new managed string on each call, so a
    /// result does not follow later changes.
    /// </summary>
    public unsafe string ProjectPath { get { return new string( Module1.yes( GetImpObj() ) ); } }
    public unsafe string DestinationName { get { return new string( Module1.yeu( GetImpObj() ) ); } }
    public unsafe DsdEntryCollection GetDsdEntryCollection() {
      dqj* retVal;
      // The list block is owned by the returned collection (autoDelete true), so callers must
      // dispose it. If initialisation throws, the block is freed before the exception propagates.
      dqj* ptr = (dqj*) Module1.@new( (ulong) sizeof( dqj ) );

      try {
        retVal = ptr != null ? Module1.tob( ptr, 0, 8 ) : null;
      } catch {
        Module1.delete( ptr );
        throw;
      }
      // yew is given the list only after it has been initialised.
      Module1.yew( GetImpObj(), retVal );
      return new DsdEntryCollection( new IntPtr( retVal ), true );
    }
    public unsafe void SetDsdEntryCollection( DsdEntryCollection entries ) {
      Module1.yex( GetImpObj(), entries.GetImpObj() );
    }
    /// <summary>
    /// The value is cast straight between the managed and native enums, so their numeric values
    /// must match.
    /// </summary>
    public unsafe SheetType SheetType { get { return (SheetType) Module1.yey( GetImpObj() ); } set { Module1.yez( GetImpObj(), (ZcPlDSDEntry.SheetType) value ); } }
    public unsafe string Password { get { return new string( Module1.yfa( GetImpObj() ) ); } }
    /// <summary>
    /// Stored unsigned, so a negative value in the setter is reinterpreted: -1 becomes 4294967295
    /// natively and reads back as -1 through the int cast.
    /// </summary>
    public unsafe int MajorVersion { get { return (int) Module1.yfe( GetImpObj() ); } set { Module1.yff( GetImpObj(), (uint) value ); } }
    public unsafe int MinorVersion { get { return (int) Module1.yfg( GetImpObj() ); } set { Module1.yfh( GetImpObj(), (uint) value ); } }
    public unsafe string SheetSetName { get { return new string( Module1.yfi( GetImpObj() ) ); } }
    public unsafe int NoOfCopies { get { return (int) Module1.yfk( GetImpObj() ); } set { Module1.yfl( GetImpObj(), (uint) value ); } }
    public unsafe bool IsSheetSet { get { return Module1.yfn( GetImpObj() ); } set { Module1.yfm( GetImpObj(), value ); } }
    public unsafe bool IsHomogeneous { get { return Module1.yfo( GetImpObj() ); } set { Module1.yfp( GetImpObj(), value ); } }
    public unsafe bool PlotStampOn { get { return Module1.yfq( GetImpObj() ); } set { Module1.yfr( GetImpObj(), value ); } }
    public unsafe string SelectionSetName { get { return new string( Module1.yfs( GetImpObj() ) ); } }
    public unsafe string CategoryName { get { return new string( Module1.yfu( GetImpObj() ) ); } }
    public unsafe string LogFilePath { get { return new string( Module1.yfw( GetImpObj() ) ); } }
    public unsafe bool IncludeLayerInfo { get { return Module1.yga( GetImpObj() ); } set { Module1.ygb( GetImpObj(), value ); } }
    public unsafe bool PromptForDwfName { get { return Module1.ygc( GetImpObj() ); } set { Module1.ygd( GetImpObj(), value ); } }
    public unsafe bool PwdProtectPublishedDwf { get { return Module1.yge( GetImpObj() ); } set { Module1.ygf( GetImpObj(), value ); } }
    public unsafe bool PromptForPassword { get { return Module1.ygg( GetImpObj() ); } set { Module1.ygh( GetImpObj(), value ); } }
  }
}
