using System;
using System.Runtime.CompilerServices;
using System.Runtime.ExceptionServices;
using System.Security.Permissions;
using EvnoTec.ZaldeLix.DatabaseServices;
using EvnoTec.ZaldeLix.Runtime;

namespace EvnoTec.ZaldeLix.EditorInput
{
	/// <summary> Event-args for rollover highlight event.
	/// </summary>
	public sealed class RolloverEventArgs : EventArgs
	{
		private FullSubentityPath mPathHghlghted;

		private FullSubentityPath mPathPicked;

		/// <summary> Get the highlighted entity path. (read-write)
		/// </summary>
		public FullSubentityPath Highlighted
		{
			get
			{
				return this.mPathHghlghted;
			}
			set
			{
				this.mPathHghlghted = value;
			}
		}

		/// <summary> Get the picked-on entity path . (read-only)
		/// </summary>
		public FullSubentityPath Picked
		{
			get
			{
				return this.mPathPicked;
			}
		}

		internal unsafe RolloverEventArgs(ZcDbFullSubentPath* subEntityPath, ZcDbFullSubentPath* highlightPath)
		{
			IntPtr intPtr = new IntPtr((void*)subEntityPath);
			// Both paths are copied into managed values at construction, so the arguments stay
			// valid after the native pointers are released.
			this.mPathPicked = Marshaler.CopyToManagedFullSubentityPath(intPtr);
			intPtr = new IntPtr((void*)highlightPath);
			// A handler may replace Highlighted; Picked stays as it was copied here.
			this.mPathHghlghted = Marshaler.CopyToManagedFullSubentityPath(intPtr);
		}
	}
}
