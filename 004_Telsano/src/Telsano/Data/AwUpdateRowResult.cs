namespace Telsano.Data
{
	/// <summary>
	/// 行更新結果を表します。
	/// </summary>
	public enum AwUpdateRowResult
	{
		/// <summary>
		/// 矛盾エラー（<see cref="AwRowState" /> は Added）を表します。
		/// </summary>
		ConflictSrcDeleted,

		/// <summary>
		/// 矛盾エラー（<see cref="AwRowState" /> は Modified）を表します。
		/// </summary>
		ConflictSrcModified,

		/// <summary>
		/// 成功を表します。
		/// </summary>
		Succeeded,

		/// <summary>
		/// 行情報に矛盾が無かったことを表します。  
		/// </summary>
		Unchanged,

		/// <summary>
		/// 失敗を表します。
		/// </summary>
		Failed
	}
}
