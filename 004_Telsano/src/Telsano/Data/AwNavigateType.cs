namespace Telsano.Data
{
	/// <summary>
	/// ナビゲートの種類を表します。
	/// </summary>
	public enum AwNavigateType
	{
		/// <summary>
		/// 現在の行を前後に移動することを表します。
		/// 外部アプリケーションからの呼び出しは出来ません。
		/// </summary>
		Move,

		/// <summary>
		/// 先頭行に移動することを表します。
		/// </summary>
		MoveFirst,

		/// <summary>
		/// 前の行に移動することを表します。
		/// </summary>
		MovePrevious,

		/// <summary>
		/// 次の行に移動することを表します。
		/// </summary>
		MoveNext,

		/// <summary>
		/// 最終行に移動することを表します。
		/// </summary>
		MoveLast,

		/// <summary>
		/// 行の追加を行うことを表します。
		/// データベースに追加されたデータを反映させる為に使用します。
		/// </summary>
		Add,

		/// <summary>
		/// 行の削除を行うことを表します。
		/// データベースから削除されたデータを反映させる為に使用します。
		/// </summary>
		Delete,

		/// <summary>
		/// データベース上のデータを最新の状態に更新することを表します。
		/// データベースのデータが更新された為に Grid に反映をさせる際に使用します。
		/// </summary>
		Update,

		/// <summary>
		/// 現在の行の並び替えを行うことを表します。  
		/// 並び替えの条件はプロパティに設定し、ナビゲートを実行して下さい。
		/// </summary>
		Sort,

		/// <summary>
		/// 現在の行の抽出を行うことを表します。  
		/// 抽出条件はプロパティに設定し、ナビゲートを実行して下さい。
		/// </summary>
		Search,

		/// <summary>
		/// <see cref="AwNavigateType.Search" /> で抽出された状態を元に戻し、
		/// 処理されなかったデータを再び対象に含めることを表します。
		/// </summary>
		ClearSearch,

		/// <summary>
		/// 現在の行の編集中状態の取消しを行うことを表します。
		/// データベースから読み込んだデータと変わりない状態に戻します。
		/// </summary>
		CancelEdit,

		/// <summary>
		/// 外部由来のイベント処理で、指定した行への移動を行うことを表します。
		/// 外部アプリケーションからの呼び出しは出来ません。
		/// </summary>
		MoveByListBox,

		/// <summary>
		/// 現在の行の更新を行うことを表します(ナビゲート動作を伴わない)。
		/// 外部アプリケーションからの呼び出しは出来ません。
		/// </summary>
		UpdateCurrentRow
	}
}
