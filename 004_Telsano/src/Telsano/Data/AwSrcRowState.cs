namespace Telsano.Data
{
	/// <summary>
	/// データベース上の行の状態を表します。
    /// </summary>
	public enum AwSrcRowState
    {
		/// <summary>
		/// 行が追加されていないことを表します。
		/// </summary>
		NotAdded,

		/// <summary>
		/// 行が削除されたことを表します。
		/// </summary>
		Deleted,

		/// <summary>
		/// 行が変更されたことを表します。
		/// </summary>
		Modified,

		/// <summary>
		/// 行が変更されていないことを表します。
		/// </summary>
		Unchanged,

		/// <summary>
		/// 行の取得に失敗したことを表します。
		/// </summary>
		Failed
	}
}
