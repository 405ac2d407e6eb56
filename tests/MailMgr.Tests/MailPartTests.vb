Imports Telsano.Mail

Namespace MailMgr.Tests

    ''' <summary>Header and body parts decoded the way the receive path reads them.</summary>
    Public Class MailPartTests

        ''' <summary>
        ''' The field mixes a B-encoded word, a Q-encoded UTF-8 word and plain text. The test
        ''' expects GetFieldName to give the text before the colon. It expects GetFieldValue to
        ''' decode each encoded word where it stands and keep the literal " and " between them.
        ''' </summary>
        <Fact>
        Public Sub EncodedWordsInAHeaderAreDecoded()
            Dim field As String = "Subject: =?ISO-2022-JP?B?GyRCJUYlOSVIGyhC?= and =?utf-8?Q?caf=C3=A9?="
            Assert.Equal("Subject", AwMessageProcessing.GetFieldName(field))
            Assert.Equal("テスト and café", AwMessageProcessing.GetFieldValue(field))
        End Sub

        <Fact>
        Public Sub AQuotedPrintableBodyKeepsItsLineBreaks()
            ' The trailing "=" on the second line is a soft break that joins it to " end", and
            ' "=20" becomes a space. So the only line break left is the hard CRLF after "line
            ' one", giving "line one", CRLF, "line two end".
            Dim message As New AwMessageRead("Content-Type: text/plain; charset=us-ascii" & vbCrLf & _
                "Content-Transfer-Encoding: quoted-printable" & vbCrLf & vbCrLf & "line one" & vbCrLf & "line=20two=" & vbCrLf & " end", Text.Encoding.ASCII)
            Assert.Equal("line one" & vbCrLf & "line two end", message.Body.DisplayText)
        End Sub

        <Fact>
        Public Sub APartWithoutHeadersKeepsItsText()
            ' The part after "--b" opens with an empty line, so it has no headers of its own. Its
            ' text must still come through as the body of the first part.
            Dim message As New AwMessageRead("Content-Type: multipart/mixed; boundary=b" & vbCrLf & vbCrLf & _
                "--b" & vbCrLf & vbCrLf & "plain text" & vbCrLf & "--b--" & vbCrLf, Text.Encoding.ASCII)
            Assert.Equal("plain text", message.Body.PartMessages(0).Body.DisplayText)
        End Sub

    End Class

End Namespace
