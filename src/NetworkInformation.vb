''' <summary>
''' The workgroup or domain that this computer has joined, from netapi32's NetGetJoinInformation.
''' </summary>
Public Class NetworkInformation
    Public Enum JoinStatus
        Unknown = 0
        Unjoined = 1
        Workgroup = 2
        Domain = 3
    End Enum

    ''' <summary>
    ''' Unicode marshals lpServer and the returned name as UTF-16; passing Nothing for lpServer asks
    ''' about the local computer, and a zero result means success.
    ''' </summary>
    Private Declare Unicode Function NetGetJoinInformation Lib "netapi32.dll" (ByVal lpServer As String, ByRef lpNameBuffer As IntPtr, ByRef BufferType As JoinStatus) As Integer
    Private Declare Function NetApiBufferFree Lib "netapi32.dll" (ByVal Buffer As IntPtr) As Integer

    Public ReadOnly Property Status As JoinStatus
    Public ReadOnly Property DomainName As String

    Private Sub New()
        Dim vBuffer As IntPtr = IntPtr.Zero
        Dim vStatus As JoinStatus = JoinStatus.Unknown
        ' Status and DomainName are set only on success; otherwise they keep Unknown and Nothing.
        If NetGetJoinInformation(Nothing, vBuffer, vStatus) = 0 Then
            _Status = vStatus
            _DomainName = Runtime.InteropServices.Marshal.PtrToStringUni(vBuffer)
            ' The buffer belongs to netapi32, so it is freed only after PtrToStringUni has copied
            ' the name.
            NetApiBufferFree(vBuffer)
        End If
    End Sub

    Public Shared ReadOnly Property LocalComputer As NetworkInformation
        Get
            ' Every read queries the system again and returns a new object.
            Return New NetworkInformation()
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return Status.ToString() & ": " & DomainName
    End Function
End Class
