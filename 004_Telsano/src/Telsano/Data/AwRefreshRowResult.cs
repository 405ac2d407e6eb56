namespace Telsano.Data
{
	/// <summary>
	/// 行更新結果を表します。
	/// </summary>
	public enum AwRefreshRowResult
	{
		/// <summary>
		/// データベース上のデータが既に削除されていることを表します。
		/// </summary>
		SrcDeleted,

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
