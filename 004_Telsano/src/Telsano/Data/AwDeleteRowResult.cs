namespace Telsano.Data
{
	/// <summary>
	/// 行削除結果を表します。
	/// </summary>
	public enum AwDeleteRowResult
	{
		/// <summary>
		/// 矛盾エラー（<see cref="AwRowState" /> は Delete）を表します。
		/// </summary>
		ConflictSrcModified,

		/// <summary>
		/// 成功を表します。
		/// </summary>
		Succeeded,

		/// <summary>
		/// 失敗を表します。
		/// </summary>
		Failed
	}
}
