namespace Telsano.Data
{
	/// <summary>
	/// データの状態を表します。
	/// </summary>
	public enum AwDataState
	{
		/// <summary>
		/// データが変更されていることを表します。
		/// </summary>
		Modified,

        /// <summary>
		/// データが変更されていないことを表します。
		/// </summary>
		Unchanged
	}
}
