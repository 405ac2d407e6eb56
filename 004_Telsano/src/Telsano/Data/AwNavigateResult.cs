namespace Telsano.Data
{
	/// <summary>
	/// ナビゲートの実行結果を表します。
	/// </summary>
	public enum AwNavigateResult
	{
		/// <summary>
		/// 移動することなく処理が完了したことを表します。
		/// 現在の行でナビゲートを行うことができない場合は、この値が戻ります
		/// <br />
		/// ・データベースに接続していない状態での <see cref="AwNavigateType.Add" /><br />
		/// ・現在の行が更新中の状態で <see cref="AwNavigateType.Add" />、<see cref="AwNavigateType.Delete" />、<see cref="AwNavigateType.Sort" />、<see cref="AwNavigateType.Search" />、<see cref="AwNavigateType.ClearSearch" />、<see cref="AwNavigateType.MoveByListBox" />
		/// <br />
		/// ・データベースに接続していない状態での <see cref="AwNavigateType.Sort" />、<see cref="AwNavigateType.Search" />、<see cref="AwNavigateType.ClearSearch" />
		/// <br />
		/// ・前方へのナビゲートが行えない現在の行で <see cref="AwNavigateType.MoveFirst" />、<see cref="AwNavigateType.MovePrevious" />
		/// <br />
		/// ・後方へのナビゲートが行えない現在の行で <see cref="AwNavigateType.MoveNext" />、<see cref="AwNavigateType.MoveLast" />
		/// <br />
		/// ・移動先が掲載順テーブル内の現在の行で <see cref="AwNavigateType.MoveByListBox" />
		/// </summary>
		Uncompleted = 1,

		/// <summary>
		/// 現在の行が移動したことを表します。
		/// なお、現在のナビゲートにより移動先が存在しなくなった場合は、移動することなく処理は完了となることがあります。
		/// （このような場合は、移動先の行が無くなるため、移動前の行で処理が完了したとみなされます）
		/// </summary>
		Completed = 0
	}
}
