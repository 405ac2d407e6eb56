namespace Telsano.Data
{
	/// <summary>
	/// 行の状態を表します。
    /// </summary>
	public enum AwRowState
    {
		/// <summary>
		/// 行が追加されたことを表します。
		/// </summary>
		Added,

		/// <summary>
		/// 行が削除されたことを表します。
		/// </summary>
		Deleted,

		/// <summary>
		/// 行がコレクションにアタッチされていないことを表します。
		/// </summary>
		Detached,

		/// <summary>
		/// 行が変更されたことを表します。
		/// </summary>
		Modified,

		/// <summary>
		/// 行が変更されていないことを表します。
		/// </summary>
		Unchanged,

		/// <summary>
		/// 行の更新に失敗したことを表します。
		/// </summary>
		Failed
	}
}
