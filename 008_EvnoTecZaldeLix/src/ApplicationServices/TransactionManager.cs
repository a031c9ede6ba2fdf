/*
 * Wraps a native transaction manager so that the transactions it starts are AppTransaction objects
 * that report this manager as their owner.
 */
using System; 
using System.Runtime.InteropServices; 

using EvnoTec.ZaldeLix.DatabaseServices; 
using EvnoTec.ZaldeLix.Runtime; 

namespace EvnoTec.ZaldeLix.ApplicationServices {
    //
    // Summary:
    //     Represents the transaction manager for EvnoTec.ZaldeLix.DatabaseServices.Database
    //     objects.
    [Wrapper("AcTransactionManager")]
    public sealed class TransactionManager : DatabaseServices.TransactionManager {
        internal unsafe ZcTransactionManager* GetImpObj() {
            return (ZcTransactionManager*)this.UnmanagedObject.ToPointer();
        }

        internal unsafe TransactionManager(IntPtr unmanagedObject, [MarshalAs(UnmanagedType.U1)] Boolean bAutoDelete)
            : base(unmanagedObject, bAutoDelete) {
        }

        /// <summary>
        /// Left empty, so disposing or finalizing this wrapper never frees the native manager.
        /// </summary>
        protected sealed override void DeleteUnmanagedObject() {
        }

        // The document's transactions are application transactions, which report this manager.
        public override DatabaseServices.Transaction StartTransaction() {
            // The transaction wraps this manager's own native pointer with autoDelete set to
            // false, rather than being given a native object of its own.
            return new AppTransaction(UnmanagedObject, false, this);
        }
    }
}
