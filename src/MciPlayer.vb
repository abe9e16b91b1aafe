Imports System.Runtime.InteropServices
Imports System.Text

''' <summary>
''' Sends MCI command strings to Windows' winmm.dll. The reply is MCI's return text, or the error
''' text when MCI answers with an error code.
''' </summary>
Public Class MciPlayer

    <DllImport("winmm.dll", CharSet:=CharSet.Ansi)> _
    Private Shared Function mciSendStringA(ByVal command As String, ByVal returnText As StringBuilder, _
     ByVal returnLength As Integer, ByVal hwndCallback As IntPtr) As Integer
    End Function

    <DllImport("winmm.dll", CharSet:=CharSet.Ansi)> _
    Private Shared Function mciGetErrorStringA(ByVal errorCode As Integer, ByVal errorText As StringBuilder, _
     ByVal errorLength As Integer) As Boolean
    End Function

    Public Function mciSendString(ByVal command As String) As String
        Dim reply As New StringBuilder(256)
        Dim errorCode As Integer = mciSendStringA(command, reply, reply.Capacity, IntPtr.Zero)
        If errorCode <> 0 Then
            reply.Length = 0
            mciGetErrorStringA(errorCode, reply, reply.Capacity)
        End If
        Return reply.ToString()
    End Function

End Class
