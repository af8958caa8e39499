'================================================
'* Bind AutoCAD ActiveX late binding for excel
'* Bind AutoCAD ActiveX late binding for vb6
'* Bind AutoCAD ActiveX late binding for vb.net
'* Bind AutoCAD ActiveX late binding for vba
'* Bind AutoCAD ActiveX late binding for wsf
'================================================

Imports System.Windows.Forms
Partial Public Class ClsAcadLateBind
    ''' <summary>
    ''' Holds the application and document as plain Object so that every member is resolved at run
    ''' time. No type library for any one release is needed.
    ''' </summary>
    Protected m_oAcadApp As Object
    Protected m_oActiveDoc As Object

    ''' <summary>
    ''' Handlers run on the thread that is trying to connect, between attempts.
    ''' </summary>
    Public Event clsAcadLateBind_ClassMessage As clsAcadLateBind_ClassMessageEventHandler

    ''' <summary>
    ''' These are plain integers because late binding gives no access to the application's enums.
    ''' Each value must equal the enum value the application expects. Values repeat across groups
    ''' (acActiveViewport and acPaperSpace are both 0), so a constant from one group must not stand
    ''' in for another.
    ''' </summary>
    Public Const acActiveViewport As Integer = &H0
    Public Const acAllViewports As Integer = &H1
    Public Const acPaperSpace As Integer = &H0
    Public Const acModelSpace As Integer = &H1

    ' -----  DisplayOrExtentsEnum  -----
    Public Const acDisplay As Integer = 0
    ''' <summary>
    ''' Passed where the application expects its DisplayOrExtents value. Only the numbers matter to
    ''' the application.
    ''' </summary>
    Public Const acExtents As Integer = 1
    Public Const acLimits As Integer = 2
    Public Const acView As Integer = 3
    Public Const acWindow As Integer = 4
    Public Const acLayout As Integer = 5
    Public Const acScaleToFit As Integer = 0
    Protected Shared ReadOnly conPi As Double = 4 * Math.Atan(1)

    ' The enums clsBatch passes, with the values of the constants above.
    Public Enum AcActiveSpace
        acPaperSpace = ClsAcadLateBind.acPaperSpace
        acModelSpace = ClsAcadLateBind.acModelSpace
    End Enum
    Public Enum AcPlotType
        acLimits = ClsAcadLateBind.acLimits
        acLayout = ClsAcadLateBind.acLayout
    End Enum
    ' 0 degrees is portrait and 90 degrees landscape, as ClsAcadPlotLateBind's ac0degrees and ac90degrees.
    Public Enum AcPlotRotation
        acPlotPortrait = 0
        acPlotLandscape = 1
    End Enum

    ' -----  SelectionSetType -----
    Private Const acSelectionSetAll As Integer = 5              'All the objects on the screen
    ''' <summary>
    ''' Window selection is 0 and select-all is 5. These values are not sequential.
    ''' </summary>
    Private Const acSelectionSetWindow As Integer = 0           'Window selection

    ' -----  AcInsertUnits 
    Private Const acInsertUnitsAngstroms As Integer = 11        '(long) Angstroms  
    Private Const acInsertUnitsAstronomicalUnits As Integer = 18 '(long) Astronomical Units  
    Private Const acInsertUnitsCentimeters As Integer = 5       '(long) Centimeters  
    Private Const acInsertUnitsDecameters As Integer = 15       '(long) Decameters  
    Private Const acInsertUnitsDecimeters As Integer = 14       '(long) Decimeters  
    Private Const acInsertUnitsFeet As Integer = 2              '(long) Feet  
    Private Const acInsertUnitsGigameters As Integer = 17       '(long) Gigameters  
    Private Const acInsertUnitsHectometers As Integer = 16      '(long) Hectometers  
    Private Const acInsertUnitsInches As Integer = 1            '(long) Inches  
    Private Const acInsertUnitsKilometers As Integer = 7        '(long) Kilometers  
    Private Const acInsertUnitsLightYears As Integer = 19       '(long) Light Years  
    Private Const acInsertUnitsMeters As Integer = 6            '(long) Meters  
    Private Const acInsertUnitsMicroinches As Integer = 8       '(long) Microinches  
    Private Const acInsertUnitsMicrons As Integer = 13          '(long) Microns   micrometers
    Private Const acInsertUnitsMiles As Integer = 3             '(long) Miles  
    Private Const acInsertUnitsMillimeters As Integer = 4      '(long) Millimeters  
    Private Const acInsertUnitsMils As Integer = 9              '(long) Mils  
    Private Const acInsertUnitsNanometers As Integer = 12       '(long) Nanometers  
    Private Const acInsertUnitsParsecs As Integer = 20          '(long) Parsecs  
    Private Const acInsertUnitsUnitless As Integer = 0          '(long) Unitless  
    Private Const acInsertUnitsYards As Integer = 10            '(long) Yards  

    ' -----  AcColor 
    Private Const acByBlock As Integer = 0
    Private Const acByLayer As Integer = 256
    Private Const acWhite As Integer = 7

    ' -----  AcSaveAsType 
    Public Const acUnknown As Integer = -1    'Unknown format
    Public Const acR12_dxf As Integer = 1    'R12/LT2 DXF format
    Public Const acR13_dwg As Integer = 4    'R13/LT95 DWG format
    Public Const acR13_dxf As Integer = 5    'R13/LT95 DXF format
    Public Const acR14_dwg As Integer = 8    'R14/LT97/LT98 DWG format
    Public Const acR14_dxf As Integer = 9    'R14/LT97/LT98 DXF format
    Public Const acR15_dwg As Integer = 12    'R15/LT2000 DWG format
    ''' <summary>
    ''' Aliases share a value: ac2000_dwg and acR15_dwg are both 12, and ac2004_dwg and acR18_dwg
    ''' are both 24.
    ''' </summary>
    Public Const ac2000_dwg As Integer = 12    'AutoCAD 2000 DWG format
    Public Const ac2000_dxf As Integer = 13    'AutoCAD 2000 DXF format
    Public Const acR15_dxf As Integer = 13    'R15/LT2000 DXF format
    Public Const ac2000_Template As Integer = 14    'AutoCAD 2000 Template format
    Public Const acR15_Template As Integer = 14    'R15/LT2000 Template format
    Public Const acR18_dwg As Integer = 24    'R18/LT2004 DWG format
    Public Const ac2004_dwg As Integer = 24    'AutoCAD 2004 DWG format
    Public Const acR18_dxf As Integer = 25    'R18/LT2004 DXF format
    Public Const ac2004_dxf As Integer = 25    'AutoCAD 2004 DXF format
    Public Const ac2004_Template As Integer = 26    'AutoCAD 2004 Template format
    Public Const acR18_Template As Integer = 26    'R18/LT2004 Template format
    Public Const ac2007_dwg As Integer = 36    'AutoCAD 2007 DWG format
    Public Const ac2007_dxf As Integer = 37    'AutoCAD 2007 DXF format
    Public Const ac2007_Template As Integer = 38    ' AutoCAD 2007 Template format
    Public Const ac2010_dwg As Integer = 48    'AutoCAD 2010 DWG format
    Public Const ac2010_dxf As Integer = 49    'AutoCAD 2010 DXF format
    Public Const ac2013_dwg As Integer = 60    'AutoCAD 2013 DWG format
    Public Const ac2013_dxf As Integer = 61    'AutoCAD 2013 DXF format
    Public Const ac2018_dwg As Integer = 64    'AutoCAD 2018 DWG format
    ''' <summary>
    ''' acNative has the same value, 64, as ac2018_dwg. Code comparing against either name cannot
    ''' tell the two apart.
    ''' </summary>
    Public Const acNative As Integer = 64    'current working format if used with Application.Preferences.Files.SaveAsType
    Public Const ac2018_dxf As Integer = 65    'AutoCAD 2018 DXF format

    ''' <summary>
    ''' Setting this replaces the attached application for every later late-bound call made through
    ''' this class.
    ''' </summary>
    Public Property oAcadApp As Object
        Get
            Return m_oAcadApp

        End Get
        Set(ByVal value As Object)
            m_oAcadApp = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the same object as oActiveDoc, since both read m_oActiveDoc.
    ''' </summary>
    Public ReadOnly Property ThisDrawing() As Object
        Get
            Return m_oActiveDoc
        End Get
    End Property

    Public ReadOnly Property oActiveDoc() As Object
        Get
            Return m_oActiveDoc
        End Get
    End Property

    ''' <summary>
    ''' Attaches only to an instance that is already running and never starts one. Years not listed,
    ''' such as 2014, return False without any attempt.
    ''' </summary>
    Public Function GetAutoCAD(iYearVersion As Integer, Optional ByRef AcVisiblity As Boolean = True) As Boolean

        Select Case iYearVersion
            Case 2025
                GetAutoCAD = GetAutoCAD2025(AcVisiblity)
            Case 2024
                GetAutoCAD = GetAutoCAD2024(AcVisiblity)
            Case 2023
                GetAutoCAD = GetAutoCAD2023(AcVisiblity)
            Case 2022
                GetAutoCAD = GetAutoCAD2022(AcVisiblity)
            Case 2021
                GetAutoCAD = GetAutoCAD2021(AcVisiblity)
            Case 2020
                GetAutoCAD = GetAutoCAD2020(AcVisiblity)
            Case 2019
                GetAutoCAD = GetAutoCAD2019(AcVisiblity)
            Case 2018
                GetAutoCAD = GetAutoCAD2018(AcVisiblity)
            Case 2017
                GetAutoCAD = GetAutoCAD2017(AcVisiblity)
            Case 2016
                GetAutoCAD = GetAutoCAD2016(AcVisiblity)
            Case 2015
                GetAutoCAD = GetAutoCAD2015(AcVisiblity)
            Case 2010
                GetAutoCAD = GetAutoCAD2010(AcVisiblity)
            Case 2009
                GetAutoCAD = GetAutoCAD2009(AcVisiblity)
            Case 2006
                GetAutoCAD = GetAutoCAD2006(AcVisiblity)
            Case Else
                GetAutoCAD = False
        End Select

    End Function

    ''' <summary>
    ''' Only 2006 to 2021 are mapped here. A request for 2022 to 2025 falls to Case Else and returns
    ''' False without trying. CreateAutoCADRetry covers those years.
    ''' </summary>
    Public Function CreateAutoCADOUT(iYearVersion As Integer, Optional ByRef AcVisiblity As Boolean = True) As Boolean

        Select Case iYearVersion
            Case 2021
                CreateAutoCADOUT = CreateAutoCAD2021(AcVisiblity)
            Case 2020
                CreateAutoCADOUT = CreateAutoCAD2020(AcVisiblity)
            Case 2019
                CreateAutoCADOUT = CreateAutoCAD2019(AcVisiblity)
            Case 2018
                CreateAutoCADOUT = CreateAutoCAD2018(AcVisiblity)
            Case 2017
                CreateAutoCADOUT = CreateAutoCAD2017(AcVisiblity)
            Case 2016
                CreateAutoCADOUT = CreateAutoCAD2016(AcVisiblity)
            Case 2015
                CreateAutoCADOUT = CreateAutoCAD2015(AcVisiblity)
            Case 2014
                CreateAutoCADOUT = CreateAutoCAD2014(AcVisiblity)
            Case 2010
                CreateAutoCADOUT = CreateAutoCAD2010(AcVisiblity)
            Case 2009
                CreateAutoCADOUT = CreateAutoCAD2009(AcVisiblity)
            Case 2006
                CreateAutoCADOUT = CreateAutoCAD2006(AcVisiblity)
            Case Else
                CreateAutoCADOUT = False
        End Select

    End Function

    ''' <summary>
    ''' A version function that returns False ends the loop at once without a retry, because each
    ''' one catches its own exceptions. Only an exception escaping the Select reaches the Catch.
    ''' With retryCount 0 or less the body never runs and the result is False. There is no wait
    ''' after the final attempt, so the defaults give at most 4 waits of 300 ms, or 1200 ms in
    ''' total.
    ''' </summary>
    Public Function CreateAutoCADRetry(iYearVersion As Integer, Optional ByRef AcVisiblity As Boolean = True, Optional retryCount As Integer = 5, Optional msWaitBeforeEachRetry As Integer = 300) As Boolean

        ' Each pass runs the same version selection again. Years without a CreateAutoCAD function
        ' return False on the first pass.
        For i As Integer = 0 To retryCount - 1
            Try

                Select Case iYearVersion
                    Case 2025
                        CreateAutoCADRetry = CreateAutoCAD2025(AcVisiblity)
                    Case 2024
                        CreateAutoCADRetry = CreateAutoCAD2024(AcVisiblity)
                    Case 2023
                        CreateAutoCADRetry = CreateAutoCAD2023(AcVisiblity)
                    Case 2022
                        CreateAutoCADRetry = CreateAutoCAD2022(AcVisiblity)
                    Case 2021
                        CreateAutoCADRetry = CreateAutoCAD2021(AcVisiblity)
                    Case 2020
                        CreateAutoCADRetry = CreateAutoCAD2020(AcVisiblity)
                    Case 2019
                        CreateAutoCADRetry = CreateAutoCAD2019(AcVisiblity)
                    Case 2018
                        CreateAutoCADRetry = CreateAutoCAD2018(AcVisiblity)
                    Case 2017
                        CreateAutoCADRetry = CreateAutoCAD2017(AcVisiblity)
                    Case 2016
                        CreateAutoCADRetry = CreateAutoCAD2016(AcVisiblity)
                    Case 2015
                        CreateAutoCADRetry = CreateAutoCAD2015(AcVisiblity)
                    Case 2014
                        CreateAutoCADRetry = CreateAutoCAD2014(AcVisiblity)
                    Case 2010
                        CreateAutoCADRetry = CreateAutoCAD2010(AcVisiblity)
                    Case 2009
                        CreateAutoCADRetry = CreateAutoCAD2009(AcVisiblity)
                    Case 2006
                        CreateAutoCADRetry = CreateAutoCAD2006(AcVisiblity)
                    Case Else
                        CreateAutoCADRetry = False
                End Select
                Exit Function
            Catch ex As System.Exception
                If i = retryCount - 1 Then
                    Exit For
                Else
                    ' Blocks the calling thread for the full wait, unlike the pause used in the
                    ' GetAutoCAD loops.
                    Threading.Thread.Sleep(msWaitBeforeEachRetry)
                End If
            End Try
        Next

        CreateAutoCADRetry = False

    End Function

    Public Function CreateAutoCAD2025(Optional ByRef AcVisiblity As Boolean = True) As Boolean
        Try

            m_oAcadApp = CreateObject("AutoCAD.Application.25.1")
            ' Visible is set before and after a one-second pause. Every successful call therefore
            ' blocks for at least 1000 ms.
            m_oAcadApp.Visible = AcVisiblity
            Threading.Thread.Sleep(1000)
            m_oAcadApp.Visible = AcVisiblity

            CreateAutoCAD2025 = True
        Catch ex As Exception
            ' Any failure, from CreateObject or from the Visible calls, is reported only as False.
            ' The exception does not reach the caller, so CreateAutoCADRetry's Catch does not see
            ' it.
            CreateAutoCAD2025 = False
        End Try
    End Function

    Public Function CreateAutoCAD2024(Optional ByRef AcVisiblity As Boolean = True) As Boolean
        Try

            m_oAcadApp = CreateObject("AutoCAD.Application.25.0")
            m_oAcadApp.Visible = AcVisiblity
            Threading.Thread.Sleep(1000)
            m_oAcadApp.Visible = AcVisiblity

            CreateAutoCAD2024 = True
        Catch ex As Exception
            CreateAutoCAD2024 = False
        End Try
    End Function

    Public Function CreateAutoCAD2023(Optional ByRef AcVisiblity As Boolean = True) As Boolean
        Try

            m_oAcadApp = CreateObject("AutoCAD.Application.24.2")
            m_oAcadApp.Visible = AcVisiblity
            Threading.Thread.Sleep(1000)
            m_oAcadApp.Visible = AcVisiblity

            CreateAutoCAD2023 = True
        Catch ex As Exception
            CreateAutoCAD2023 = False
        End Try
    End Function

    Public Function CreateAutoCAD2022(Optional ByRef AcVisiblity As Boolean = True) As Boolean
        Try

            m_oAcadApp = CreateObject("AutoCAD.Application.24.1")
            m_oAcadApp.Visible = AcVisiblity
            Threading.Thread.Sleep(1000)
            m_oAcadApp.Visible = AcVisiblity

            CreateAutoCAD2022 = True
        Catch ex As Exception
            CreateAutoCAD2022 = False
        End Try
    End Function

    Public Function CreateAutoCAD2021(Optional ByRef AcVisiblity As Boolean = True) As Boolean
        Try

            m_oAcadApp = CreateObject("AutoCAD.Application.24")
            m_oAcadApp.Visible = AcVisiblity
            Threading.Thread.Sleep(1000)
            m_oAcadApp.Visible = AcVisiblity

            CreateAutoCAD2021 = True
        Catch ex As Exception
            CreateAutoCAD2021 = False
        End Try
    End Function

    Public Function CreateAutoCAD2020(Optional ByRef AcVisiblity As Boolean = True) As Boolean
        Try

            m_oAcadApp = CreateObject("AutoCAD.Application.23.1")
            m_oAcadApp.Visible = AcVisiblity
            Threading.Thread.Sleep(1000)
            m_oAcadApp.Visible = AcVisiblity

            CreateAutoCAD2020 = True
        Catch ex As Exception
            CreateAutoCAD2020 = False
        End Try
    End Function
    Public Function CreateAutoCAD2019(Optional ByRef AcVisiblity As Boolean = True) As Boolean
        Try

            m_oAcadApp = CreateObject("AutoCAD.Application.23")
            m_oAcadApp.Visible = AcVisiblity
            Threading.Thread.Sleep(1000)
            m_oAcadApp.Visible = AcVisiblity

            CreateAutoCAD2019 = True
        Catch ex As Exception
            CreateAutoCAD2019 = False
        End Try
    End Function

    Public Function CreateAutoCAD2018(Optional ByRef AcVisiblity As Boolean = True) As Boolean
        Try

            m_oAcadApp = CreateObject("AutoCAD.Application.22")
            m_oAcadApp.Visible = AcVisiblity
            Threading.Thread.Sleep(1000)
            m_oAcadApp.Visible = AcVisiblity

            CreateAutoCAD2018 = True
        Catch ex As Exception
            CreateAutoCAD2018 = False
        End Try
    End Function

    Public Function CreateAutoCAD2017(Optional ByRef AcVisiblity As Boolean = True) As Boolean
        Try

            m_oAcadApp = CreateObject("AutoCAD.Application.21")
            m_oAcadApp.Visible = AcVisiblity
            Threading.Thread.Sleep(1000)
            m_oAcadApp.Visible = AcVisiblity

            CreateAutoCAD2017 = True
        Catch ex As Exception
            CreateAutoCAD2017 = False
        End Try
    End Function

    Public Function CreateAutoCAD2016(Optional ByRef AcVisiblity As Boolean = True) As Boolean
        Try

            m_oAcadApp = CreateObject("AutoCAD.Application.20.1")
            m_oAcadApp.Visible = AcVisiblity
            Threading.Thread.Sleep(1000)
            m_oAcadApp.Visible = AcVisiblity

            CreateAutoCAD2016 = True
        Catch ex As Exception
            CreateAutoCAD2016 = False
        End Try
    End Function
    Public Function CreateAutoCAD2015(Optional ByRef AcVisiblity As Boolean = True) As Boolean
        Try

            m_oAcadApp = CreateObject("AutoCAD.Application.20")
            m_oAcadApp.Visible = AcVisiblity
            Threading.Thread.Sleep(1000)
            m_oAcadApp.Visible = AcVisiblity

            CreateAutoCAD2015 = True
        Catch ex As Exception
            CreateAutoCAD2015 = False
        End Try
    End Function
    Public Function CreateAutoCAD2014(Optional ByRef AcVisiblity As Boolean = True) As Boolean
        Try

            m_oAcadApp = CreateObject("AutoCAD.Application.19.1")
            m_oAcadApp.Visible = AcVisiblity
            Threading.Thread.Sleep(1000)
            m_oAcadApp.Visible = AcVisiblity

            CreateAutoCAD2014 = True
        Catch ex As Exception
            CreateAutoCAD2014 = False
        End Try
    End Function

    Private Function GetAutoCAD2025(Optional ByRef AcVisiblity As Boolean = True) As Boolean

        Dim AcadMaxLoop As Integer
        AcadMaxLoop = 10
        Dim getAcad As Integer

        ' Stops at the first successful attach. A failure at any step inside the Try counts as one
        ' used attempt.
        For getAcad = 1 To AcadMaxLoop
            Try

                ' IsProcessRunning is called separately for the log and for the test. The logged
                ' count can therefore differ from the one the branch uses.
                LogDataNet.Logger.Info("IsProcessRunning(""acad""): " & IsProcessRunning("acad").ToString, "", 0)
                ' When no acad process is counted, the method returns False at once. It does not
                ' start the application and does not retry. Creating a new instance is left to the
                ' CreateAutoCAD functions.
                If IsProcessRunning("acad") > 0 Then
                    LogDataNet.Logger.Info("BEFORE GetObject(, ""AutoCAD.Application.25.1"")", "", 0)
                    ' GetObject with an empty first argument attaches to an instance that is
                    ' already registered as running. It throws if none is registered, and that
                    ' throw is what drives the retry loop below.
                    m_oAcadApp = GetObject(, "AutoCAD.Application.24.1")
                    LogDataNet.Logger.Info("AFTER GetObject(, ""AutoCAD.Application.25.1"")", "", 0)
                    ' If Visible throws, the attempt counts as failed even though m_oAcadApp is
                    ' already assigned.
                    m_oAcadApp.Visible = AcVisiblity
                    Exit For
                Else
                    Return False
                End If
            Catch ex As Exception
                ' Raised once per failed attempt, for example "Attempts to connect to AutoCAD:
                ' 3/10". RaiseEvent runs the handlers before the pause starts.
                RaiseEvent clsAcadLateBind_ClassMessage("Attempts to connect to AutoCAD: " & getAcad.ToString & "/" & AcadMaxLoop.ToString)
                ' A 5000 ms pause follows every failure, including the tenth. Ten failures
                ' therefore cost about 50 seconds.
                clsUtil.ResponsiveSleep(5000)
            End Try
        Next
        ' If no attempt attached, the function ends without a Return. Its Boolean result is then
        ' False by default.
        If Not m_oAcadApp Is Nothing Then
            ' A different release that is already running can be attached by GetObject. It is
            ' accepted only if "2025" appears somewhere in its caption. On a mismatch the result
            ' is False, but m_oAcadApp still holds that instance.
            If m_oAcadApp.caption.ToString.Contains("2025") Then
                Return True
            Else
                Return False
            End If
        End If
    End Function

    Private Function GetAutoCAD2024(Optional ByRef AcVisiblity As Boolean = True) As Boolean

        Dim AcadMaxLoop As Integer
        AcadMaxLoop = 10
        Dim getAcad As Integer

        For getAcad = 1 To AcadMaxLoop
            Try

                LogDataNet.Logger.Info("IsProcessRunning(""acad""): " & IsProcessRunning("acad").ToString, "", 0)
                If IsProcessRunning("acad") > 0 Then
                    LogDataNet.Logger.Info("BEFORE GetObject(, ""AutoCAD.Application.25.0"")", "", 0)
                    m_oAcadApp = GetObject(, "AutoCAD.Application.25.0")
                    LogDataNet.Logger.Info("AFTER GetObject(, ""AutoCAD.Application.25.0"")", "", 0)
                    m_oAcadApp.Visible = AcVisiblity
                    Exit For
                Else
                    Return False
                End If
            Catch ex As Exception
                RaiseEvent clsAcadLateBind_ClassMessage("Attempts to connect to AutoCAD: " & getAcad.ToString & "/" & AcadMaxLoop.ToString)
                clsUtil.ResponsiveSleep(5000)
            End Try
        Next
        If Not m_oAcadApp Is Nothing Then
            If m_oAcadApp.caption.ToString.Contains("2024") Then
                Return True
            Else
                Return False
            End If
        End If
    End Function

    Private Function GetAutoCAD2023(Optional ByRef AcVisiblity As Boolean = True) As Boolean

        Dim AcadMaxLoop As Integer
        AcadMaxLoop = 10
        Dim getAcad As Integer

        For getAcad = 1 To AcadMaxLoop
            Try

                LogDataNet.Logger.Info("IsProcessRunning(""acad""): " & IsProcessRunning("acad").ToString, "", 0)
                If IsProcessRunning("acad") > 0 Then
                    LogDataNet.Logger.Info("BEFORE GetObject(, ""AutoCAD.Application.24.2"")", "", 0)
                    m_oAcadApp = GetObject(, "AutoCAD.Application.24.1")
                    LogDataNet.Logger.Info("AFTER GetObject(, ""AutoCAD.Application.24.2"")", "", 0)
                    m_oAcadApp.Visible = AcVisiblity
                    Exit For
                Else
                    Return False
                End If
            Catch ex As Exception
                RaiseEvent clsAcadLateBind_ClassMessage("Attempts to connect to AutoCAD: " & getAcad.ToString & "/" & AcadMaxLoop.ToString)
                clsUtil.ResponsiveSleep(5000)
            End Try
        Next
        If Not m_oAcadApp Is Nothing Then
            If m_oAcadApp.caption.ToString.Contains("2023") Then
                Return True
            Else
                Return False
            End If
        End If
    End Function

End Class
