Option Explicit On

Imports System.Runtime.InteropServices

Namespace Telsano.Dialup

    ''' <summary>Dial-up networking: dials a phonebook entry (wininet), hangs up, and lists the entries (rasapi32).</summary>
    Public Class AwDialupLE

#Region " Private Variables "
        ''' <summary>
        ''' Handle that InternetDial returned for the last successful dial, or 0 when none is held;
        ''' Connected reads it, and HangUp passes it back and then resets it.
        ''' </summary>
        Private _connection As Integer = 0

        ''' <summary>
        ''' InternetDial flag asking wininet to dial without showing its user interface, where it
        ''' can.
        ''' </summary>
        Private Const INTERNET_DIAL_UNATTENDED As Integer = &H8000
        Private Const RAS_MaxEntryName As Integer = 256
        ' dwSize and szEntryName, padded to a multiple of 4
        Private Const RASENTRYNAME_SIZE As Integer = 264
        ''' <summary>
        ''' RasEnumEntries returns this code when the buffer is too small, and writes the byte count
        ''' it needs into lpcb.
        ''' </summary>
        Private Const ERROR_BUFFER_TOO_SMALL As Integer = 603
#End Region

#Region " Api Function "

        ''' <summary>
        ''' CharSet.Ansi marshals the entry name as ANSI text; the call returns 0 on success or a
        ''' Win32 error code, and writes the connection handle through lpdwConnection.
        ''' </summary>
        <DllImport("wininet.dll", EntryPoint:="InternetDial", CharSet:=CharSet.Ansi)> _
        Private Shared Function apiInternetDial( _
            ByVal hwndParent As IntPtr, _
            ByVal lpszConnectoid As String, _
            ByVal dwFlags As Integer, _
            ByRef lpdwConnection As Integer, _
            ByVal dwReserved As Integer) As Integer
        End Function

        <DllImport("wininet.dll", EntryPoint:="InternetHangUp")> _
        Private Shared Function apiInternetHangUp( _
            ByVal dwConnection As Integer, _
            ByVal dwReserved As Integer) As Integer
        End Function

        ''' <summary>
        ''' IntPtr.Zero as the phonebook selects the default phonebook; lpcb carries the buffer size
        ''' in bytes in and the size needed out, and lpcEntries receives the number of records
        ''' written.
        ''' </summary>
        <DllImport("rasapi32.dll", EntryPoint:="RasEnumEntriesA")> _
        Private Shared Function apiRasEnumEntries( _
            ByVal reserved As IntPtr, _
            ByVal lpszPhonebook As IntPtr, _
            ByVal lprasentryname As IntPtr, _
            ByRef lpcb As Integer, _
            ByRef lpcEntries As Integer) As Integer
        End Function

#End Region

#Region " Public Properties "

        ''' <summary>True while a connection dialed by this object is open.</summary>
        Public ReadOnly Property Connected() As Boolean
            Get
                ' Follows only the stored handle; nothing here checks the line, so the value stays
                ' True after a dial until HangUp runs.
                Return _connection <> 0
            End Get
        End Property

#End Region

#Region " Public Methods "

        ''' <summary>Dials the entry; returns True when the connection is made.</summary>
        Public Function ShowInternetDialDialog(ByVal hwnd As IntPtr, ByVal entryName As String) As Boolean
            Dim connection As Integer = 0
            ' Any nonzero result is an error; the stored handle is left as it was, so a failed
            ' dial does not clear an earlier connection.
            If apiInternetDial(hwnd, entryName, INTERNET_DIAL_UNATTENDED, connection, 0) <> 0 Then
                Return False
            End If
            _connection = connection
            Return True
        End Function

        ''' <summary>Ends the connection that this object dialed.</summary>
        Public Sub HangUp()
            If _connection = 0 Then Exit Sub
            ' The result is ignored, so the handle is cleared below even if the hang-up fails.
            apiInternetHangUp(_connection, 0)
            _connection = 0
        End Sub

        ''' <summary>Names of the entries in the phonebook, or Nothing when they cannot be read.</summary>
        Public Function GetEntryNames() As String()
            ' The first call offers room for one record; with more entries RAS answers 603 and
            ' sets cb to the size it needs, e.g. three entries give 3 × 264 = 792 bytes, and the
            ' second call uses a buffer of that size.
            Dim cb As Integer = RASENTRYNAME_SIZE
            Dim count As Integer = 0
            Dim buf As IntPtr = Marshal.AllocHGlobal(cb)
            Try
                ' RAS checks dwSize of the first record against the layout it expects, so it is
                ' written before both calls.
                Marshal.WriteInt32(buf, RASENTRYNAME_SIZE)
                Dim rtn As Integer = apiRasEnumEntries(IntPtr.Zero, IntPtr.Zero, buf, cb, count)
                If rtn = ERROR_BUFFER_TOO_SMALL Then
                    Marshal.FreeHGlobal(buf)
                    buf = Marshal.AllocHGlobal(cb)
                    Marshal.WriteInt32(buf, RASENTRYNAME_SIZE)
                    rtn = apiRasEnumEntries(IntPtr.Zero, IntPtr.Zero, buf, cb, count)
                End If
                ' Any other failure, including a second 603, yields Nothing.
                If rtn <> 0 Then Return Nothing

                ' With count 0 this declares names(-1), an empty array, so an empty phonebook
                ' gives zero names rather than Nothing.
                Dim names(count - 1) As String
                For i As Integer = 0 To count - 1
                    ' Record i starts at i × 264 and its name follows the 4-byte dwSize; for i = 2
                    ' the name is read at offset 532.
                    names(i) = Marshal.PtrToStringAnsi(New IntPtr(buf.ToInt64() + i * RASENTRYNAME_SIZE + 4))
                Next
                Return names
            Finally
                Marshal.FreeHGlobal(buf)
            End Try
        End Function

#End Region

    End Class

End Namespace
