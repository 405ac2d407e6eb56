' Process-wide shared values (edition name, data version and an update-check identifier) live in
' static fields that stay unset until other code assigns them, alongside string constants naming
' three edition levels.
Imports System

Namespace MailMgr

    ''' <summary>
    ''' メールマネージャー共有値
    ''' </summary>
    ''' <remarks></remarks>
    Public Class AppValue
        Public Shared EditionName As String
        Public Shared DataVersion As String
        Public Shared UpdateCheckId As Guid

    End Class

    Public Class AppEdition
        Public Const LightEdition As String = "Light Edition"
        Public Const StandardEdition As String = "Standard Edition"
        Public Const ProfessionalEdition As String = "Professional Edition"

    End Class

End Namespace
