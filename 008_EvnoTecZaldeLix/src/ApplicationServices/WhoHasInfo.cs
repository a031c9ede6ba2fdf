namespace EvnoTec.ZaldeLix.ApplicationServices
{
	/// <summary>
	/// Represents the Who has information for a locked file.
	/// </summary>
	public struct WhoHasInfo
	{
		/// <summary>
		///Gets the name of the computer from which the file is locked.
		/// </summary>
		public string ComputerName => this.mCmptName;

		/// <summary>
		/// Gets a boolean value if the file is locked or not.
		/// </summary>
		public bool IsFileLocked => this.mbFileLocked;

		/// <summary>
		/// Gets the time the file was locked.
		/// </summary>
		public string OpenTime => this.mOpenTm;

		/// <summary>
		/// Gets the name of the user who is locking the file.
		/// </summary>
		public string UserName => this.mUserName;

		/// <summary>
		/// Nothing shown ever assigns these fields, so a default instance has null strings and
		/// IsFileLocked false.
		/// </summary>
		private string mCmptName;

		private bool mbFileLocked;

		/// <summary>
		/// The open time is kept as a string, as supplied, not as a DateTime.
		/// </summary>
		private string mOpenTm;

		private string mUserName;
	}
}
