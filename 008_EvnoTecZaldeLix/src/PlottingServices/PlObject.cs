/*
 * Internal wrapper over a native plot object pointer. CopyFromUnmanagedObject allocates a new
 * block, copies the int at offset 4 from the source into it, and wraps the block as owned. If that
 * throws, the block is freed and the exception rethrown.
 */
using System;
using EvnoTec.ZaldeLix.DatabaseServices;
using EvnoTec.ZaldeLix.Runtime;
#pragma warning disable 1591

namespace EvnoTec.ZaldeLix.PlottingServices {
  [Wrapper( "AcEditor" )]
  internal class PLObject : RXObject {
    public PLObject( IntPtr unmanagedPointer, bool autoDelete )
      : base( unmanagedPointer, autoDelete ) {
    }
    public static unsafe PLObject CopyFromUnmanagedObject( IntPtr unmanagedPointer ) {
      void* ptr = Module1.Allocate( 8/*sizeof( AcPlObject )*/ );

      try {
        ZcPlObject* imp = (ZcPlObject*) unmanagedPointer.ToPointer();
        *( (int*) ( (nint) ptr + 4 ) ) = *(int*) ( (nint) imp + 4 );
        return new PLObject( new IntPtr( ptr ), true );
      } catch {
        Module1.___CxxCallUnwindDelDtor( &Module1.Free, ptr );
        throw;
      }
    }
    internal unsafe ZcPlObject* GetImpObj() {
      return (ZcPlObject*) this.UnmanagedObject.ToPointer();
    }
  }
}
