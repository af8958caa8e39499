Imports System.Net
Module t
    ''' <summary>
    ''' One shared instance serves every routine below: e encrypts the registry application name
    ''' with chi, and d decrypts stored values with chd or chi.
    ''' </summary>
    Public SymmCrypto As New SymmCrypto(BatchPlotDWG.SymmCrypto.SymmProvEnum.DES)
    Public chd As String = "Zwg24"
    Public chi As String = "24dwZ"
    ''' <summary>
    ''' When non-empty, ein decrypts this with chi to get the expected value instead of using
    ''' fp.Value.
    ''' </summary>
    Public c As String = ""
    Public hs As String = ""
#Region "Validari"


    ''' <summary>
    ''' Returns True only when the value under "position"/"01" decrypts to a non-empty string equal
    ''' to hs.
    ''' </summary>
    Public Function ein() As Boolean


        ' The registry application name is the encrypted assembly name plus the major version, so
        ' each major version keeps separate settings. Every routine here builds it the same way.
        Dim sSetting As String = GetSetting(SymmCrypto.e(My.Application.Info.AssemblyName & My.Application.Info.Version.Major.ToString, chi), "position", "01", "")

        sSetting = SymmCrypto.d(sSetting, chd)


        fp.UseCpuID = True
        fp.UseUUID = True
        fp.UseBiosID = True
        fp.UseDiskID = True
        fp.UseBaseID = False
        fp.UseVideoID = False
        fp.UseMacID = False
        fp.ReturnLength = 16
        If c <> "" Then
            Try
            hs = SymmCrypto.d(c, chi)
            Catch ex As Exception
                LogDataNet.Logger.Warn("Bad Data", "", 0)
                hs = fp.Value
            End Try
        Else
            hs = fp.Value
        End If
        ' An empty setting never passes, even if hs is also empty.
        If sSetting = hs And sSetting <> "" Then
            Return True
        Else
            Return False
        End If


    End Function

    ''' <summary>
    ''' Row 0 of the table must already exist with columns s6 and s7. The first address goes to s6,
    ''' the second to s7, and any others are ignored.
    ''' </summary>
    Public Sub Get_IPAddress(ByRef dtQuariRo As DataTable)

        Dim ipAddresses() As IPAddress = Dns.GetHostEntry(Dns.GetHostName()).AddressList


        For dw As Integer = 0 To ipAddresses.Length - 1

            If dw = 0 Then dtQuariRo.Rows(0).Item("s6") = ipAddresses(dw).ToString
            If dw = 1 Then dtQuariRo.Rows(0).Item("s7") = ipAddresses(dw).ToString


            Next


    End Sub
    ''' <summary>
    ''' Days left, cached by preatirziu and read later by ex.
    ''' </summary>
    Public lZileramase As Long

    Public Function preatirziu(Optional ByRef dtQuariRo As DataTable = Nothing) As Long

        Dim sDate As DateTime
        Dim sSetting As String = GetSetting(SymmCrypto.e(My.Application.Info.AssemblyName & My.Application.Info.Version.Major.ToString, chi), "position", "02", "")


        ' On first run, today is stored as the start date.
        If sSetting = "" Then
            sDate = DateTime.Now.Date
            SaveSetting(SymmCrypto.e(My.Application.Info.AssemblyName & My.Application.Info.Version.Major.ToString, chi), "position", "02", sDate.ToString("yyyy-MM-dd"))
        Else
            Try
                ' Only the first 10 characters are parsed; if they cannot be parsed, the error is
                ' formatted and the process ends.
                sDate = DateTime.ParseExact(Mid(sSetting, 1, 10), "yyyy-MM-dd", Nothing)
            Catch ex As Exception

                clsError.FormatErrorText(ex, "")
                End
            End Try
        End If

        If dtQuariRo IsNot Nothing Then
            ' Column d1 must already exist; the column added here is not the one that gets
            ' written.
            dtQuariRo.Columns.Add("DateInstallation")
            dtQuariRo.Rows(0).Item("d1") = sDate
        End If
        Dim eDate As DateTime = DateTime.Now.Date

        ' If the start was 12 days ago, this gives 30 - 12 = 18. If it was 45 days ago, it gives
        ' -15, which is clamped to 0.
        lZileramase = 30 - DateDiff(DateInterval.Day, sDate, eDate)


        If lZileramase < 0 Then
            lZileramase = 0
        End If
        Return lZileramase
    End Function

    ''' <summary>
    ''' CInt throws if the stored count is not numeric.
    ''' </summary>
    Public Function CiteClickuri() As Integer
        Dim sSetting As String = GetSetting(SymmCrypto.e(My.Application.Info.AssemblyName & My.Application.Info.Version.Major.ToString, chi), "position", "L", "0")
        Return CInt(sSetting)
    End Function
    Public Function Cind() As String
        Dim sDate As String = GetSetting(SymmCrypto.e(My.Application.Info.AssemblyName & My.Application.Info.Version.Major.ToString, chi), "position", "02", "")
        Return Mid(sDate, 1, 10)
    End Function
    ''' <summary>
    ''' Reads the count, adds one and saves it back.
    ''' </summary>
    Public Sub InregClickuri()
        Dim sSetting As String = GetSetting(SymmCrypto.e(My.Application.Info.AssemblyName & My.Application.Info.Version.Major.ToString, chi), "position", "L", "0")
        SaveSetting(SymmCrypto.e(My.Application.Info.AssemblyName & My.Application.Info.Version.Major.ToString, chi), "position", "L", (CInt(sSetting) + 1).ToString)
    End Sub
    ''' <summary>
    ''' Does nothing once "03" has been saved, and it depends on lZileramase from an earlier
    ''' preatirziu call.
    ''' </summary>
    Public Sub ex()
        Dim sDate As DateTime

        Dim az As Integer
        Dim sExtended As String = GetSetting(SymmCrypto.e(My.Application.Info.AssemblyName & My.Application.Info.Version.Major.ToString, chi), "position", "03", "")
        If sExtended = "" Then
            az = 1
            Dim sSetting As String = GetSetting(SymmCrypto.e(My.Application.Info.AssemblyName & My.Application.Info.Version.Major.ToString, chi), "position", "02", "")
            If sSetting = "" Then
                sDate = Today
                SaveSetting(SymmCrypto.e(My.Application.Info.AssemblyName & My.Application.Info.Version.Major.ToString, chi), "position", "02", sDate.ToString("yyyy-MM-dd"))
            Else
                ' With 10 or more days left, neither branch runs and "03" stays unset, so a later
                ' call can still act.
                If lZileramase <= 0 Then
                    ' Moving the start back 20 days leaves 30 - 20 = 10 days.
                    sDate = Today.AddDays(-20)
                    SaveSetting(SymmCrypto.e(My.Application.Info.AssemblyName & My.Application.Info.Version.Major.ToString, chi), "position", "03", az.ToString)
                    SaveSetting(SymmCrypto.e(My.Application.Info.AssemblyName & My.Application.Info.Version.Major.ToString, chi), "position", "02", sDate.ToString("yyyy-MM-dd"))
                ElseIf lZileramase < 10 Then
                    Dim dSaved As Date = CDate(sSetting)
                    sDate = dSaved.AddDays(10)
                    SaveSetting(SymmCrypto.e(My.Application.Info.AssemblyName & My.Application.Info.Version.Major.ToString, chi), "position", "03", az.ToString)
                    SaveSetting(SymmCrypto.e(My.Application.Info.AssemblyName & My.Application.Info.Version.Major.ToString, chi), "position", "02", sDate.ToString("yyyy-MM-dd"))
                End If
            End If
        End If

    End Sub
#End Region

End Module
