Namespace Telsano.Mail
''' <summary>
''' 入力されたメッセージを解析し、ヘッダー情報とメッセージ本文に分ける機能を提供します。
''' </summary>
''' <remarks></remarks>
Public Class AwMessageRead
    ''' <summary>区切り文字（CRLF）</summary>
    Const CRLF As String = ChrW(13) & ChrW(10)
    ''' <summary>マルチパートメッセージの場合の分割数の最大値。</summary>
    Const PARTS_MAX_COUNT As Integer = 1024
    ''' <summary>解析するメッセージ</summary>
    Private _srcMessage As String = ""
    ''' <summary>解析されたヘッダー部分</summary>
    Private _headerText As String = ""
    ''' <summary>解析されたボディー部分</summary>
    Private _bodyText As String = ""
    ''' <summary>文字列の入力および出力時に用いられる Encoding </summary>
    Private _charsetEnc As System.Text.Encoding = System.Text.Encoding.ASCII
    ''' <summary>メッセージのヘッダー部分を読み取るクラス</summary>
    Private _header As AwHeaderRead
    ''' <summary>ボディー部分を読み取るクラス</summary>
    Private _body As AwBodyRead

    ''' <summary>
    ''' AwMessageRead クラスの新しいインスタンスを初期化します。
    ''' </summary>
    ''' <param name="srcMessage">入力するメッセージ。</param>
    ''' <remarks>デフォルトの文字コードは ASCII になります。
    ''' 他の文字コードを指定するには、
    ''' AwMessageRead(ByVal srcMessage As String, ByVal defaultCharsetEnc As System.Text.Encoding) を呼び出します。</remarks>
    Public Sub New(ByVal srcMessage As String)
        ' Analysis runs once, in the constructor; the properties keep the results and the message
        ' is never parsed again.
        Me._srcMessage = srcMessage
        Me._charsetEnc = System.Text.Encoding.ASCII
        analyze()
    End Sub
    ''' <summary>
    ''' AwMessageRead クラスの新しいインスタンスを初期化します。
    ''' </summary>
    ''' <param name="srcMessage">入力するメッセージ。</param>
    ''' <param name="defaultCharsetEnc">既定の文字セット。</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal srcMessage As String, ByVal defaultCharsetEnc As System.Text.Encoding)
        Me._srcMessage = srcMessage
        Me._charsetEnc = defaultCharsetEnc
        analyze()
    End Sub

    ''' <summary>解析するメッセージ</summary>
    ReadOnly Property SrcMessage() As String
        Get
            Return Me._srcMessage
        End Get
    End Property
    ''' <summary>解析されたヘッダー部分</summary>
    ReadOnly Property HeaderText() As String
        Get
            Return Me._headerText
        End Get
    End Property
    ''' <summary>解析されたボディー部分</summary>
    ReadOnly Property BodyText() As String
        Get
            Return Me._bodyText
        End Get
    End Property
    ''' <summary>解析されたヘッダーの情報</summary>
    ReadOnly Property Header() As AwHeaderRead
        Get
            Return Me._header
        End Get
    End Property
    ''' <summary>解析されたボディーの情報</summary>
    ReadOnly Property Body() As AwBodyRead
        Get
            Return Me._body
        End Get
    End Property

    ''' <summary>
    ''' 解析を行います。
    ''' </summary>
    Private Sub analyze()
        '空の文字の場合
        If Me._srcMessage = "" Then
            ' On empty input HeaderText and BodyText stay "", but Header and Body are still
            ' created, so they are never Nothing after construction.
            Me._header = New AwHeaderRead("", Me._charsetEnc)  '空のヘッダー
            Me._body = New AwBodyRead("", "", "", "", Me._charsetEnc)  '空のボディー
            Exit Sub
        End If

        'ヘッダー部分とボディー部分に分ける
        Dim n As Integer = Me._srcMessage.IndexOf(CRLF & CRLF)
        Dim skip As Integer = 4
        If Me._srcMessage.StartsWith(CRLF, System.StringComparison.Ordinal) Then
            n = 0
            skip = 2
        End If
        ' IndexOf returns -1 when there is no blank line; that case goes to the Else branch. When
        ' the text starts with an empty line, the header is empty and the rest is the body.
        If 0 <= n Then
            Me._headerText = Me._srcMessage.Substring(0, n)
            ' Skip the separator: 4 characters of CRLF CRLF, or 2 when the text starts with an
            ' empty line. For "A: b" CRLF CRLF "hi", n is 4, the header is "A: b" and the body is "hi".
            Me._bodyText = Me._srcMessage.Substring(n + skip)

            Me._header = New AwHeaderRead(Me._headerText, Me._charsetEnc)
            ' The body parser needs three values from the parsed header, so the header must be
            ' built first.
            Me._body = New AwBodyRead(Me._bodyText, _
                                      Me._header.Content_Type, _
                                      Me._header.Content_Transfer_Encoding, _
                                      Me._header.Content_Disposition, _
                                      Me._charsetEnc)
        Else
            'n が 0 未満の場合、区切り（改行が２連続で続く）が見つからないということになる。
            'この場合、すべてヘッダー部分として扱うことにする。
            Me._headerText = Me._srcMessage
            Me._header = New AwHeaderRead(Me._headerText, Me._charsetEnc)
            ' HeaderText is the whole message, as Header was parsed from it; BodyText stays "".
            Me._body = New AwBodyRead("", "", "", "", Me._charsetEnc)
        End If
    End Sub

End Class
End Namespace
