Option Strict Off
Option Explicit On

Imports System.Threading
Imports LogDataNet

Partial Public Class ClsAcadLateBind

#Region "2022"
    Private Function GetAutoCAD2022(Optional ByRef AcVisiblity As Boolean = True) As Boolean
        ' The limit is 10 and the loop starts at 2, so there are nine attempts in all. The
        ' progress message counts them as 2/10 up to 10/10.
        Dim iAttempts As Integer = 10

        For nLoop As Integer = 2 To iAttempts
            Try
                LogDataNet.Logger.Info("IsProcessRunning(""acad""): " & IsProcessRunning("acad").ToString(), "", 0)
                ' With no acad process running this returns False at once, without retrying or
                ' waiting.
                If IsProcessRunning("acad") > 0 Then
                    LogDataNet.Logger.Info("BEFORE GetObject(, ""AutoCAD.Application.24.1"")", "", 0)
                    m_oAcadApp = GetObject(, "AutoCAD.Application.24.1")
                    LogDataNet.Logger.Info("AFTER GetObject(, ""AutoCAD.Application.24.1"")", "", 0)
                    m_oAcadApp.Visible = AcVisiblity
                Else
                    Return False
                End If
                ' A successful attach leaves the loop here. The caption check below still decides
                ' the result.
                Exit For

            Catch ex As Exception
                ' The message is raised on every failed attempt, before the pause. With the 5000
                ' passed below, nine failures take about 45 seconds.
                RaiseEvent clsAcadLateBind_ClassMessage("Attempts to connect to AutoCAD: " & nLoop.ToString & "/" & iAttempts.ToString)

                clsUtil.ResponsiveSleep(5000)

                Continue For
            End Try
        Next nLoop

        ' Success needs both a connected object and a caption naming 2022. m_oAcadApp is not
        ' cleared before the loop, so after nine failed attempts this test sees whatever object an
        ' earlier call left there.
        If Not m_oAcadApp Is Nothing AndAlso m_oAcadApp.caption.ToString.Contains("2022") Then
            Return True

        Else
            ' Assigning Nothing to a Boolean result gives False.
            GetAutoCAD2022 = Nothing
        End If

    End Function
#End Region

#Region "2021"
    Private Function GetAutoCAD2021(Optional ByRef AcVisiblity As Boolean = True) As Boolean
        Dim iAttempts As Integer = 10

        For nLoop As Integer = 2 To iAttempts
            Try
                LogDataNet.Logger.Info("IsProcessRunning(""acad""): " & IsProcessRunning("acad").ToString(), "", 0)
                If IsProcessRunning("acad") > 0 Then
                    LogDataNet.Logger.Info("BEFORE GetObject(, ""AutoCAD.Application.24"")", "", 0)
                    m_oAcadApp = GetObject(, "AutoCAD.Application.24")
                    LogDataNet.Logger.Info("AFTER GetObject(, ""AutoCAD.Application.24"")", "", 0)
                    m_oAcadApp.Visible = AcVisiblity
                Else
                    Return False
                End If
                Exit For

            Catch ex As Exception
                RaiseEvent clsAcadLateBind_ClassMessage("Attempts to connect to AutoCAD: " & nLoop.ToString & "/" & iAttempts.ToString)

                clsUtil.ResponsiveSleep(5000)

                Continue For
            End Try
        Next nLoop

        ' Success needs both a connected object and a caption naming 2021.
        If Not m_oAcadApp Is Nothing AndAlso m_oAcadApp.caption.ToString.Contains("2021") Then
            Return True

        Else
            GetAutoCAD2021 = Nothing
        End If

    End Function
#End Region

#Region "2020"
    Private Function GetAutoCAD2020(Optional ByRef AcVisiblity As Boolean = True) As Boolean


    End Function
#End Region

#Region "2019"
    Private Function GetAutoCAD2019(Optional ByRef AcVisiblity As Boolean = True) As Boolean

    End Function
#End Region

#Region "2018"
    Private Function GetAutoCAD2018(Optional ByRef AcVisiblity As Boolean = True) As Boolean
        Dim iAttemts As Integer = 10

        Try
            ' The process check happens only once, before the first try. The retries in the Catch
            ' block run without checking again.
            If IsProcessRunning("acad") > 0 Then
                m_oAcadApp = GetObject(, "AutoCAD.Application.22")
                m_oAcadApp.Visible = AcVisiblity
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            ' Retries run from 2 to 10, so counting the first try there are ten attempts. Any
            ' success returns True at once, without the caption check.
            For i = 2 To iAttemts
                Try
                    m_oAcadApp = GetObject(, "AutoCAD.Application.22")
                    m_oAcadApp.Visible = AcVisiblity

                    Return True

                Catch
                    RaiseEvent clsAcadLateBind_ClassMessage("Attempts to connect to AutoCAD: " & i.ToString & "/" & iAttemts.ToString)
                    Call clsUtil.ResponsiveSleep(5000)
                End Try
            Next i

            ' This caption test is reached only after every retry has failed. It then judges
            ' whatever object m_oAcadApp still holds.
            If Not m_oAcadApp Is Nothing AndAlso m_oAcadApp.caption.ToString.Contains("2018") Then
                Return True
            Else
                GetAutoCAD2018 = Nothing
            End If
        End Try

    End Function
#End Region

#Region "2017"
    Private Function GetAutoCAD2017(Optional ByRef AcVisiblity As Boolean = True) As Boolean
        Dim iAttemts As Integer = 10

        Try
            If IsProcessRunning("acad") > 0 Then
                m_oAcadApp = GetObject(, "AutoCAD.Application.21")
                m_oAcadApp.Visible = AcVisiblity
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            For i = 2 To iAttemts
                Try
                    m_oAcadApp = GetObject(, "AutoCAD.Application.21")
                    m_oAcadApp.Visible = AcVisiblity

                    Return True

                Catch
                    RaiseEvent clsAcadLateBind_ClassMessage("Attempts to connect to AutoCAD: " & i.ToString & "/" & iAttemts.ToString)
                    Call clsUtil.ResponsiveSleep(5000)
                End Try
            Next i

            If Not m_oAcadApp Is Nothing AndAlso m_oAcadApp.caption.ToString.Contains("2017") Then
                Return True
            Else
                GetAutoCAD2017 = Nothing
            End If
        End Try

    End Function
#End Region

#Region "2016"
    Private Function GetAutoCAD2016(Optional ByRef AcVisiblity As Boolean = True) As Boolean
        Dim iAttemts As Integer = 10

        Try
            If IsProcessRunning("acad") > 0 Then
                m_oAcadApp = GetObject(, "AutoCAD.Application.20.1")
                m_oAcadApp.Visible = AcVisiblity
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            For i = 2 To iAttemts
                Try
                    m_oAcadApp = GetObject(, "AutoCAD.Application.20.1")
                    m_oAcadApp.Visible = AcVisiblity

                    Return True

                Catch
                    RaiseEvent clsAcadLateBind_ClassMessage("Attempts to connect to AutoCAD: " & i.ToString & "/" & iAttemts.ToString)
                    Call clsUtil.ResponsiveSleep(5000)
                End Try
            Next i

            If Not m_oAcadApp Is Nothing AndAlso m_oAcadApp.caption.ToString.Contains("2016") Then
                Return True
            Else
                GetAutoCAD2016 = Nothing
            End If
        End Try

    End Function
#End Region

#Region "2015"
    Private Function GetAutoCAD2015(Optional ByRef AcVisiblity As Boolean = True) As Boolean
        Dim iAttemts As Integer = 10

        Try
            If IsProcessRunning("acad") > 0 Then
                m_oAcadApp = GetObject(, "AutoCAD.Application.20")
                m_oAcadApp.Visible = AcVisiblity
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            For i = 2 To iAttemts
                Try
                    m_oAcadApp = GetObject(, "AutoCAD.Application.20")
                    m_oAcadApp.Visible = AcVisiblity

                    Return True

                Catch
                    RaiseEvent clsAcadLateBind_ClassMessage("Attempts to connect to AutoCAD: " & i.ToString & "/" & iAttemts.ToString)
                    Call clsUtil.ResponsiveSleep(5000)
                End Try
            Next i

            If Not m_oAcadApp Is Nothing AndAlso m_oAcadApp.caption.ToString.Contains("2015") Then
                Return True
            Else
                GetAutoCAD2015 = Nothing
            End If
        End Try

    End Function
#End Region

#Region "2010"
    Public Function GetAutoCAD2010(Optional ByRef AcVisiblity As Boolean = True) As Boolean

        Try
            m_oAcadApp = GetObject(, "AutoCAD.Application.18")
            m_oAcadApp.Visible = AcVisiblity
            Return True

        Catch ex As Exception
            Return False
        End Try

    End Function

    Public Function CreateAutoCAD2010(Optional ByRef AcVisiblity As Boolean = True) As Boolean

        Try
            m_oAcadApp = CreateObject("AutoCAD.Application.18")
            m_oAcadApp.Visible = AcVisiblity
            ' Visible is applied again once the new instance has had 100 ms to start.
            Call Thread.Sleep(100)
            m_oAcadApp.Visible = AcVisiblity

            Return True

        Catch ex As Exception
            Return False
        End Try
    End Function
#End Region

#Region "2009"
    Public Function GetAutoCAD2009(Optional ByRef AcVisiblity As Boolean = True) As Boolean

        Try
            m_oAcadApp = GetObject(, "AutoCAD.Application.17.2")
            m_oAcadApp.Visible = AcVisiblity
            Return True

        Catch ex As Exception
            Return False
        End Try

    End Function

    Public Function CreateAutoCAD2009(Optional ByRef AcVisiblity As Boolean = True) As Boolean

        Try
            m_oAcadApp = CreateObject("AutoCAD.Application.17.2")
            m_oAcadApp.Visible = AcVisiblity
            Call Thread.Sleep(100)
            m_oAcadApp.Visible = AcVisiblity

            Return True

        Catch ex As Exception
            Return False
        End Try
    End Function
#End Region

#Region "2008"
    Public Function GetAutoCAD2008(Optional ByRef AcVisiblity As Boolean = True) As Boolean

        Try
            m_oAcadApp = GetObject(, "AutoCAD.Application.17.1")
            m_oAcadApp.Visible = AcVisiblity
            Return True

        Catch ex As Exception
            Return False
        End Try

    End Function

    Public Function CreateAutoCAD2008(Optional ByRef AcVisiblity As Boolean = True) As Boolean

        Try
            m_oAcadApp = CreateObject("AutoCAD.Application.17.1")
            m_oAcadApp.Visible = AcVisiblity
            Call Thread.Sleep(100)
            m_oAcadApp.Visible = AcVisiblity

            Return True

        Catch ex As Exception
            Return False
        End Try
    End Function
#End Region

#Region "2007"
    Public Function GetAutoCAD2007(Optional ByRef AcVisiblity As Boolean = True) As Boolean

        Try
            m_oAcadApp = GetObject(, "AutoCAD.Application.17")
            m_oAcadApp.Visible = AcVisiblity
            Return True

        Catch ex As Exception
            Return False
        End Try

    End Function

    Public Function CreateAutoCAD2007(Optional ByRef AcVisiblity As Boolean = True) As Boolean

        Try
            m_oAcadApp = CreateObject("AutoCAD.Application.17")
            m_oAcadApp.Visible = AcVisiblity
            Call Thread.Sleep(100)
            m_oAcadApp.Visible = AcVisiblity

            Return True

        Catch ex As Exception
            Return False
        End Try
    End Function

#End Region

    Private Function GetAutoCAD2006(Optional ByRef AcVisiblity As Boolean = True) As Boolean
        ' There are 801 back-to-back attempts with no pause and no progress message. Every failure
        ' is swallowed, and False comes back only after the last one.
        For i = 0 To 800
            Try
                m_oAcadApp = GetObject(, "AutoCAD.Application.16")
                m_oAcadApp.Visible = AcVisiblity
                Return True
            Catch ex As Exception

            End Try
        Next i
        Return False
    End Function

    Public Function CreateAutoCAD2006(Optional ByRef AcVisiblity As Boolean = True) As Boolean

        Try
            m_oAcadApp = CreateObject("AutoCAD.Application.16")
            m_oAcadApp.Visible = AcVisiblity
            Call Thread.Sleep(100)
            m_oAcadApp.Visible = AcVisiblity

            Return True

        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function GetAutoCAD(Optional ByRef AcVisiblity As Boolean = True) As String
        Try
            Dim sStatus As String = "EXIT"
            Dim iProcessCount As Integer = 0

            'To check that if AutoCAD is not Running at the moment.
            iProcessCount = IsProcessRunning("acad")
            ' A count of 0 gives "NO", exactly 1 attaches and gives "OK", and more than one gives
            ' "EXIT" without attaching. The version-independent ProgID cannot choose among several
            ' running instances.
            If iProcessCount = 0 Then
                sStatus = "NO"
            ElseIf iProcessCount = 1 Then

                m_oAcadApp = GetObject(, "AutoCAD.Application")
                m_oAcadApp.Visible = AcVisiblity
                sStatus = "OK"
            ElseIf iProcessCount > 1 Then
                sStatus = "EXIT"
            End If

            GetAutoCAD = sStatus

        Catch ex As Exception
            ' The message box is modal and blocks until the user clicks OK. The caller then
            ' receives "NO", the same as when no AutoCAD is running.
            MessageBox.Show("AutoCAD is not responding!" & vbNewLine & "Please verify if AutoCAD is waiting for a user input, and then click the OK button to try again.", "Attention!", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            GetAutoCAD = "NO"
        End Try
    End Function

    Public Function CreateAutoCAD(Optional ByRef AcVisiblity As Boolean = True, Optional ByVal dummy As Integer = 0) As Double

        Try
            m_oAcadApp = CreateObject("AutoCAD.Application")
            m_oAcadApp.Visible = AcVisiblity

            ' The release year in the caption maps to a version number, newest year first. For
            ' example, a caption containing "2013" yields 19. An unlisted year gives 0, and so
            ' does any failure, so 0 cannot tell the two cases apart.
            If m_oAcadApp.caption.ToString.Contains("2015") Then
                CreateAutoCAD = 20
            ElseIf m_oAcadApp.caption.ToString.Contains("2014") Then
                CreateAutoCAD = 19.1
            ElseIf m_oAcadApp.caption.ToString.Contains("2013") Then
                CreateAutoCAD = 19
            ElseIf m_oAcadApp.caption.ToString.Contains("2012") Then
                CreateAutoCAD = 18.2
            ElseIf m_oAcadApp.caption.ToString.Contains("2011") Then
                CreateAutoCAD = 18.1
            ElseIf m_oAcadApp.caption.ToString.Contains("2010") Then
                CreateAutoCAD = 18
            ElseIf m_oAcadApp.caption.ToString.Contains("2009") Then
                CreateAutoCAD = 17.2
            ElseIf m_oAcadApp.caption.ToString.Contains("2008") Then
                CreateAutoCAD = 17.1
            Else
                CreateAutoCAD = 0
            End If
        Catch ex As Exception
            CreateAutoCAD = 0
        End Try
    End Function


    Public Function IsProcessRunning(ByVal sProcessName As String) As Integer
        Dim vArr As System.Diagnostics.Process() = System.Diagnostics.Process.GetProcessesByName(sProcessName)

        ' UBound of an empty array is -1, so no matching processes gives 0 and three processes
        ' give 3. The name is matched without the ".exe" extension.
        IsProcessRunning = UBound(vArr) + 1 'Return count of the Process
    End Function

    Public Function GetAcadVersion() As Double
        ' Val reads only the leading number of the string, so "24.1s" gives 24.1. A string that
        ' does not start with a digit gives 0.
        Return Val(AcadApp.Version)
    End Function

End Class
