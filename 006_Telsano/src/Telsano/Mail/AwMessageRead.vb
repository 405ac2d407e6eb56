Imports Microsoft.VisualBasic
Imports System
Imports System.Text
Imports System.Drawing
Imports Telsano


Namespace Telsano.Mail

''' <summary>
''' 取得したメールメッセージの解析を担当します。
''' </summary>
Public Class AwMessageRead

	Private Const CRLF            As String  = vbCrLf	' 改行
	Private Const PARTS_MAX_COUNT As Integer = 1024	' マルチパートメッセージの最大パーツ数


#Region "初期化"

	Private _srcMessage    As String = ""	' 解析するメールメッセージ
	Private _headerText    As String = ""	' メールのヘッダ部の文字列
	Private _bodyText      As String = ""	' メールの本文部の文字列
	Private _charsetEnc    As Encoding = Encoding.ASCII	' 本文文字コード

	Private _header        As AwHeaderRead	' メールのヘッダ部
	Private _body          As AwBodyRead	' メールの本文部


	''' <summary>
	''' コンストラクタ
	''' </summary>
	''' <param name="srcMessage">解析するメールメッセージ</param>
	''' <remarks></remarks>
	Public Sub New(ByVal srcMessage As String)
		MyBase.New()

		Me._srcMessage = srcMessage
		Me._charsetEnc = Encoding.ASCII
		analyze()
	End Sub

	''' <summary>
	''' コンストラクタ。デフォルト文字コードを指定します。
	''' </summary>
	''' <param name="srcMessage">解析するメールメッセージ</param>
	''' <param name="defaultCharsetEnc">指定がない場合のデフォルト文字コード</param>
	''' <remarks></remarks>
	Public Sub New(ByVal srcMessage As String, ByVal defaultCharsetEnc As Encoding)
		MyBase.New()

		Me._srcMessage = srcMessage
		Me._charsetEnc = defaultCharsetEnc
		analyze()
	End Sub

#End Region


#Region "取得したメッセージの解析"

	''' <summary>
	''' 解析するメールメッセージを取得します。
	''' </summary>
	''' <value>解析するメールメッセージ</value>
	''' <remarks></remarks>
	Public ReadOnly Property SrcMessage() As String
		Get
			Return Me._srcMessage
		End Get
	End Property

	''' <summary>
	''' メールのヘッダ部の文字列を取得します。
	''' </summary>
	''' <value>メールのヘッダ部の文字列</value>
	''' <remarks></remarks>
	Public ReadOnly Property HeaderText() As String
		Get
			Return Me._headerText
		End Get
	End Property

	''' <summary>
	''' メールの本文部の文字列を取得します。
	''' </summary>
	''' <value>メールの本文部の文字列</value>
	''' <remarks></remarks>
	Public ReadOnly Property BodyText() As String
		Get
			Return Me._bodyText
		End Get
	End Property

	''' <summary>
	''' 抽出されたヘッダ情報を取得します。
	''' </summary>
	''' <value>抽出されたヘッダ情報</value>
	''' <remarks></remarks>
	Public ReadOnly Property Header() As AwHeaderRead
		Get
			Return Me._header
		End Get
	End Property


	''' <summary>
	''' 抽出された本文情報を取得します。
	''' </summary>
	''' <value>抽出された本文情報</value>
	''' <remarks></remarks>
	Public ReadOnly Property Body() As AwBodyRead
		Get
			Return Me._body
		End Get
	End Property

	''' <summary>
	''' メールメッセージを解析します。
	''' </summary>
	''' <remarks></remarks>
	Private Sub analyze()
		If (Me._srcMessage = "") Then
			Me._header = New AwHeaderRead("", Me._charsetEnc)
			Me._body = New AwBodyRead("", "", "", "", Me._charsetEnc)
			Return
		End If

		' ヘッダとデータの分割
		Dim sepIndex As Integer = Me._srcMessage.IndexOf(CRLF + CRLF)
		Dim sepLength As Integer = 4
		' A message that starts with an empty line has no header; the rest is its body.
		If (Me._srcMessage.StartsWith(CRLF, StringComparison.Ordinal)) Then
			sepIndex = 0
			sepLength = 2
		End If
		If (0 <= sepIndex) Then
			Me._headerText = Me._srcMessage.Substring(0, sepIndex)
			Me._bodyText = Me._srcMessage.Substring(sepIndex + sepLength)
			Me._header = New AwHeaderRead(Me._headerText, Me._charsetEnc)
			Me._body = New AwBodyRead(Me._bodyText, _
						Me._header.Content_Type, Me._header.Content_Transfer_Encoding, Me._header.Content_Disposition, Me._charsetEnc)

		Else
			Me._headerText = Me._srcMessage
			Me._header = New AwHeaderRead(Me._headerText, Me._charsetEnc)
			Me._body = New AwBodyRead("", "", "", "", Me._charsetEnc)
		End If
	End Sub

#End Region

End Class ' AwMessageRead
End Namespace
