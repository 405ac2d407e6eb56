Imports Microsoft.VisualBasic
Imports System
Imports System.Text
Imports System.Collections


Namespace Telsano.Mail

''' <summary>
''' メールアドレスの管理
''' </summary>
Public Class AwAddress

	Private Const CRLF     As String = vbCrLf	' 改行


#Region "メールアドレスの管理"

	''' <summary>
	''' Addresses that passed checkAddress, in input order; _orgStrAddr receives the matching
	''' original text at the same index, so the two lists always grow and clear together.
	''' </summary>
	Private _strAddr    As New ArrayList		' 編集後のメールアドレス
	Private _orgStrAddr As New ArrayList		' 元のメールアドレス
	''' <summary>
	''' False until either setter runs once, then True for the rest of the object's life;
	''' checkAddress tests it before its other checks.
	''' </summary>
	Private _setFlg  As Boolean = False		' 初回支契約フラグ

	''' <summary>
	''' コンストラクタ
	''' </summary>
	Public Sub New()
		MyBase.New()
	End Sub

	''' <summary>
	''' メールアドレスが複数あるか確認します。
	''' </summary>
	''' <returns>True=複数個、False=単数</returns>
	''' <remarks></remarks>
	Public ReadOnly Property IsMultiAddress() As Boolean
		Get
			Return (2 <= _strAddr.Count)
		End Get
	End Property

	''' <summary>
	''' カンマ区切りの複数メールアドレスをセットします。
	''' </summary>
	''' <value>カンマ区切りの複数メールアドレス文字列</value>
	''' <remarks></remarks>
	Public WriteOnly Property MultiAddressText() As String
		Set(ByVal Value As String)
			' Both lists are cleared first, so each assignment replaces the previous addresses
			' instead of appending to them.
			_strAddr.Clear()
			_orgStrAddr.Clear()
			Value = Value.Replace(",", ";")
			For Each org As String In value.Split(";"c)
				' The trimmed form is validated and stored as the edited address, while the
				' untrimmed piece is kept in _orgStrAddr.
				Dim chk As String = checkAddress(Trim(org))
				If (chk <> "") Then
					_strAddr.Add(chk)
					_orgStrAddr.Add(org)
				End If
			Next
			_setFlg = True
		End Set
	End Property

	''' <summary>
	''' メールアドレスが 1 つならセットします。
	''' </summary>
	''' <value>メールアドレス</value>
	''' <remarks></remarks>
	Public WriteOnly Property NormalizeAddress() As String
		Set(ByVal value As String)
			_strAddr.Clear()
			_orgStrAddr.Clear()
			' Unlike MultiAddressText the value is neither split nor trimmed, so text holding a
			' comma or an inner space fails isInvalidAddress and leaves both lists empty.
			Dim chk As String = checkAddress(value)
			If (chk <> "") Then
				_strAddr.Add(chk)
				_orgStrAddr.Add(value)
			End If
			_setFlg = True
		End Set
	End Property

	''' <summary>
	''' 複数のメールアドレスをフィールド値文字列にして取得します。
	''' </summary>
	''' <value>フィールド値文字列</value>
	''' <remarks></remarks>
	Public ReadOnly Property FieldValueText(ByVal charsetEnc As System.Text.Encoding, ByVal encType As AwHeaderEncodingType) As String
		Get
			' Each stored address is encoded and folded on its own with the given charset and
			' encoding type, and the results are joined with commas; an empty list yields "".
			Dim sb As New StringBuilder()
			For Each adr As String In _strAddr
				If (0 < sb.Length) Then sb.Append(",")
				sb.Append(AwMessageProcessing.ConvertToFoldedEncodedAddressFieldValue(adr, charsetEnc, encType))
			Next
			Return sb.ToString()
		End Get
	End Property

#End Region


#Region "取得したメッセージの解析"

	''' <summary>
	''' メールアドレスの書式は正しいか確認します。
	''' </summary>
	''' <param name="src">メールアドレス</param>
	''' <returns>取り出したメールアドレス。不正の場合""を返します。</returns>
	''' <remarks></remarks>
	Private Function checkAddress(ByVal src As String) As String
		' Returns src unchanged when it passes validation; a failing or empty src falls through to
		' the checks below, which return "".
		If (_setFlg AndAlso Not isInvalidAddress(src)) Then Return src
		' An empty string is mapped to "" so the setters skip it.
		If (src = "") Then Return ""
		If (isInvalidAddress(src)) Then Return ""
		Return src
	End Function

	''' <summary>
	''' アドレスではない無効文字が含まれていれば True を返します。
	''' </summary>
	''' <param name="addr">メールアドレス</param>
	''' <returns>True=含まれる、False=含まれない</returns>
	''' <remarks></remarks>
	Private Function isInvalidAddress(ByVal addr As String) As Boolean
		' Only this trimmed copy is inspected; the caller keeps and stores its own string.
		Dim addr1 As String = addr.Trim()
		' Text wrapped in double quotes at both ends is accepted without looking at the characters
		' inside.
		If (addr1.StartsWith("""") AndAlso (addr1.EndsWith(""""))) Then Return False

		Dim cnt As Integer = addr1.Length
		Dim flg As Boolean = True
		For i As Integer = 0 To cnt - 1
			Dim c As Char = addr1.Chars(i)
			If ("0"c <= c AndAlso c <= "9"c) OrElse _
			   ("A"c <= c AndAlso c <= "Z"c) OrElse _
			   ("a"c <= c AndAlso c <= "z"c) Then
			ElseIf (c = "_"c) OrElse _
				   (c = "."c) OrElse _
				   (c = "@"c) OrElse _
				   (c = "%"c) OrElse _
				   (c = "@"c) OrElse _
				   (c = "!"c) OrElse _
				   (c = "!"c) OrElse _
				   (c = "$"c) OrElse _
				   (c = "&"c) OrElse _
				   (c = "'"c) OrElse _
				   (c = "^"c) OrElse _
				   (c = "`"c) OrElse _
				   (c = "{"c) OrElse _
				   (c = "}"c) OrElse _
				   (c = "~"c) OrElse _
				   (c = "-"c) OrElse _
				   (c = "+"c) Then
			ElseIf (c = "."c) AndAlso (flg = False) Then
			Else
				Return True
			End If

			' flg records that at least one dot has already been seen in the address.
			If (c = "."c) Then flg = False
		Next
		' Every character was accepted; an empty string also reaches this point because the loop
		' never runs.
		Return False
	End Function

#End Region

End Class ' AwAddress
End Namespace
