' Stand-in for the Windows shell's "open" (ShellExecute), which Process.Start(document or URL)
' reaches on Windows. Mono 6.8 finds the desktop's opener (xdg-open) but never runs it (its shell
' execute gives up after the first attempt), so the program's Process.Start calls come here and hand
' the file or address to xdg-open. Only the member the program calls is here.
Option Strict On
Option Explicit On

Imports System.ComponentModel
Imports System.IO

Namespace System.Diagnostics

    Friend NotInheritable Class Process

        ''' <summary>Opens a file or an address with the program the desktop has for it.</summary>
        Public Shared Function Start(ByVal fileName As String) As Process
            Dim isAddress As Boolean = fileName.Contains("://") OrElse fileName.StartsWith("mailto:")
            If Not isAddress Then
                fileName = fileName.Replace("\", "/")
                If Not File.Exists(fileName) AndAlso Not Directory.Exists(fileName) Then
                    Throw New Win32Exception(2, "The system cannot find the file specified")
                End If
            End If
            Dim info As New ProcessStartInfo("xdg-open", """" & fileName & """")
            info.UseShellExecute = False
            ' The framework's Process, which this type hides inside the program.
            Try
                GetType(ProcessStartInfo).Assembly.GetType("System.Diagnostics.Process") _
                    .GetMethod("Start", New Type() {GetType(ProcessStartInfo)}).Invoke(Nothing, New Object() {info})
            Catch ex As Reflection.TargetInvocationException
                Throw ex.InnerException
            End Try
            Return Nothing
        End Function

    End Class

End Namespace
