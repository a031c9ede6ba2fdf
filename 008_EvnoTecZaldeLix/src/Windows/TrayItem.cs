/*
 * Managed wrapper for a native tray item on the status bar. It can be built around an existing
 * native pointer, or it can create and own a new native item. GetImpObj narrows the base pointer
 * to ZcTrayItem*.
 */
using System;
using System.Runtime.InteropServices;
using EvnoTec.ZaldeLix.Runtime;

namespace EvnoTec.ZaldeLix.Windows
{
    [Wrapper("AcTrayItem")]
    public sealed class TrayItem : StatusBarItem
    {
        /// <summary>
        /// Casts the base status bar item pointer to the tray item type.
        /// </summary>
        internal unsafe ZcTrayItem* GetImpObj()
        {
			return (ZcTrayItem*)base.GetImpObj();
        }

        /// <summary>
        /// Wraps an existing native pointer; autoDelete is passed through to the base class.
        /// </summary>
        protected TrayItem(IntPtr unmanagedPointer, [MarshalAs(UnmanagedType.U1)] bool autoDelete) : base(unmanagedPointer, autoDelete)
        {
            
        }

        /// <summary>
        /// Creates a new native item and passes it to the base with autoDelete true. The body then
        /// attaches this managed object to it. The attach must follow the base constructor, because
        /// GetImpObj only returns the pointer after the base has stored it.
        /// </summary>
        public unsafe TrayItem() : base(new IntPtr(Module1.StatusBarItemCreate(true)), true)
        {
            Module1.StatusBarItemAttach(base.GetImpObj(), this);
        }

        /// <summary>
        /// Factory used to wrap an existing native pointer.
        /// </summary>
        internal static TrayItem Create(IntPtr unmanagedPointer, [MarshalAs(UnmanagedType.U1)] bool autoDelete)
        {
			return new TrayItem(unmanagedPointer, autoDelete);
        }
    }

}
