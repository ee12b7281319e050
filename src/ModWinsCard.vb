''' <summary>
''' The PC/SC calls of winscard.dll that FormMifare makes. Context and card handles are IntPtr and
''' DWORDs Integer, so the declarations hold on x86 and x64.
''' </summary>
Module ModWinsCard
    Public Const SCARD_S_SUCCESS As Integer = 0
    Public Const SCARD_SCOPE_USER As Integer = 0
    Public Const SCARD_SHARE_SHARED As Integer = 2
    Public Const SCARD_PROTOCOL_T0 As Integer = 1
    Public Const SCARD_PROTOCOL_T1 As Integer = 2
    Public Const SCARD_LEAVE_CARD As Integer = 0

    Public Structure SCARD_IO_REQUEST
        Public dwProtocol As Integer
        Public cbPciLength As Integer
    End Structure

    ''' <summary>FormMifare only hands this along to PerformTransmitAPDU, which never reads it.</summary>
    Public Class APDURec
    End Class

    Public Declare Function SCardEstablishContext Lib "winscard.dll" (ByVal dwScope As Integer, _
        ByVal pvReserved1 As IntPtr, ByVal pvReserved2 As IntPtr, ByRef phContext As IntPtr) As Integer

    Public Declare Function SCardReleaseContext Lib "winscard.dll" (ByVal hContext As IntPtr) As Integer

    ' The names come back in mszReaders, which the caller fills with nulls to give it room;
    ' pcchReaders holds its capacity. mszGroups may be Nothing, so it goes as a plain pointer.
    Public Declare Ansi Function SCardListReaders Lib "winscard.dll" Alias "SCardListReadersA" ( _
        ByVal hContext As IntPtr, <MarshalAs(UnmanagedType.LPStr)> ByVal mszGroups As String, _
        ByVal mszReaders As String, ByRef pcchReaders As Integer) As Integer

    Public Declare Ansi Function SCardConnect Lib "winscard.dll" Alias "SCardConnectA" ( _
        ByVal hContext As IntPtr, ByVal szReader As String, ByVal dwShareMode As Integer, _
        ByVal dwPreferredProtocols As Integer, ByRef phCard As IntPtr, ByRef pdwActiveProtocol As Integer) As Integer

    Public Declare Function SCardDisconnect Lib "winscard.dll" (ByVal hCard As IntPtr, ByVal dwDisposition As Integer) As Integer

    Public Declare Function SCardTransmit Lib "winscard.dll" (ByVal hCard As IntPtr, _
        ByRef pioSendPci As SCARD_IO_REQUEST, ByVal pbSendBuffer() As Byte, ByVal cbSendLength As Integer, _
        ByRef pioRecvPci As SCARD_IO_REQUEST, <[In](), Out()> ByVal pbRecvBuffer() As Byte, _
        ByRef pcbRecvLength As Integer) As Integer
End Module
