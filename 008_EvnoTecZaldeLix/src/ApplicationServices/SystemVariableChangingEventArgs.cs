using System;

namespace EvnoTec.ZaldeLix.ApplicationServices
{
	/// <summary>
	/// Provides event information for the <see cref="E:EvnoTec.ZaldeLix.ApplicationServices.HostApplicationServices.ChangingSystemVariable" /> event.
	/// </summary>
	public sealed class SystemVariableChangingEventArgs : EventArgs
	{
		/// <summary>
		/// Gets the name of the systen variable that is changing.
		/// </summary>
		public string Name => this.mName;

		/// <summary>
		/// Carries only the name, since the new value is not yet known when this event is raised.
		/// </summary>
		internal SystemVariableChangingEventArgs(string name)
		{
			this.mName = name;
		}

		private string mName;
	}
}
