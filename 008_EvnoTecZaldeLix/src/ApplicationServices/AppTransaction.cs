using System; 
using System.Runtime.InteropServices; 
using EvnoTec.ZaldeLix.Runtime; 

namespace EvnoTec.ZaldeLix.ApplicationServices 
{
    internal sealed class AppTransaction : DatabaseServices.Transaction 
    {
        private TransactionManager mTransMngr;

        /// <summary>
        /// Keeps the creating manager so the TransactionManager property can return it. The native
        /// pointer and autoDelete flag go to the base transaction.
        /// </summary>
        protected internal AppTransaction(IntPtr unmanagedPointer, [MarshalAs(UnmanagedType.U1)] Boolean autoDelete, TransactionManager mgr)
            : base(unmanagedPointer, autoDelete) {
            mTransMngr = mgr;
        }

        /// <summary>
        /// Forwards to the base commit and adds nothing.
        /// </summary>
        public sealed override void Commit() {
            base.Commit();
        }
        //
        // Summary:
        //     Access to get the EvnoTec.ZaldeLix.ApplicationServices.TransactionManager that created
        //     this transaction and handles internal cleanup. The EvnoTec.ZaldeLix.ApplicationServices.TransactionManager
        //     maintains the life cycle of a EvnoTec.ZaldeLix.ApplicationServices.Transaction object.
        //
        // Returns:
        //     Returns EvnoTec.ZaldeLix.ApplicationServices.TransactionManager that created this EvnoTec.ZaldeLix.ApplicationServices.Transaction
        //     object.
        public override EvnoTec.ZaldeLix.DatabaseServices.TransactionManager TransactionManager {
            get {
                return mTransMngr;
            }
        }
    }
}
