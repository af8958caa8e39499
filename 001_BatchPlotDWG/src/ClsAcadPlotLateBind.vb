''' <summary>
''' Drives a late-bound AutoCAD document so a batch job can set up its active layout for plotting:
''' device, media, paper units, scale, rotation, plot area, plot style table and origin. It can then
''' plot to a device, plot to a file or export to another format. Every member works through
''' oActiveDoc from the base class, so a document must be active first; several members call
''' SetOrAddActiveDoc to ensure that. AutoCAD can reject calls while it is busy, so most setters
''' repeat the COM call with a pause between attempts. Failures are mostly logged or returned as
''' message strings rather than raised.
''' </summary>
Public Class ClsAcadPlotLateBind
    Inherits ClsAcadLateBind

    ''' <summary>
    ''' Pushed into PlotPaperUnits every time GetMediaSizes or the PaperSize getter runs, so the
    ''' units chosen here take effect on the layout during those reads rather than when this field
    ''' is assigned.
    ''' </summary>
    Public iPlotPaperUnits As Short

    ''' <summary>
    ''' Integer codes for standard scales, written out as plain constants because the layout is
    ''' reached by late binding and no enum types are referenced.
    ''' </summary>
    Private Const ac1_1 As Integer = 16
    Private Const ac1_10 As Integer = 20
    Private Const ac1_100 As Integer = 26
    Private Const ac1_128in_1ft As Integer = 1
    Private Const ac1_16 As Integer = 21
    Private Const ac1_16in_1ft As Integer = 4
    Private Const ac1_2 As Integer = 17
    Private Const ac1_20 As Integer = 22
    Private Const ac1_2in_1ft As Integer = 10
    Private Const ac1_30 As Integer = 23
    Private Const ac1_32in_1ft As Integer = 3
    Private Const ac1_4 As Integer = 18
    Private Const ac1_40 As Integer = 24
    Private Const ac1_4in_1ft As Integer = 8
    Private Const ac1_50 As Integer = 25
    Private Const ac1_64in_1ft As Integer = 2
    Private Const ac1_8 As Integer = 19
    Private Const ac1_8in_1ft As Integer = 6
    Private Const ac10_1 As Integer = 30
    Private Const ac100_1 As Integer = 31
    Private Const ac1ft_1ft As Integer = 15
    Private Const ac1in_1ft As Integer = 12
    Private Const ac2_1 As Integer = 27
    Private Const ac3_16in_1ft As Integer = 7
    Private Const ac3_32in_1ft As Integer = 5
    Private Const ac3_4in_1ft As Integer = 11
    Private Const ac3_8in_1ft As Integer = 9
    Private Const ac3in_1ft As Integer = 13
    Private Const ac4_1 As Integer = 28
    Private Const ac6in_1ft As Integer = 14
    Private Const ac8_1 As Integer = 29
    ''' <summary>
    ''' Plot rotation codes, quarter turns counted from 0.
    ''' </summary>
    Private Const ac0degrees As Integer = 0
    Private Const ac90degrees As Integer = 1
    Private Const ac180degrees As Integer = 2
    Private Const ac270degrees As Integer = 3
    ''' <summary>
    ''' Paper unit codes.
    ''' </summary>
    Private Const acInches As Integer = 0
    Private Const acMillimeters As Integer = 1
    Private Const acPixels As Integer = 2

    Public Sub New()
    End Sub

    ''' <summary>
    ''' The getter reads the layout directly with no retry. The setter tries up to 10 times, pausing
    ''' one second after each failure.
    ''' </summary>
    Public Property PlotRotation() As Integer
        Get
            Return oActiveDoc.ActiveLayout.PlotRotation
        End Get
        Set(ByVal value As Integer)
            Dim iRetryCount As Integer
            For iRetryCount = 1 To 10
                Try 'Use try to overcome sometimes AutoCAD does not respond
                    oActiveDoc.ActiveLayout.PlotRotation = Value
                    Exit For
                Catch ex As Exception
                    clsUtil.ResponsiveSleep(1000)
                End Try
            Next

            ' The For counter is 1 after a first-try success and 11 after ten failures, because it
            ' ends one past its limit. Any value above 1 therefore means at least one attempt
            ' failed.
            If iRetryCount > 1 Then
                LogDataNet.Logger.Info("AutoCAD is not responding! Error 06 GetDrawingExtentsDimention, Atempts: " & iRetryCount.ToString)
            End If
        End Set
    End Property

    Public ReadOnly Property Get_PlotScale() As Integer
        Get
            Return oActiveDoc.ActiveLayout.StandardScale
        End Get
    End Property

    ''' <summary>
    ''' Makes up to 5 attempts, 300 ms apart. It returns an empty string on success, or the full
    ''' text of the last exception once every attempt has failed.
    ''' </summary>
    Public Function Set_PlotScale(ByVal Value As Integer) As String
        Dim RetryCount As Integer = 5
        Dim MsWaitBeforeEachRetry As Integer = 300
        Dim ReturnMessageIfError As String = ""
        For iRetryCount = 0 To RetryCount - 1
            Try
                With oActiveDoc.ActiveLayout
                    ' UseStandardScale is switched on before the code is written so the layout
                    ' uses StandardScale rather than a custom scale.
                    .UseStandardScale = True
                    .StandardScale = Value
                End With
                ReturnMessageIfError = "" ' No error
                Exit For
            Catch ex As Exception
                ReturnMessageIfError = ex.ToString
                LogDataNet.Logger.Info("Set_PlotScale: " & ex.ToString)
                ' No pause after the last attempt; the loop simply ends with the error text kept.
                If iRetryCount = RetryCount - 1 Then
                    Exit For
                Else
                    Threading.Thread.Sleep(MsWaitBeforeEachRetry)
                    Continue For
                End If
            End Try
        Next
        Return ReturnMessageIfError
    End Function

    ''' <summary>
    ''' The setter remaps the requested plot type for the current space, then writes it with the
    ''' same 5-attempt, 300 ms retry as Set_PlotScale. Here failures are only logged.
    ''' </summary>
    Public Property PlotArea() As Integer
        Get
            Return oActiveDoc.ActiveLayout.PlotType
        End Get
        Set(ByVal value As Integer)
            ' In paper space (GetActiveSpace 0) a request for 2 is sent as 5. In model space (1) a
            ' request for 5 is sent as 2.
            If value = acLimits And GetActiveSpace = acPaperSpace Then
                value = acLayout
            ElseIf value = acLayout And GetActiveSpace = acModelSpace Then
                value = acLimits
            ElseIf value = acWindow Then
                ' The layout returns the stored window corners through these two ByRef objects,
                ' each indexed as (x, y).
                Dim ExtMin As Object = Nothing
                Dim ExtMax As Object = Nothing
                oActiveDoc.ActiveLayout.GetWindowToPlot(ExtMin, ExtMax)
                ' If both corners coincide, for example both at (0,0) when no window was ever
                ' picked, the request falls back to a display plot so an empty area is not
                ' plotted.
                If ExtMin(0) = ExtMax(0) And ExtMin(1) = ExtMax(1) Then
                    value = acDisplay
                End If
            End If

            Dim RetryCount As Integer = 5
            Dim MsWaitBeforeEachRetry As Integer = 300
            For iRetryCount = 0 To RetryCount - 1
                Try 'Use try to overcome sometimes AutoCAD does not respond
                    oActiveDoc.ActiveLayout.PlotType = Value
                    Exit For
                Catch ex As Exception
                    LogDataNet.Logger.Info("PlotArea Set: " & ex.ToString)
                    If iRetryCount = RetryCount - 1 Then
                        Exit For
                    Else
                        Threading.Thread.Sleep(MsWaitBeforeEachRetry)
                        Continue For
                    End If
                End Try
            Next
        End Set
    End Property

    ''' <summary>
    ''' A default (indexed) property, so obj("name") returns the localized name for a canonical
    ''' media name. It reads through the model space layout, not the active layout.
    ''' </summary>
    Default Public ReadOnly Property GetLocaleMediaName(ByVal sMediaSize As String) As String
        Get
            Return oActiveDoc.ModelSpace.Layout.GetLocaleMediaName(sMediaSize)
        End Get
    End Property

    ''' <summary>
    ''' First ensures an active document. If there is none, a blocking message asks the user to free
    ''' AutoCAD, then one more check is made, and Nothing is returned if it still fails. An
    ''' exception during that check also returns Nothing.
    ''' </summary>
    Public ReadOnly Property GetPlotDevices() As Object()
        Get
            Dim Res As Object() = Nothing
            Try 'Use try to overcome sometimes AutoCAD does not respond
                If SetOrAddActiveDoc() = False Then
                    MessageBox.Show("AutoCAD is not responding!" & vbNewLine & "Please verify if AutoCAD is waiting for a user input, and then click the OK button to try again." & vbNewLine & "(Plot Devices)", "Attention! Error 11", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    LogDataNet.Logger.Info("AutoCAD is not responding! Error 11 GetPlotDevices")
                    If SetOrAddActiveDoc() = False Then Return Nothing
                End If
            Catch ex As Exception
                Return Res
            End Try

            Dim lay = oActiveDoc.ActiveLayout
            Dim iRetryCount As Integer
            ' Up to 10 attempts, one second apart. A successful read returns at once, so the code
            ' after the loop runs only when all 10 attempts failed, with iRetryCount at 11.
            For iRetryCount = 1 To 10
                Try 'Use try to overcome sometimes AutoCAD does not respond
                    ' Device info is refreshed before the names are read so the list matches the
                    ' plotters currently configured in AutoCAD.
                    lay.RefreshPlotDeviceInfo()
                    Res = lay.GetPlotDeviceNames
                Catch ex As Exception
                    clsUtil.ResponsiveSleep(1000)
                    Continue For
                End Try
                Return Res
            Next
            If iRetryCount > 1 Then
                LogDataNet.Logger.Info("AutoCAD is not responding! Error 06 GetDrawingExtentsDimention, Atempts: " & iRetryCount.ToString)
            End If
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Same active-document handling as GetPlotDevices, but it refreshes and reads only once, so an
    ''' exception there reaches the caller.
    ''' </summary>
    Public ReadOnly Property GetPlotDevicesOLD2() As Object()
        Get
            Dim Res As Object() = Nothing
            Try 'Use try to overcome sometimes AutoCAD does not respond
                If SetOrAddActiveDoc() = False Then
                    MessageBox.Show("AutoCAD is not responding!" & vbNewLine & "Please verify if AutoCAD is waiting for a user input, and then click the OK button to try again." & vbNewLine & "(Plot Devices)", "Attention! Error 11", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    LogDataNet.Logger.Info("AutoCAD is not responding! Error 11 GetPlotDevices")
                    If SetOrAddActiveDoc() = False Then Return Nothing
                End If
            Catch ex As Exception
                Return Res
            End Try

            Dim lay = oActiveDoc.ActiveLayout
            lay.RefreshPlotDeviceInfo()
            Return lay.GetPlotDeviceNames
        End Get
    End Property


    Public Property PlotterNameOLD3() As String
        Get
            Return oActiveDoc.ActiveLayout.ConfigName
        End Get
        Set(ByVal value As String)
            ' Errors jump to ErrMsg. Only the one checked error number produces a message; any
            ' other error ends the setter silently.
            On Error GoTo ErrMsg
            If SetOrAddActiveDoc() Then
                oActiveDoc.ActiveLayout.ConfigName = value
            Else
                MessageBox.Show("AutoCAD is not responding!" & vbNewLine & "Please verify if AutoCAD is waiting for a user input, and then click the OK button to try again." & vbNewLine & "(Plotter Name)", "Attention! Error 07", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                LogDataNet.Logger.Info("AutoCAD is not responding! Error 07 PlotterName")
            End If
            ' Exit Property keeps the success path from falling through into the handler below.
            Exit Property
ErrMsg:
            If Err.Number = -2145386493 Then
                MsgBox("Printer name is invalid.")
            End If
        End Set
    End Property

    Public ReadOnly Property Get_PlotterName() As String
        Get
            Return oActiveDoc.ActiveLayout.ConfigName
        End Get
    End Property


    ''' <summary>
    ''' Returns "" on success, "Error" when no document can be made active, and "Printer name is
    ''' invalid." for the checked error number. Any other error is logged with its number and also
    ''' returns "".
    ''' </summary>
    Public Function Set_PlotterNameOLD(ByVal Value As String) As String
        On Error GoTo ErrMsg
        If SetOrAddActiveDoc() Then
            oActiveDoc.ActiveLayout.ConfigName = Value
        Else
            LogDataNet.Logger.Warn("AutoCAD is not responding! Set_PlotterName: " & Value)
            Return "Error"
        End If
        Return ""

ErrMsg:
        LogDataNet.Logger.Error(New Exception(Err.Number.ToString & " Set_PlotterName " & Value))
        If Err.Number = -2145386493 Then
            Return "Printer name is invalid."
        End If
        Return ""
    End Function

    ''' <summary>
    ''' When no document can be made active it logs a warning and returns "", the same result as
    ''' success. With retryCount of 0 or less the loop never runs and "" is returned.
    ''' </summary>
    Public Function Set_PlotterName(ByVal Value As String, Optional ByVal retryCount As Integer = 5, Optional ByVal msWaitBeforeEachRetry As Integer = 300) As String

        Dim ReturnMessageIfError As String = ""
        For iRetryCount = 0 To retryCount - 1
            Try
                If SetOrAddActiveDoc() Then
                    oActiveDoc.ActiveLayout.ConfigName = Value
                    ReturnMessageIfError = "" ' No error
                    Exit For
                Else
                    LogDataNet.Logger.Warn("AutoCAD is not responding! Set_PlotterName: " & Value)
                    Return ""
                End If
            Catch ex As Exception
                ' Only the message of the latest failure is kept and returned, and it is logged
                ' only after the final attempt.
                ReturnMessageIfError = ex.Message
                If iRetryCount = retryCount - 1 Then
                    LogDataNet.Logger.Info(ex.Message & " " & Value)
                    Exit For
                Else
                    Threading.Thread.Sleep(msWaitBeforeEachRetry)
                    Continue For
                End If
            End Try
        Next
        Return ReturnMessageIfError
    End Function

    ''' <summary>
    ''' Refreshes device info and reapplies iPlotPaperUnits before reading the canonical media
    ''' names, so the list reflects the layout's current device.
    ''' </summary>
    Public ReadOnly Property GetMediaSizes() As Object()
        Get
            If SetOrAddActiveDoc() Then
                With oActiveDoc.ActiveLayout
                    .RefreshPlotDeviceInfo()
                    PlotPaperUnits = iPlotPaperUnits
                    Return .GetCanonicalMediaNames
                End With
            Else
                MessageBox.Show("AutoCAD is not responding!" & vbNewLine & "Please verify if AutoCAD is waiting for a user input, and then click the OK button to try again." & vbNewLine & "(Media Sizes)", "Attention! Error 08", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                LogDataNet.Logger.Info("AutoCAD is not responding! Error 08 GetMediaSizes")
                Return Nothing
            End If
        End Get
    End Property


    ''' <summary>
    ''' The setter has no retry; a rejected value is logged and the layout keeps its previous units.
    ''' </summary>
    Public Property PlotPaperUnits() As Integer
        Get
            Return oActiveDoc.ActiveLayout.PaperUnits
        End Get
        Set(ByVal value As Integer)
            Try
                oActiveDoc.ActiveLayout.PaperUnits = value
            Catch ex As Exception
                LogDataNet.Logger.Error(ex)
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Write-only; a failure to set centering is logged and otherwise ignored.
    ''' </summary>
    Public WriteOnly Property CenterPlot() As Boolean
        Set(ByVal value As Boolean)
            Try
                oActiveDoc.ActiveLayout.CenterPlot = value
            Catch ex As Exception
                LogDataNet.Logger.Error(ex, "CenterPlot")
            End Try
        End Set
    End Property

    Public Sub PlotOrigin(ByVal dXoffset As Double, ByVal dYoffset As Double)
        Try
            ' When the drawing's INSUNITS variable is 1, each offset is divided by 25.4, so 254
            ' becomes 10.
            If CInt(oActiveDoc.GetVariable("INSUNITS")) = 1 Then
                dXoffset = dXoffset / 25.4
                dYoffset = dYoffset / 25.4
            End If
            ' The origin is passed as a two-element Double array, x at index 0 and y at index 1,
            ' which is the point form the late-bound property takes.
            Dim dOrigin(1) As Double
            dOrigin(0) = dXoffset
            dOrigin(1) = dYoffset
            oActiveDoc.ActiveLayout.PlotOrigin = dOrigin
        Catch ex As Exception
            LogDataNet.Logger.Error(ex)
        End Try
    End Sub


    ''' <summary>
    ''' A parameterized property, so the retry count and delay can be given as indexes when
    ''' assigning.
    ''' </summary>
    Public Property PaperSize(Optional ByVal retryCount As Integer = 5, Optional ByVal msWaitBeforeEachRetry As Integer = 300) As String
        Get
            With oActiveDoc.ActiveLayout
                .RefreshPlotDeviceInfo()
                ' Reading the paper size also writes iPlotPaperUnits to the layout, like
                ' GetMediaSizes.
                PlotPaperUnits = iPlotPaperUnits
                Return .CanonicalMediaName
            End With
        End Get
        Set(ByVal value As String)
            ' The inner Try retries the media name assignment. The outer Try catches failures in
            ' reaching ActiveLayout at all, which are logged as AutoCAD not responding.
            Try
                With oActiveDoc.ActiveLayout
                    For iRetryCount = 0 To retryCount - 1
                        Try 'Use try to overcome sometimes AutoCAD does not respond
                            .CanonicalMediaName = value
                            Exit For
                        Catch ex As Exception
                            If iRetryCount = retryCount - 1 Then
                                LogDataNet.Logger.Info(ex.Message & " " & Value)
                                Exit For
                            Else
                                Threading.Thread.Sleep(msWaitBeforeEachRetry)
                                Continue For
                            End If
                        End Try
                    Next
                End With
            Catch ex As Exception
                LogDataNet.Logger.Info("AutoCAD is not responding! Error 09PaperSize: " & Value)
            End Try
        End Set
    End Property



    ''' <summary>
    ''' Calls PlotActiveDocEffective up to 300 times, one second apart (about five minutes), while
    ''' the plot keeps being refused with the filtered error. DoEvents keeps the window responsive
    ''' between attempts.
    ''' </summary>
    Public Function PlotActiveDoc() As Boolean
        Try
            For i = 1 To 300
                System.Windows.Forms.Application.DoEvents()
                If PlotActiveDocEffective() = False Then
                    Threading.Thread.Sleep(1000)
                Else
                    Return True
                End If
            Next
            Return False
        Catch ex As Exception
            LogDataNet.Logger.Info("PlotActiveDoc: " & ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Up to 5 attempts, 200 ms apart. Returns True on the first accepted value and False after
    ''' five failures.
    ''' </summary>
    Public Function Set_NumberOfCopies(ByVal iNumberOfCopies As Integer) As Boolean
        For i = 1 To 5
            Try 'Use try to overcome sometimes AutoCAD does not respond
                oActiveDoc.Plot.NumberOfCopies = iNumberOfCopies
                Return True
            Catch ex As Exception
                LogDataNet.Logger.Info("Set_NumberOfCopies: " & ex.ToString)
                clsUtil.ResponsiveSleep(200)
                Continue For
            End Try
        Next
        Return False
    End Function

    ''' <summary>
    ''' Returns False only for the one COM error number in the When filter. Any other exception
    ''' passes through to the caller's Try, and True means PlotToDevice returned without throwing.
    ''' </summary>
    Private Function PlotActiveDocEffective() As Boolean
        Try 'Use try to overcome sometimes AutoCAD does not respond
            oActiveDoc.Plot.PlotToDevice()
            Return True
        Catch ex As Exception When Err.Number = -2147467259
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Builds the output name from the spool folder, the drawing name without extension and,
    ''' optionally, "-" plus the layout name. For example, drawing "A1.dwg", layout "Layout1" and
    ''' plotter "DWG To PDF.pc3" give "A1-Layout1.pdf" in that folder.
    ''' </summary>
    Public Function PlotToFileActiveDoc(ByVal sSpoolPath As String, ByVal bExport_Include_layout_name As Boolean, Optional sSelectedPlotter As String = "") As Boolean
        Try
            System.Windows.Forms.Application.DoEvents()

            If IO.Directory.Exists(clsUtil.Path_FixTrailingSeparator(sSpoolPath)) = False Then
                IO.Directory.CreateDirectory(clsUtil.Path_FixTrailingSeparator(sSpoolPath))
            End If

            Dim sTmp As String
            ' For a .pc3 plotter, ".pdf" is appended only when the plotter name contains "PDF";
            ' otherwise no extension is added. Any other plotter gets ".plt".
            If sSelectedPlotter.EndsWith(".pc3") Then
                If bExport_Include_layout_name Then
                    sTmp = clsUtil.Path_FixTrailingSeparator(sSpoolPath) & IO.Path.GetFileNameWithoutExtension(CStr(oActiveDoc.Name)) & "-" & oActiveDoc.ActiveLayout.Name
                Else
                    sTmp = clsUtil.Path_FixTrailingSeparator(sSpoolPath) & IO.Path.GetFileNameWithoutExtension(CStr(oActiveDoc.Name))
                End If
                If sSelectedPlotter.Contains("PDF") Then
                    sTmp &= ".pdf"
                End If
            Else
                If bExport_Include_layout_name Then
                    sTmp = clsUtil.Path_FixTrailingSeparator(sSpoolPath) & IO.Path.GetFileNameWithoutExtension(CStr(oActiveDoc.Name)) & "-" & oActiveDoc.ActiveLayout.Name & ".plt"
                Else
                    sTmp = clsUtil.Path_FixTrailingSeparator(sSpoolPath) & IO.Path.GetFileNameWithoutExtension(CStr(oActiveDoc.Name)) & ".plt"
                End If
            End If

            ' Same 300 attempts, one second apart, as PlotActiveDoc.
            For i = 1 To 300
                If PlotToFileActiveDocEffective(sTmp, sSelectedPlotter) = False Then
                    Threading.Thread.Sleep(1000)
                Else
                    Return True
                End If
            Next
            Return False
        Catch ex As Exception
            LogDataNet.Logger.Info("PlotToFileActiveDoc: " & ex.ToString)
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Same filter as PlotActiveDocEffective: only the one error number gives False, and other
    ''' exceptions reach the caller.
    ''' </summary>
    Private Function PlotToFileActiveDocEffective(ByVal sPlotFileName As String, Optional ByVal sPC3File As String = "") As Boolean
        Try
            oActiveDoc.Plot.PlotToFile(sPlotFileName)
            Return True
        Catch ex As Exception When Err.Number = -2147467259
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The spool path is joined without a separator fix, so callers must pass it with a trailing
    ''' separator. Exceptions are not caught here.
    ''' </summary>
    Public Sub PlotToOtherFormatActiveDoc(ByVal sSpoolPath As String)
        System.Windows.Forms.Application.DoEvents()
        If IO.Directory.Exists(sSpoolPath) = False Then
            IO.Directory.CreateDirectory(sSpoolPath)
        End If

        ' All dots are removed from the combined name, so "A.1.dwg" with layout "Lay.out" becomes
        ' "A1_Layout", with no extension.
        Dim sTmp As String = sSpoolPath & (IO.Path.GetFileNameWithoutExtension(oActiveDoc.Name) & "_" & oActiveDoc.ActiveLayout.Name).Replace(".", "")

        oActiveDoc.Plot.NumberOfCopies = 1

        ' After 300 refused attempts the Sub simply returns; no result is reported.
        For i = 1 To 300
            If PlotToFileActiveDocEffective(sTmp, "") = True Then
                Exit For
            Else
                Threading.Thread.Sleep(1000)
            End If
        Next
    End Sub


    ''' <summary>
    ''' Up to 11 attempts. After a failed attempt it pauses 100 ms times the attempt number, so 100,
    ''' 200 and so on up to 1100 ms.
    ''' </summary>
    Public Function Export(ByVal sPathConvertedFile As String, ByVal sSelectedPlotter As String, Optional ByRef sReturnMessage As String = "") As Boolean

        For i1 = 1 To 11

            Try
                Dim oSS As Object = oActiveDoc.SelectionSets
                ' Adding a selection set whose name already exists in the collection raises an
                ' error, so a leftover "MySelSet" is deleted first. The loop stops after one match
                ' since names are unique.
                For Each objTmp In oSS
                    If objTmp.Name = "MySelSet" Then
                        oSS.Item("MySelSet").Delete()
                        Exit For
                    End If
                Next
                Dim oSSet = oSS.Add("MySelSet")

                Dim iCount As Integer
                Dim oSSet2 = CreateSSet(False, "oSset", 5, iCount)
                ' An empty set returns False at once with a message and is not retried.
                If oSSet2.Count < 1 Then
                    sReturnMessage = "Layout is empty and cannot be processed!"
                    Return False
                End If

                ' BMP, SAT and WMF export oSSet2, while DXF and EPS export the newly added, empty
                ' oSSet. Every name except DXF ends with "," plus the layout name.
                If sSelectedPlotter = "DWG To BMP" Then
                    Dim sTmp As String
                    sTmp = sPathConvertedFile & IO.Path.GetFileNameWithoutExtension(oActiveDoc.Name) & "," & oActiveDoc.ActiveLayout.Name
                    oActiveDoc.Export(sTmp, "bmp", oSSet2)
                    Return True
                ElseIf sSelectedPlotter = "DWG To DXF" Then
                    Dim sTmp As String = sPathConvertedFile & IO.Path.GetFileNameWithoutExtension(oActiveDoc.Name)
                    oActiveDoc.Export(sTmp, "dxf", oSSet)
                    Return True
                ElseIf sSelectedPlotter = "DWG To EPS" Then
                    Dim sTmp As String
                    sTmp = sPathConvertedFile & IO.Path.GetFileNameWithoutExtension(oActiveDoc.Name) & "," & oActiveDoc.ActiveLayout.Name
                    oActiveDoc.Export(sTmp, "eps", oSSet)
                    Return True
                ElseIf sSelectedPlotter = "DWG To SAT" Then
                    Dim sTmp As String
                    sTmp = sPathConvertedFile & IO.Path.GetFileNameWithoutExtension(oActiveDoc.Name) & "," & oActiveDoc.ActiveLayout.Name
                    oActiveDoc.Export(sTmp, "sat", oSSet2)
                    Return True
                ElseIf sSelectedPlotter = "DWG To WMF" Then
                    Dim sTmp As String = sPathConvertedFile & IO.Path.GetFileNameWithoutExtension(oActiveDoc.Name) & "," & oActiveDoc.ActiveLayout.Name
                    oActiveDoc.Export(sTmp, "wmf", oSSet2)
                    Return True

                Else
                    ' An unrecognized plotter name returns False at once without setting
                    ' sReturnMessage.
                    Return False
                End If

            Catch ex As Exception
                clsUtil.ResponsiveSleep(100 * i1)
            End Try

        Next
        Return False
    End Function


    ''' <summary>
    ''' Reads the names of the plot style tables available to the active layout.
    ''' </summary>
    Public ReadOnly Property GetPlotStyleTable() As Object()
        Get
            oActiveDoc.ActiveLayout.RefreshPlotDeviceInfo() 'update the lists
            Return oActiveDoc.ActiveLayout.GetPlotStyleTableNames
        End Get
    End Property

    ''' <summary>
    ''' Returns a one-column table of page setup names. It reads the m_oActiveDoc field directly, so
    ''' when no document is set the table has its column but no rows.
    ''' </summary>
    Public Function Get_PlotConfigurations() As DataTable
        Dim oResultsTable As New DataTable
        oResultsTable.Columns.Add("Page Setup Name")

        If m_oActiveDoc Is Nothing = False Then
            For Each lay In m_oActiveDoc.PlotConfigurations
                oResultsTable.Rows.Add(lay.Name)
            Next
        End If

        Return oResultsTable
    End Function

    ''' <summary>
    ''' PSTYLEMODE 1 takes the color-dependent (.ctb) table and 0 the named (.stb) table. For
    ''' example, CTB "mono.ctb", STB "" and mode 0 skip both assignments and return the mismatch
    ''' message for mono.ctb. When both names are empty, "" is returned and the layout is unchanged.
    ''' </summary>
    Public Function SetPlotStyleTable(ByVal sCTB_PlotStyleTable As String, ByVal sSTB_PlotStyleTable As String) As String
        Try
            Dim PstyleModeVar As Integer = AcadPStyleModeVar

            ' When both names are given, the CTB is checked first, both for applying and for the
            ' mismatch message.
            If sCTB_PlotStyleTable.Length <> 0 AndAlso PstyleModeVar = 1 Then
                oActiveDoc.ActiveLayout.PlotWithPlotStyles = True
                oActiveDoc.ActiveLayout.StyleSheet = sCTB_PlotStyleTable
                Return ""
            ElseIf sSTB_PlotStyleTable.Length <> 0 AndAlso PstyleModeVar = 0 Then
                oActiveDoc.ActiveLayout.PlotWithPlotStyles = True
                oActiveDoc.ActiveLayout.StyleSheet = sSTB_PlotStyleTable
                Return ""
            ElseIf sCTB_PlotStyleTable.Length <> 0 Then
                Return "The selected Plot Style does not match the type of drawing! (" & sCTB_PlotStyleTable & ")"
            ElseIf sSTB_PlotStyleTable.Length <> 0 Then
                Return "The selected Plot Style does not match the type of drawing! (" & sSTB_PlotStyleTable & ")"
            Else
                Return ""
            End If

        Catch ex As Exception
            LogDataNet.Logger.Info("SetPlotStyleTable: " & ex.ToString)
            Return ex.ToString
        End Try
    End Function

    ''' <summary>
    ''' Returns 0 when the variable cannot be read, which SetPlotStyleTable then treats as the
    ''' named-style (STB) mode.
    ''' </summary>
    Public ReadOnly Property AcadPStyleModeVar() As Integer
        Get
            Try
                Return oActiveDoc.GetVariable("PSTYLEMODE")
            Catch ex As Exception
                LogDataNet.Logger.Info("AutoCAD is not responding! Error 10 AcadPStyleModeVar")
                Return 0
            End Try
        End Get
    End Property

End Class
