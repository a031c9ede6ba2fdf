using System;
using System.Runtime.CompilerServices;
using System.Runtime.ExceptionServices;
using System.Security.Permissions;
using EvnoTec.ZaldeLix.ApplicationServices;
using EvnoTec.ZaldeLix.DatabaseServices;
using EvnoTec.ZaldeLix.Geometry;
using EvnoTec.ZaldeLix.Runtime;

namespace EvnoTec.ZaldeLix.EditorInput
{
	/// <summary> Event-args for a keyboard input event.
	/// </summary>
	public sealed class SelectionTextInputEventArgs : EventArgs
	{
		private ObjectId[] mObjIds;

		private string mStrInput;

		private string mMessage;

		internal unsafe SelectionTextInputEventArgs(char* pChr)
		{
			// Copies the null-terminated native text so Input stays valid after the native buffer
			// is gone.
			this.mStrInput = new string(pChr);
		}

		/// <summary> Add one or more automation objects to the set of returned objects
		/// </summary>
		public void AddObjects(ObjectId[] ids)
		{
			// Returning objects and setting an error message are mutually exclusive: once a
			// message is set, adding objects throws.
			if (this.mMessage != null)
			{
				throw new InvalidOperationException();
			}
			// Replaces, rather than appends to, any ids added earlier.
			this.mObjIds = ids;
		}

		/// <summary> Let the operator know there is a problem and tell them to re-enter input.
		/// </summary>
		public void SetErrorMessage(string errorMessage)
		{
			// The reverse rule: after objects have been added, setting an error message throws.
			if (this.mObjIds != null)
			{
				throw new InvalidOperationException();
			}
			this.mMessage = errorMessage;
		}

		/// <summary> The objects the handler added; null when it added none.
		/// </summary>
		internal ObjectId[] AddedObjects
		{
			get
			{
				return this.mObjIds;
			}
		}

		/// <summary> Input from the keyboard
		/// </summary>
		public string Input
		{
			get
			{
				return this.mStrInput;
			}
		}
	}
}
