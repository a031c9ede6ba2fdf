/*
 * Wraps a native DSD entry as an RXObject and exposes its drawing, layout, title and other text
 * fields as managed strings. Instances made by the public constructor, CopyFromUnmanagedObject or
 * Copy own their native object. The internal constructor lets the caller choose ownership through
 * autoDelete.
 */
namespace EvnoTec.ZaldeLix.PlottingServices
{
	using System;
	using System.Runtime.InteropServices;
	using EvnoTec.ZaldeLix.Runtime;
	
	[Wrapper("AcPlDSDEntry")]
	public sealed partial class DsdEntry : RXObject
	{
		internal unsafe ZcPlDSDEntry* GetImpObj()
		{
			IntPtr unmanagedObject = base.UnmanagedObject;
			return (ZcPlDSDEntry*)((sbyte*)unmanagedObject.ToPointer());
		}

		internal DsdEntry(IntPtr unmanagedPointer, [MarshalAs(UnmanagedType.U1)] bool autoDelete) : base(unmanagedPointer, autoDelete)
		{
		}

		/// <summary> A new, empty entry that this wrapper owns.
		/// </summary>
		public unsafe DsdEntry() : this(new IntPtr(Module1.ConstructDsdEntry((ZcPlDSDEntry*)Module1.Allocate(8u))), true)
		{
		}
		
		public unsafe void CopyToUnmanagedObject(System.IntPtr unmanagedPointer)
		{
			// Assigns this entry's data onto an already constructed native object at the pointer;
			// nothing new is allocated.
			Module1.AssignDsdEntry((ZcPlDSDEntry*)((sbyte*)unmanagedPointer.ToPointer()), GetImpObj());
		}

		public unsafe static DsdEntry CopyFromUnmanagedObject(IntPtr unmanagedPointer)
		{
			void* ptr = Module1.Allocate(8u);
			ZcPlDSDEntry* ptr2;
			try
			{
				ptr2 = Module1.CopyConstructDsdEntry((ZcPlDSDEntry*)ptr, (ZcPlDSDEntry*)((sbyte*)unmanagedPointer.ToPointer()));
			}
			catch
			{
				// If copy construction throws, the raw block is freed before rethrowing, so a
				// failed copy leaks nothing.
				Module1.___CxxCallUnwindDelDtor((delegate*<void*, void>)(&Module1.Free), ptr);
				throw;
			}
			IntPtr unmanagedPointer2 = new IntPtr(ptr2);
			// The returned wrapper owns the new copy, apart from the source pointer.
			return new DsdEntry(unmanagedPointer2, true);
		}

		/// <summary> Get the drawing name.
		/// </summary>
		public unsafe string DwgName
		{
			get
			{
				// Each getter builds a fresh managed string from the native character pointer on
				// every call.
				return new string(Module1.DsdEntryDwgName(GetImpObj()));
			}
		}

		/// <summary> Get the layout name.
		/// </summary>
		public unsafe string Layout
		{
			get
			{
				return new string(Module1.DsdEntryLayout(GetImpObj()));
			}
		}

		/// <summary> Get the page title.
		/// </summary>
		public unsafe string Title
		{
			get
			{
				return new string(Module1.DsdEntryTitle(GetImpObj()));
			}
		}

		public unsafe string Nps
		{
			get
			{
				return new string(Module1.DsdEntryNps(GetImpObj()));
			}
		}

		public unsafe string NpsSourceDwg
		{
			get
			{
				return new string(Module1.DsdEntryNpsSourceDwg(GetImpObj()));
			}
		}
		
		/// <summary> Copy this entry to a new instance.
		/// </summary>
		public unsafe DsdEntry Copy()
		{
			// Starts from a new empty owned entry, then assigns this entry's data into it.
			DsdEntry entry = new DsdEntry();
			CopyToUnmanagedObject(new IntPtr(entry.GetImpObj()));
			return entry;
		}
	}
}
