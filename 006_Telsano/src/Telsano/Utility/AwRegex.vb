' Escapes regular-expression metacharacters in literal text so it can be embedded in a pattern and
' match only itself.
Imports System

Namespace Telsano.Utility

    ''' <summary>
    ''' Telsano正規表現ユーティリティ
    ''' </summary>
    ''' <remarks></remarks>
    Public Class AwRegex


#Region "置換キャラクター処理"
        ''' <summary>
        ''' テキストのうち正規表現特殊文字をエスケープする
        ''' </summary>
        ''' <param name="srcText"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function ConvertToEscapedRegexText(ByVal srcText As String) As String

            ' A Nothing srcText throws at the first Replace.
            Dim work As String = srcText

            ' The backslash must be doubled first; done later, it would double the escapes just
            ' added, e.g. "a.b" would become "a\\.b" instead of "a\.b".
            work = work.Replace("\", "\\")
            work = work.Replace("+", "\+")
            work = work.Replace("*", "\*")
            work = work.Replace("?", "\?")
            work = work.Replace(".", "\.")
            work = work.Replace("|", "\|")
            work = work.Replace("$", "\$")
            work = work.Replace("^", "\^")
            work = work.Replace("(", "\(")
            work = work.Replace(")", "\)")
            work = work.Replace("[", "\[")
            work = work.Replace("]", "\]")
            work = work.Replace("{", "\{")
            work = work.Replace("}", "\}")

            Return work

        End Function
#End Region

        Private Sub New()
        End Sub

    End Class

End Namespace
