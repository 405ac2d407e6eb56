Namespace Telsano.Utility
''' <summary>
''' Class defines common regular expressions functions.
''' </summary>
Public Class AwRegex

    ''' <summary>
    ''' Convert texts into the text with text escape for regular expressions.
    ''' </summary>
    ''' <param name="srcText">the tet to be convert.</param>
    ''' <returns>the text with escape code.</returns>
    Public Shared Function ConvertToEscapedRegexText(ByVal srcText As String) As String
        'Convert "\" with "\\"
        Dim txt As String = srcText
        ' Backslash must be escaped first. Done later, it would double the backslashes added here,
        ' so "a+" would become "a\\+" instead of "a\+".
        txt = txt.Replace("\", "\\")
        ' Each listed character is escaped wherever it occurs, and empty input returns empty.
        txt = txt.Replace("+", "\+")
        txt = txt.Replace("*", "\*")
        txt = txt.Replace("?", "\?")
        txt = txt.Replace(".", "\.")
        txt = txt.Replace("|", "\|")
        txt = txt.Replace("$", "\$")
        txt = txt.Replace("^", "\^")
        txt = txt.Replace("(", "\(")
        txt = txt.Replace(")", "\)")
        txt = txt.Replace("[", "\[")
        txt = txt.Replace("]", "\]")
        txt = txt.Replace("{", "\{")
        txt = txt.Replace("}", "\}")
        Return txt
    End Function

    ''' <summary>
    ''' Constructor. (Not used.)
    ''' </summary>
    Private Sub New()
    End Sub
End Class
End Namespace
