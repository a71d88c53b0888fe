' Gathers facts about the local machine and returns most of them as display strings. The values
' come from My.Computer, the registry, DNS and WMI, which is reached both through
' System.Management searchers and through late-bound GetObject monikers. The members are Shared
' and keep no state, so they can be called in any order. Several results serve as machine
' identifiers, and GetPlacaMaeSerialNumber falls back to a composite built from the board
' manufacturer and GetWindowsVersion. Failure handling differs by function: some return a fixed
' fallback and others let exceptions reach the caller.
Imports System.IO
Imports System.Net
Imports System.Security.Cryptography
Imports System.Net.Sockets
Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports System.IO.IsolatedStorage
Imports System.Security.Principal
Imports System.Management

Public Class cWinInfo


    ''' <summary>
    ''' TrocaNomeComputador calls this Win32 function; Auto lets the runtime pick the ANSI or
    ''' Unicode entry point, and the Boolean is the API's success flag.
    ''' </summary>
    Private Declare Auto Function SetComputerName Lib "kernel32.dll" (ByVal lpComputerName As String) As Boolean

    Public Shared Function GetMemoryTotal() As String
        ' TotalPhysicalMemory is in bytes, and three divisions by 1024 give gibibytes, so
        ' 8,589,934,592 becomes "8.00 G"; the decimal separator follows the current culture.
        Dim QTD As Double = My.Computer.Info.TotalPhysicalMemory
        QTD = QTD / 1024 / 1024 / 1024
        Return Format(QTD, "0.00") & " G"
    End Function

    Public Shared Function GetOSFullName() As String
        Return My.Computer.Info.OSFullName
    End Function

    Public Shared Function GetResolucaoMonitor() As String
        ' Only the primary screen is measured, giving for example "1920x1080".
        Dim LarguraMonitor As Integer = System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width
        Dim AlturaMonitor As Integer = System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height
        Return LarguraMonitor & "x" & AlturaMonitor
    End Function

    ''' <summary>
    ''' Get physical harddisk serial number based on a drive
    ''' </summary>
    ''' <param name="drive"></param>
    ''' <returns></returns>
    Public Shared Function GetDriveSerialNumber(ByVal drive As String) As String
        Try
            Dim serialNumber As String = String.Empty

            ' "C:\Windows" has the root "C:\", which becomes "C:" once the backslash is removed,
            ' the form Win32_LogicalDisk uses for Name; a bare letter left over gets the colon
            ' appended.
            Dim root As String = Path.GetPathRoot(drive)
            If root Is Nothing Then
                Return serialNumber ' empty string
            End If

            Dim rootDrive As String = root.Replace("\", "")
            If rootDrive.Length = 1 Then
                rootDrive = rootDrive & ":"
            End If

            Dim query As String = String.Format("SELECT VolumeSerialNumber FROM Win32_LogicalDisk Where Name = '{0}'", rootDrive)

            Using search As New ManagementObjectSearcher(query)
                Using results As ManagementObjectCollection = search.Get()
                    ' If several rows match, the last one wins; if none match, the result stays
                    ' empty.
                    For Each oItem As ManagementObject In results.Cast(Of ManagementObject)()
                        serialNumber = Convert.ToString(oItem("VolumeSerialNumber"))
                    Next
                End Using
            End Using

            Return serialNumber

        Catch ex As Exception
            ' Any failure, from path parsing to WMI, yields an empty string instead of an
            ' exception.
            Return String.Empty
        End Try

    End Function

    Public Shared Function GetDriveSpace(ByVal drive As String) As String
        Dim VarEspaco As String
        ' A drive that is not ready returns "--" at once, before any conversion.
        Dim d As New DriveInfo(drive)
        If d.IsReady Then
            VarEspaco = d.TotalFreeSpace
        Else
            VarEspaco = "--"
            Return VarEspaco
        End If
        ' Unidade starts at 1024^4 and drops by 1024 per level, so the first unit the free byte
        ' count strictly exceeds is used. For example, 2,147,483,648 bytes gives "2.00 G Bytes",
        ' while exactly 1,073,741,824 falls to "1024.00 M Bytes". Below one megabyte, K is used
        ' without a further test.
        Dim Unidade As Long = 1024
        Unidade = Unidade * 1024
        Unidade = Unidade * 1024
        Unidade = Unidade * 1024
        If CDbl(VarEspaco) > Unidade Then
            VarEspaco = Format(CDbl(VarEspaco) / Unidade, "0.00") & " T Bytes"
        Else
            Unidade = Unidade / 1024
            If CDbl(VarEspaco) > Unidade Then
                VarEspaco = Format(CDbl(VarEspaco) / Unidade, "0.00") & " G Bytes"
            Else
                Unidade = Unidade / 1024
                If CDbl(VarEspaco) > Unidade Then
                    VarEspaco = Format(CDbl(VarEspaco) / Unidade, "0.00") & " M Bytes"
                Else
                    Unidade = Unidade / 1024
                    VarEspaco = Format(CDbl(VarEspaco) / Unidade, "0.00") & " K Bytes"
                End If
            End If
        End If
        Return VarEspaco
    End Function

    Public Shared Function GetWindowsVersion() As String
        Dim varWindowsVersion As String = ""

        ' The properties are joined raw, so InstallDate appears in WMI's datetime string form; if
        ' there are several instances, the last one wins.
        Dim searcher As New System.Management.ManagementObjectSearcher("Select * From Win32_OperatingSystem")
        Dim objItems As System.Management.ManagementObjectCollection = searcher.Get()
        For Each iOS As System.Management.ManagementObject In objItems
            varWindowsVersion = iOS.Item("Caption") & "   V." & iOS.Item("BuildNumber") & "   Inst." & iOS.Item("InstallDate")
        Next
        Return varWindowsVersion
    End Function

    Public Shared Function GetWindowsKey() As String
        Dim varWindowsSerial As String
        Dim searcher As New System.Management.ManagementObjectSearcher("Select * From Win32_OperatingSystem")
        Dim objItems As System.Management.ManagementObjectCollection = searcher.Get()
        varWindowsSerial = ""
        ' An error while enumerating returns whatever was read so far, normally the empty string.
        Try
            For Each iOS As System.Management.ManagementObject In objItems
                varWindowsSerial = iOS.Item("SerialNumber")
            Next
            Return varWindowsSerial
        Catch ex As Exception
            Return varWindowsSerial
        End Try
    End Function

    Public Shared Function GetPlacaMaeSerialNumber() As String
        Dim varWSERIAL As String
        Dim varFabricante As String
        Dim varResultado As String
        Dim varWMI As Object
        ' "WinMgmts:" binds late to WMI on this machine, so SerialNumber and manufacturer are
        ' resolved at run time.
        varWMI = GetObject("WinMgmts:")
        Dim varBaseBoard As Object = varWMI.InstancesOf("Win32_BaseBoard")
        varResultado = ""
        varFabricante = ""
        For Each o As Object In varBaseBoard
            ' Each serial gets a leading ", " that the Substring(2) below strips, so ", ABC"
            ' becomes "ABC"; varFabricante keeps only the last board's manufacturer.
            varResultado = varResultado & ", " & o.SerialNumber
            varFabricante = o.manufacturer
        Next
        If varResultado.Length > 0 Then
            varResultado = varResultado.Substring(2)
        End If
        ' InStr returns a position, and any non-zero position counts as True. A serial containing
        ' "00000", or a blank one, is therefore replaced by "<manufacturer part>-W<version part>",
        ' built through cFormat, so the result depends on what GetWindowsVersion returns.
        If InStr(varResultado, "00000") Or Trim(varResultado) = "" Then
            varResultado = cFormat.Soma_ASCII(cFormat.ASCII_Puro(varFabricante.Trim))
            varWSERIAL = cFormat.Soma_ASCII_Exp(cFormat.Right(GetWindowsVersion(), 28))
            varResultado = varResultado & "-W" & varWSERIAL
        End If
        Return varResultado
    End Function

    Public Shared Function GetWindowsInstalCryptography() As Object
        ' Registry.GetValue returns Nothing when the key is missing and the "defaultValue"
        ' sentinel when the value is missing, and both cases lead to the second attempt.
        Dim Resultado = Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Cryptography", "MachineGuid", "defaultValue")
        If Not Resultado Is Nothing AndAlso Resultado.ToString <> "defaultValue" Then
            Return Resultado.ToString
        Else
            Dim RegistryKey As Microsoft.Win32.RegistryKey
            Dim RegistryKeyOK As Microsoft.Win32.RegistryKey
            ' A 32-bit process sees a redirected SOFTWARE view, so the 64-bit view is opened
            ' explicitly.
            RegistryKey = Microsoft.Win32.RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry64)
            RegistryKeyOK = RegistryKey.OpenSubKey("SOFTWARE\Microsoft\Cryptography", RegistryKeyPermissionCheck.ReadSubTree)
            Resultado = RegistryKeyOK.GetValue("MachineGuid", "defaultValue")
            RegistryKey.Close()
            RegistryKeyOK.Close()
            If Not Resultado Is Nothing AndAlso Resultado.ToString <> "defaultValue" Then
                Return Resultado.ToString
            End If
        End If
        ' Reached only when neither view holds MachineGuid; every return path gives a String
        ' despite the Object type.
        Return String.Empty
    End Function

    Public Shared Function GetCpuSerialNumber() As String
        Try
            Dim varResultado As String
            Dim varComputador As String = "."
            Dim varWMI As Object = GetObject("winmgmts:" _
            & "{impersonationLevel=impersonate}!\\" & varComputador & "\root\cimv2")
            Dim varItems As Object = varWMI.ExecQuery("Select * from Win32_Processor")
            varResultado = ""
            For Each o As Object In varItems
                varResultado = varResultado & ", " & o.ProcessorId
            Next
            If varResultado.Length > 0 Then
                varResultado = varResultado.Substring(2)
            End If
            ' Several processors are joined with ", " before cFormat.Right is applied with 10.
            varResultado = Trim(cFormat.Right(varResultado, 10))
            Return varResultado
        Catch ex As Exception
            ' Any failure, from the moniker to cFormat.Right, returns this fixed string instead of
            ' throwing.
            Return "999999999"
        End Try
    End Function

    Public Shared Function GetEnderecoIP() As String
        Dim objIPHost As System.Net.IPHostEntry
        Dim objIPAddress As System.Net.IPAddress
        Dim varIPAddress As String

        ' The first entry in the host's address list is used, in whatever order DNS gives.
        objIPHost = Dns.GetHostByName(Dns.GetHostName)
        objIPAddress = New Net.IPAddress(objIPHost.AddressList(0).Address)
        varIPAddress = objIPAddress.ToString
        objIPHost = Nothing

        Return varIPAddress
    End Function

    Shared Function TrocaNomeComputador(ByVal varNomeNovo As String) As Boolean
        Try
            ' Mudar o caminho do objeto 
            Dim objCaminho As New System.Management.ManagementPath()

            'Estabelecer O Nome Do Servidor
            objCaminho.Server = Dns.GetHostName()
            ' The host name serves both as the server and as the Name key of Win32_ComputerSystem,
            ' so the path selects the current computer.
            objCaminho.NamespacePath = "root\CIMV2"
            'Estabelecer O  Caminho Relativo.
            objCaminho.RelativePath = "Win32_Computersystem.Name='" + objCaminho.Server + "'"

            'Criar um objeto gerenciamento

            Dim objComputerSystem As New System.Management.ManagementObject(objCaminho)
            Dim parametro(0) As Object
            parametro(0) = varNomeNovo
            ' Rename gets the new name as its only argument; failures are swallowed so the
            ' kernel32 call below still runs.
            objComputerSystem.InvokeMethod("Rename", parametro)
        Catch ex As Exception

        End Try
        ' The returned result reflects only SetComputerName, not the WMI rename.
        Return SetComputerName(varNomeNovo)
    End Function

    Shared Function GetNomeComputador() As String
        Return Environment.MachineName
    End Function

    Shared Function GetHostNameFromIP(ByRef IP As String) As String
        Dim objIPHost As System.Net.IPHostEntry

        ' Accepts an address or a name; DNS lookup failures propagate to the caller.
        objIPHost = Net.Dns.GetHostEntry(IP)

        Return objIPHost.HostName
    End Function

    Shared Function GetNomeRede() As String
        Dim varResultado As String = ""
        Dim currentDomain As NetworkInformation = NetworkInformation.LocalComputer
        Console.WriteLine(currentDomain.ToString())

        ' Only a workgroup fills the result, so domain members and unjoined machines get "" and
        ' only the Console lines.
        If currentDomain.Status = NetworkInformation.JoinStatus.Workgroup Then
            Console.WriteLine("You are part of a workgroup")
            Console.WriteLine(currentDomain.DomainName)
            varResultado = currentDomain.DomainName
        Else
            If currentDomain.Status = NetworkInformation.JoinStatus.Domain Then
                Console.WriteLine("You are part of a domain")
                Console.WriteLine(currentDomain.DomainName)
            Else
                Console.WriteLine("You are not in a domain or workgroup")
            End If
        End If

        Return varResultado
    End Function

    Shared Function GetMACAddress() As String
        Dim mc As System.Management.ManagementClass
        Dim mo As System.Management.ManagementObject
        Dim mocol As System.Management.ManagementObjectCollection
        Dim sMacAddress As String
        mc = New System.Management.ManagementClass("Win32_NetworkAdapterConfiguration")
        mocol = mc.GetInstances
        sMacAddress = String.Empty
        For Each mo In mocol
            ' Only the first IP-enabled adapter is taken. Colons are then removed, so
            ' "AA:BB:CC:DD:EE:FF" becomes "AABBCCDDEEFF"; with no such adapter the result is
            ' empty.
            If sMacAddress.Equals(String.Empty) Then
                If CBool(mo("IPEnabled")) Then
                    sMacAddress = mo("MacAddress").ToString()
                End If
                mo.Dispose()
            End If
            sMacAddress = sMacAddress.Replace(":", String.Empty)
        Next
        Return sMacAddress
    End Function

    Shared Function GetCpuDescription(ByVal varShort As Boolean) As String
        Dim varResultado As String
        Dim varComputador As String = "."
        Dim varWMI As Object = GetObject("winmgmts:" _
        & "{impersonationLevel=impersonate}!\\" & varComputador & "\root\cimv2")
        Dim varItems As Object = varWMI.ExecQuery("Select * from Win32_Processor")
        varResultado = ""
        For Each o As Object In varItems
            varResultado = varResultado & ", " & o.Name
        Next
        If varResultado.Length > 0 Then
            varResultado = varResultado.Substring(2)
        End If
        ' With varShort set, only processor names are returned; otherwise the board manufacturer,
        ' disk models and signatures, and memory capacity and speed follow, each after ", ".
        If varShort Then
            Return varResultado
        End If
        varItems = varWMI.ExecQuery("Select * from Win32_BaseBoard")
        For Each o As Object In varItems
            varResultado = varResultado & ", " & o.Manufacturer
        Next
        varItems = varWMI.ExecQuery("Select * from Win32_DiskDrive")
        For Each o As Object In varItems
            varResultado = varResultado & ", " & o.Model & ", " & o.Signature
        Next

        varItems = varWMI.ExecQuery("Select * from Win32_PhysicalMemory")
        For Each o As Object In varItems
            varResultado = varResultado & ", Mem." & o.Capacity & " / " & o.Speed
        Next
        Return varResultado
    End Function

    Shared Function Processo_Kill(ByVal varProcesso As String) As Boolean
        ' Matching ignores case and checks ProcessName, which lacks ".exe", and then the main
        ' window title. Only the first match is killed before True is returned; False means
        ' nothing matched.
        varProcesso = varProcesso.ToLower
        For Each proc As Process In Process.GetProcesses
            Dim mProcessName As String = proc.ProcessName.ToLower

            If mProcessName = varProcesso Then
                Dim SelectedProcess As Process = Process.GetProcessById(proc.Id)
                SelectedProcess.Kill()
                Return True
            End If

            If proc.MainWindowTitle <> "" Then
                Dim mProcesso As String = proc.MainWindowTitle.ToLower
                If mProcesso = varProcesso Then
                    Dim SelectedProcess As Process = Process.GetProcessById(proc.Id)
                    SelectedProcess.Kill()
                    Return True
                End If
            End If

        Next
        Return False
    End Function

End Class
