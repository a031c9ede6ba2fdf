using System;

namespace EvnoTec.ZaldeLix.ApplicationServices
{
	/// <summary>
	/// Provides event information for the <see cref="E:EvnoTec.ZaldeLix.ApplicationServices.HostApplicationServices.SystemVariableChanged" /> event.
	/// </summary>
	public sealed class SystemVariableChangedEventArgs : EventArgs
	{
		/// <summary>
		/// Gets a boolean to indicate whether the system variable was changed.
		/// </summary>
		public bool Changed => this.mbChanged;

		/// <summary>
		/// Gets the name of the systen variable that was changed.
		/// </summary>
		public string Name => this.mName;

		/// <summary>
		/// Built only inside this assembly. A handler cannot change Changed or Name.
		/// </summary>
		internal SystemVariableChangedEventArgs(bool changed, string name)
		{
			this.mbChanged = changed;
			this.mName = name;
		}

		private bool mbChanged;

		private string mName;
	}
}
