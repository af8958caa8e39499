Imports System.IO
Imports System.Management
Imports System.Net.NetworkInformation
Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' The machine fingerprint: a hash of the ids chosen by the Use switches. Each id is read through
''' WMI where the runtime offers it, else from the system's files; an id that cannot be read counts
''' as empty.
''' </summary>
Module fp
    Public UseCpuID As Boolean
    Public UseUUID As Boolean
    Public UseBiosID As Boolean
    Public UseDiskID As Boolean
    Public UseBaseID As Boolean
    Public UseVideoID As Boolean
    Public UseMacID As Boolean
    Public ReturnLength As Integer = 16

    Public m_CpuID As String = ""
    Public m_UUID As String = ""
    Public m_BiosID As String = ""
    Public m_DiskID As String = ""
    Public m_BaseID As String = ""
    Public m_VideoID As String = ""
    Public m_MacID As String = ""

    ''' <summary>
    ''' Reads the chosen ids and returns the first ReturnLength characters of the hexadecimal
    ''' SHA-256 of them.
    ''' </summary>
    Public ReadOnly Property Value As String
        Get
            Dim sIds As String = ""
            If UseCpuID Then
                m_CpuID = Wmi("Win32_Processor", "ProcessorId", Nothing)
                If m_CpuID = "" Then m_CpuID = CpuInfo()
                sIds &= "CPU>" & m_CpuID
            End If
            If UseUUID Then
                m_UUID = Wmi("Win32_ComputerSystemProduct", "UUID", "/sys/class/dmi/id/product_uuid")
                If m_UUID = "" Then m_UUID = ReadFile("/etc/machine-id")
                sIds &= "UUID>" & m_UUID
            End If
            If UseBiosID Then
                m_BiosID = Wmi("Win32_BIOS", "Manufacturer SerialNumber Version", "/sys/class/dmi/id/bios_vendor /sys/class/dmi/id/bios_version /sys/class/dmi/id/bios_date")
                sIds &= "BIOS>" & m_BiosID
            End If
            If UseDiskID Then
                m_DiskID = Wmi("Win32_DiskDrive", "Model SerialNumber", Nothing)
                If m_DiskID = "" Then m_DiskID = DiskInfo()
                sIds &= "DISK>" & m_DiskID
            End If
            If UseBaseID Then
                m_BaseID = Wmi("Win32_BaseBoard", "Manufacturer Product SerialNumber", "/sys/class/dmi/id/board_vendor /sys/class/dmi/id/board_name /sys/class/dmi/id/board_serial")
                sIds &= "BASE>" & m_BaseID
            End If
            If UseVideoID Then
                m_VideoID = Wmi("Win32_VideoController", "Name DriverVersion", "/sys/class/drm/card0/device/vendor /sys/class/drm/card0/device/device")
                sIds &= "VIDEO>" & m_VideoID
            End If
            If UseMacID Then
                m_MacID = MacInfo()
                sIds &= "MAC>" & m_MacID
            End If

            Dim sb As New StringBuilder
            Using oSha As New SHA256Managed
                For Each b As Byte In oSha.ComputeHash(Encoding.UTF8.GetBytes(sIds))
                    sb.Append(b.ToString("X2"))
                Next
            End Using
            Return sb.ToString.Substring(0, Math.Min(ReturnLength, sb.Length))
        End Get
    End Property

    ''' <summary>
    ''' The given properties (space separated) of the first WMI object of the class; where WMI
    ''' gives nothing, the contents of the given files (space separated) instead.
    ''' </summary>
    Private Function Wmi(ByVal sClass As String, ByVal sProperties As String, ByVal sFiles As String) As String
        Dim sResult As String = ""
        Try
            Using oSearcher As New ManagementObjectSearcher("SELECT " & sProperties.Replace(" ", ", ") & " FROM " & sClass)
                For Each oObject As ManagementObject In oSearcher.Get()
                    For Each sProperty As String In sProperties.Split(" "c)
                        sResult &= Convert.ToString(oObject(sProperty)).Trim
                    Next
                    Exit For
                Next
            End Using
        Catch ex As Exception
            sResult = ""
        End Try
        If sResult = "" AndAlso sFiles IsNot Nothing Then
            For Each sFile As String In sFiles.Split(" "c)
                sResult &= ReadFile(sFile)
            Next
        End If
        Return sResult
    End Function

    Private Function ReadFile(ByVal sFile As String) As String
        Try
            Return File.ReadAllText(sFile).Trim
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' vendor, family, model and stepping of the first processor in /proc/cpuinfo.
    ''' </summary>
    Private Function CpuInfo() As String
        Dim sResult As String = ""
        Try
            For Each sLine As String In File.ReadAllLines("/proc/cpuinfo")
                If sLine.Trim = "" Then Exit For
                Dim sName As String = sLine.Split(":"c)(0).Trim
                If sName = "vendor_id" OrElse sName = "cpu family" OrElse sName = "model" OrElse sName = "stepping" Then
                    sResult &= sLine.Substring(sLine.IndexOf(":"c) + 1).Trim
                End If
            Next
        Catch ex As Exception
            Return ""
        End Try
        Return sResult
    End Function

    ''' <summary>
    ''' Model and serial of the first disk in /sys/block that has a device.
    ''' </summary>
    Private Function DiskInfo() As String
        Try
            For Each sDisk As String In Directory.GetDirectories("/sys/block").OrderBy(Function(s) s)
                If Directory.Exists(Path.Combine(sDisk, "device")) Then
                    Return ReadFile(Path.Combine(sDisk, "device/model")) & ReadFile(Path.Combine(sDisk, "device/serial")) & ReadFile(Path.Combine(sDisk, "serial"))
                End If
            Next
        Catch ex As Exception
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' The address of the first network card that is not a loopback.
    ''' </summary>
    Private Function MacInfo() As String
        Try
            For Each oNic As NetworkInterface In NetworkInterface.GetAllNetworkInterfaces
                If oNic.NetworkInterfaceType <> NetworkInterfaceType.Loopback Then Return oNic.GetPhysicalAddress.ToString
            Next
        Catch ex As Exception
        End Try
        Return ""
    End Function
End Module
