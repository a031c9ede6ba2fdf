/*
 * Wraps a native plot description object. Each property forwards to a Module1 getter or setter on
 * the pointer from GetImpObj, and each string getter copies the returned characters into a new
 * managed string. Wrappers made by the public constructor, Copy or CopyFromUnmanagedObject own
 * their native object (autoDelete true). Entries move as a whole list: GetDsdEntryCollection fills
 * a new owned list from this object, and SetDsdEntryCollection hands a list's native pointer back.
 */
using System;
using EvnoTec.ZaldeLix.DatabaseServices;
using EvnoTec.ZaldeLix.Runtime;
#pragma warning disable 1591

namespace EvnoTec.ZaldeLix.PlottingServices {
  [Wrapper( "AcPlDSDData" )]
  public sealed partial class DsdData : RXObject {
    /// <summary>
    /// Every member below goes through this cast of the stored handle, so they all act on whatever
    /// native object the base class holds.
    /// </summary>
    internal unsafe ZcPlDSDData* GetImpObj() {
      return (ZcPlDSDData*) this.UnmanagedObject.ToPointer();
    }

    /// <summary>
    /// autoDelete is passed to the base class, which decides from it whether the native object is
    /// released with this wrapper.
    /// </summary>
    internal DsdData( IntPtr unmanagedPointer, bool autoDelete )
      : base( unmanagedPointer, autoDelete ) {
    }
    /// <summary>
    /// A new, empty description that this wrapper owns.
    /// </summary>
    public unsafe DsdData()
      : this( new IntPtr( Module1.ConstructDsdData( (ZcPlDSDData*) Module1.Allocate( 8/*sizeof( AcPlDSDData )*/ ) ) ), true ) {
    }
    /// <summary>
    /// Builds an empty owned object first, then copies this one's contents into it with
    /// AssignDsdData, so the result wraps a separate native object that it owns.
    /// </summary>
    public unsafe DsdData Copy() {
      DsdData ret = new DsdData();
      Module1.AssignDsdData( ret.GetImpObj(), GetImpObj() );
      return ret;
    }
    public static unsafe DsdData CopyFromUnmanagedObject( IntPtr unmanagedPointer ) {
      void* ptr = Module1.Allocate( 8/*sizeof( AcPlDSDData )*/ );

      try {
        ZcPlDSDData* retVal = Module1.CopyConstructDsdData( (ZcPlDSDData*) ptr, (ZcPlDSDData*) unmanagedPointer.ToPointer() );
        return new DsdData( new IntPtr( retVal ), true );
      } catch {
        // If the copy constructor throws, the raw block from Allocate is freed through the unwind
        // helper and the exception rethrown, so the block does not leak.
        Module1.___CxxCallUnwindDelDtor( &Module1.Free, ptr );
        throw;
      }
    }
    public unsafe string ProjectPath { get { return new string( Module1.DsdDataProjectPath( GetImpObj() ) ); } }
    public unsafe string DestinationName { get { return new string( Module1.DsdDataDestinationName( GetImpObj() ) ); } }
    public unsafe DsdEntryCollection GetDsdEntryCollection() {
      DsdEntryArray* retVal;
      DsdEntryArray* ptr = (DsdEntryArray*) Module1.@new( (ulong) sizeof( DsdEntryArray ) );

      try {
        retVal = ptr != null ? Module1.DsdEntryArrayInit( ptr, 0, 8 ) : null;
      } catch {
        Module1.delete( ptr );
        throw;
      }
      // DsdDataGetEntries is given the list only after it has been initialised.
      Module1.DsdDataGetEntries( GetImpObj(), retVal );
      return new DsdEntryCollection( new IntPtr( retVal ), true );
    }
    /// <summary>
    /// entries must not be null, or GetImpObj throws NullReferenceException. Only its native
    /// pointer is passed, and the entries wrapper keeps its own list.
    /// </summary>
    public unsafe void SetDsdEntryCollection( DsdEntryCollection entries ) {
      Module1.DsdDataSetEntries( GetImpObj(), entries.GetImpObj() );
    }
    /// <summary>
    /// Converts between the managed and native sheet type enums by numeric value, so the two enums
    /// must keep matching values.
    /// </summary>
    public unsafe SheetType SheetType { get { return (SheetType) Module1.DsdDataSheetType( GetImpObj() ); } set { Module1.DsdDataSetSheetType( GetImpObj(), (ZcPlDSDEntry.SheetType) value ); } }
    public unsafe string Password { get { return new string( Module1.DsdDataPassword( GetImpObj() ) ); } }
    /// <summary>
    /// The int to uint casts are unchecked by default. Setting -1 stores 4294967295, which the
    /// getter casts back to -1. The same holds for MinorVersion and NoOfCopies.
    /// </summary>
    public unsafe int MajorVersion { get { return (int) Module1.DsdDataMajorVersion( GetImpObj() ); } set { Module1.DsdDataSetMajorVersion( GetImpObj(), (uint) value ); } }
    public unsafe int MinorVersion { get { return (int) Module1.DsdDataMinorVersion( GetImpObj() ); } set { Module1.DsdDataSetMinorVersion( GetImpObj(), (uint) value ); } }
    public unsafe string SheetSetName { get { return new string( Module1.DsdDataSheetSetName( GetImpObj() ) ); } }
    public unsafe int NoOfCopies { get { return (int) Module1.DsdDataNoOfCopies( GetImpObj() ); } set { Module1.DsdDataSetNoOfCopies( GetImpObj(), (uint) value ); } }
    public unsafe bool IsSheetSet { get { return Module1.DsdDataIsSheetSet( GetImpObj() ); } set { Module1.DsdDataSetIsSheetSet( GetImpObj(), value ); } }
    public unsafe bool IsHomogeneous { get { return Module1.DsdDataIsHomogeneous( GetImpObj() ); } set { Module1.DsdDataSetIsHomogeneous( GetImpObj(), value ); } }
    public unsafe bool PlotStampOn { get { return Module1.DsdDataPlotStampOn( GetImpObj() ); } set { Module1.DsdDataSetPlotStampOn( GetImpObj(), value ); } }
    public unsafe string SelectionSetName { get { return new string( Module1.DsdDataSelectionSetName( GetImpObj() ) ); } }
    public unsafe string CategoryName { get { return new string( Module1.DsdDataCategoryName( GetImpObj() ) ); } }
    public unsafe string LogFilePath { get { return new string( Module1.DsdDataLogFilePath( GetImpObj() ) ); } }
    public unsafe bool IncludeLayerInfo { get { return Module1.DsdDataIncludeLayerInfo( GetImpObj() ); } set { Module1.DsdDataSetIncludeLayerInfo( GetImpObj(), value ); } }
    public unsafe bool PromptForDwfName { get { return Module1.DsdDataPromptForDwfName( GetImpObj() ); } set { Module1.DsdDataSetPromptForDwfName( GetImpObj(), value ); } }
    public unsafe bool PwdProtectPublishedDwf { get { return Module1.DsdDataPwdProtectPublishedDwf( GetImpObj() ); } set { Module1.DsdDataSetPwdProtectPublishedDwf( GetImpObj(), value ); } }
    public unsafe bool PromptForPassword { get { return Module1.DsdDataPromptForPassword( GetImpObj() ); } set { Module1.DsdDataSetPromptForPassword( GetImpObj(), value ); } }
  }
}
