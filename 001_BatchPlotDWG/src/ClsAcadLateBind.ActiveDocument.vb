Imports System.Threading

Partial Public Class ClsAcadLateBind


    ''' <summary>
    ''' Tries the ProgIDs from newest to oldest and keeps the first one that CreateObject can start.
    ''' Returns the number in that ProgID, so "AutoCAD.Application.19.1" gives 19.1. Returns 0.0
    ''' only when every ProgID fails, and in that case Visible is never touched.
    ''' </summary>
    Public Function CreateAutoCADMaxVer(Optional ByRef AcVisiblity As Boolean = True) As Double

        Try
            'AutoCAD.Application.19.0 = Civil 3D 2017 - When AutoCAD, Civil 3D, and ObjectARX are ALL free of SP updates. AutoCAD.Application.19.1 Civil 3D 2017, and AutoCAD.Application.20.1 Civil 3D 2018 are current as of 2017
            m_oAcadApp = CreateObject("AutoCAD.Application.20.1")
            CreateAutoCADMaxVer = 20.1
        Catch
            Try
                'AutoCAD.Application.19.0 = Civil 3D 2017 - When Civil 3D is SP2 updated. As of 2017. The idea of SP updates after 2015 is probably obsolete, but this point should still work in case Autodesk does do SP updates.
                m_oAcadApp = CreateObject("AutoCAD.Application.20")
                CreateAutoCADMaxVer = 20.0
            Catch
                Try
                    'AutoCAD.Application.19.0 = Civil 3D 2017 - When Civil 3D is SP1 updated. Possibly no longer necessary as of 2017.
                    m_oAcadApp = CreateObject("AutoCAD.Application.19.1")
                    CreateAutoCADMaxVer = 19.1
                Catch
                    Try
                        'AutoCAD.Application.19.0 = Civil 3D 2017 - When Civil 3D and ObjectARX are free of SP updates, and AutoCAD is SP1 updated. Possibly no longer necessary as of 2017.
                        m_oAcadApp = CreateObject("AutoCAD.Application.19.0")
                        CreateAutoCADMaxVer = 19.0
                    Catch
                        Try
                            'AutoCAD.Application.18.2 = Civil 3D 2016. Possibly no longer necessary as of 2017.
                            m_oAcadApp = CreateObject("AutoCAD.Application.18.2")
                            CreateAutoCADMaxVer = 18.2
                        Catch
                            Try
                                'AutoCAD.Application.18.1 = Possibly Civil 3D 2015 if it's running SP2.1 updated, or Civil 3D 2014 if it's running SP3.2 or SP3.3 updated. Possibly no longer necessary as of 2017.
                                m_oAcadApp = CreateObject("AutoCAD.Application.18.1")
                                CreateAutoCADMaxVer = 18.1
                            Catch
                                Try
                                    'AutoCAD.Application.18 = Civil 3D 2015. Possibly no longer necessary as of 2017.
                                    m_oAcadApp = CreateObject("AutoCAD.Application.18")
                                    CreateAutoCADMaxVer = 18.0
                                Catch
                                    Try
                                        'AutoCAD.Application.17.2 = Civil 3D 2014. Possibly no longer necessary as of 2017.
                                        m_oAcadApp = CreateObject("AutoCAD.Application.17.2")
                                        CreateAutoCADMaxVer = 17.2
                                    Catch
                                        Try
                                            m_oAcadApp = CreateObject("AutoCAD.Application.17.1")
                                            CreateAutoCADMaxVer = 17.1
                                        Catch
                                            Try
                                                'AutoCAD.Application.17 = Civil 3D 2014. Possibly no longer necessary as of 2017.
                                                m_oAcadApp = CreateObject("AutoCAD.Application.17")
                                                CreateAutoCADMaxVer = 17.0
                                            Catch
                                                Try
                                                    'AutoCAD.Application.16 = Civil 3D 2013,
                                                    m_oAcadApp = CreateObject("AutoCAD.Application.16")
                                                    CreateAutoCADMaxVer = 16.0
                                                Catch
                                                    CreateAutoCADMaxVer = 0.0
                                                    Exit Function
                                                End Try
                                            End Try
                                        End Try
                                    End Try
                                End Try
                            End Try
                        End Try
                    End Try
                End Try
            End Try
        End Try


        'Make sure that the AutoCAD app was succssfully created before trying to do anything else.
        Try
            ' Visible is set twice with a 100 ms pause between. Any failure here is ignored, so
            ' the version found above is still returned.
            m_oAcadApp.Visible = AcVisiblity
            Thread.Sleep(100)
            m_oAcadApp.Visible = AcVisiblity
        Catch ex As Exception
        End Try
        Return CreateAutoCADMaxVer

    End Function

    Public Property AcadApp() As Object

        Get
            AcadApp = m_oAcadApp
        End Get

        Set(ByVal Value As Object)
            ' m_oActiveDoc is left as it was. Call SetOrAddActiveDoc after replacing the
            ' application so the document belongs to it.
            m_oAcadApp = Value
        End Set

    End Property

    Public Function IsAutoCADVisible() As String
        Try
            If m_oAcadApp.Visible = True Then
                IsAutoCADVisible = "Yes"
            Else
                IsAutoCADVisible = "No"
            End If
        Catch ex As Exception
            ' "Error" covers both a missing application object and a failed property read.
            IsAutoCADVisible = "Error"
        End Try

    End Function

    Public Function SetOrAddActiveDocOLD() As Boolean

        Dim i As Short = 0
        While (i <= 50)
            Try
                If m_oAcadApp.Documents.Count = 0 Then
                    m_oAcadApp.Documents.Add()
                End If
                m_oActiveDoc = m_oAcadApp.ActiveDocument
                SetOrAddActiveDocOLD = True
                Exit Function
            Catch ex As Exception
                Try
                    If m_oAcadApp.GetAcadState.IsQuiescent = False Then
                        System.Threading.Thread.Sleep(100)
                    End If
                Catch ex2 As Exception

                End Try
            End Try
            i = i + 1
        End While
        SetOrAddActiveDocOLD = False

    End Function

    Public Function SetOrAddActiveDoc() As Boolean
        Dim i As Short = 0
        If Not m_oAcadApp Is Nothing Then
            i = 0
            ' Allows up to 51 attempts (i from 0 to 50). It sleeps 100 ms only when AutoCAD
            ' reports it is not quiescent. Otherwise it retries at once, so the attempts can run
            ' out quickly.
            While (i <= 50)
                Try
                    If m_oAcadApp.Documents.Count = 0 Then
                        m_oAcadApp.Documents.Add()
                    End If
                    m_oActiveDoc = m_oAcadApp.ActiveDocument
                    SetOrAddActiveDoc = True
                    Exit Function
                Catch ex As Exception
                    Try
                        If m_oAcadApp.GetAcadState.IsQuiescent = False Then
                            System.Threading.Thread.Sleep(100)
                        End If
                    Catch ex2 As Exception

                    End Try
                End Try
                i = i + 1
            End While

        End If
        ' Also reached when no application object has been set. In that case no attempt is made.
        SetOrAddActiveDoc = False
    End Function

    Public ReadOnly Property GetActiveSpace() As Integer
        Get
            For iRetries As Integer = 1 To 10
                Try
                    Return oActiveDoc.ActiveSpace
                Catch ex As Exception
                    clsUtil.ResponsiveSleep(1000)
                End Try
            Next iRetries
            ' Returns -1 after 10 failed reads, about 10 seconds in all, so a failure is not taken
            ' for paper space (0).
            Return -1
        End Get
    End Property

    Public Function SetActiveSpace(Value As Integer) As String
        Dim sOut As String = ""
        For iRetries As Integer = 1 To 10
            Try
                oActiveDoc.ActiveSpace = Value
                Return ""
            Catch ex As Exception
                ' Only the last failure's text is returned. Success returns "".
                sOut = ex.ToString
                ' Sleeps only between attempts, so the last failure returns without waiting.
                If iRetries < 10 Then clsUtil.ResponsiveSleep(1000)
            End Try
        Next iRetries
        Return sOut
    End Function

    Public Sub AddNewDwg()

        ' No retry. This throws if AutoCAD is busy or no application has been set.
        m_oAcadApp.Documents.Add()
        m_oActiveDoc = m_oAcadApp.ActiveDocument

    End Sub

    'Rotation set/get method. Takes the entity reference, the object to rotate, as input.
    Property GetSetRotation(ByVal oEntity As Object) As Double
        Get
            'Return value in degrees.
            GetSetRotation = CDbl(oEntity.Rotation) * 57.29577951309679
        End Get
        Set(ByVal Value As Double)
            'SetValue input in degrees, so convert to radians.
            oEntity.Rotation = Value * 0.01745329251993889
        End Set
    End Property

    ReadOnly Property GetLayoutNames() As String()
        Get
            Dim sLayoutNames(0) As String
            Dim iLayout As Short

            For iRetries As Integer = 1 To 10
                Try
                    For iLayout = 0 To m_oActiveDoc.Layouts.Count - 1
                        ' Grows the array one slot per layout. The Layouts collection is read here
                        ' with zero-based indexes.
                        ReDim Preserve sLayoutNames(iLayout)
                        sLayoutNames(iLayout) = m_oActiveDoc.Layouts.Item(iLayout).Name
                    Next
                    Exit For
                Catch ex As Exception
                    ' Throws away any names read before the failure, so a retry never mixes
                    ' partial lists. If every attempt fails, the caller gets a one-element array
                    ' holding Nothing.
                    ReDim sLayoutNames(0)
                    If iRetries < 10 Then clsUtil.ResponsiveSleep(1000)
                End Try
            Next iRetries
            Return sLayoutNames
        End Get
    End Property

    ReadOnly Property GetAllOpenDocumentFullNamesOLD(ByVal sDummy As String) As String()
        Get
            Dim sAllOpenDocNames(0) As String
            Dim iDoc As Short

            If Not m_oAcadApp Is Nothing Then
                For iDoc = 0 To m_oAcadApp.Documents.Count - 1 'Index is zero based, while count is one based
                    ReDim Preserve sAllOpenDocNames(iDoc)
                    sAllOpenDocNames(iDoc) = m_oAcadApp.Documents.Item(iDoc).Path & "\" & m_oAcadApp.Documents.Item(iDoc).Name
                Next
            End If
            ' With no application or no open documents this still returns a one-element array, and
            ' its only element is Nothing.
            Return sAllOpenDocNames
        End Get
    End Property

    ReadOnly Property GetAllOpenDocumentFullNames(Optional ByVal retryCount As Integer = 5, Optional ByVal msWaitBeforeEachRetry As Integer = 300) As String()
        Get
            For i As Integer = 0 To retryCount - 1
                Try
                    Dim sAllOpenDocNames(0) As String
                    Dim iDoc As Short

                    If Not m_oAcadApp Is Nothing Then
                        ' The full name is Path & "\" & Name. A document whose Path is empty
                        ' yields "\Name".
                        For iDoc = 0 To m_oAcadApp.Documents.Count - 1 'Index is zero based, while count is one based
                            ReDim Preserve sAllOpenDocNames(iDoc)
                            sAllOpenDocNames(iDoc) = m_oAcadApp.Documents.Item(iDoc).Path & "\" & m_oAcadApp.Documents.Item(iDoc).Name
                        Next
                    End If
                    Return sAllOpenDocNames
                Catch ex As Exception
                    If (i = retryCount - 1) Then
                        Exit For
                    Else
                        Thread.Sleep(msWaitBeforeEachRetry)
                        Continue For
                    End If
                End Try
            Next
            ' Returned after the last retry fails, or at once when retryCount is 0 or less.
            ' Callers must check for Nothing.
            Return Nothing
        End Get
    End Property

    ReadOnly Property GetOpenDocumentsCount() As Int16
        Get
            Try
                Return m_oAcadApp.Documents.Count
            Catch ex As Exception
                ' -1 means the count could not be read. This keeps it distinct from a real count
                ' of 0.
                Return -1
            End Try
        End Get
    End Property

    ReadOnly Property GetAllOpenDocumentFullNames() As System.Data.DataTable
        Get
            Dim dtData As New System.Data.DataTable
            Dim iDoc As Short
            dtData.Columns.Add("Path and File Name", GetType(String))

            ' No retry or error handling here. An exception from a busy or missing application
            ' reaches the caller.
            For iDoc = 0 To m_oAcadApp.Documents.Count - 1 'Index is zero based, while count is one based
                dtData.Rows.Add(m_oAcadApp.Documents.Item(iDoc).Path & "\" & m_oAcadApp.Documents.Item(iDoc).Name)
            Next
            Return dtData
        End Get
    End Property

    Function SetActiveLayoutByName(ByVal sLayoutName As String, Optional ByVal retryCount As Integer = 5, Optional ByVal msWaitBeforeEachRetry As Integer = 300) As Boolean
        For i As Integer = 0 To retryCount - 1
            Try
                ' Each vbCr acts as Enter and answers the next prompt of the LAYOUT command: first
                ' the SET option, then the layout name. True only means SendCommand did not throw.
                ' It does not confirm that the layout changed.
                m_oActiveDoc.SendCommand("LAYOUT" & vbCr & "SET" & vbCr & sLayoutName & vbCr)
                Return True
            Catch ex As Exception
                If (i = retryCount - 1) Then
                    Exit For
                Else
                    Thread.Sleep(msWaitBeforeEachRetry)
                    Continue For
                End If
            End Try
        Next
        Return False
    End Function

    Public ReadOnly Property GetActiveDocPath() As String
        Get
            Try
                If (m_oAcadApp.Documents.Count > 0) Then
                    ' Gives the path of the document last stored by SetOrAddActiveDoc or
                    ' AddNewDwg. This may not be AutoCAD's current active document.
                    Return m_oActiveDoc.Path
                Else
                    Return ""
                End If

            Catch ex As Exception
                ' Any failure, including having no application or no stored document, gives "".
                ' That is the same value returned when no documents are open.
                Return ""
            End Try
        End Get
    End Property

End Class
