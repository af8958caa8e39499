' Wraps late-bound AutoCAD calls for the batch plotter: it picks the drawing to work on, reads and
' writes system variables on it, opens drawings and closes them. Most members first check or set
' the shared field m_oActiveDoc, usually through SetOrAddActiveDoc, and then send the late-bound
' call to that document. Opening a drawing sets m_oActiveDoc and a successful close clears it. So
' a caller opens or selects a drawing, works on it, and then closes it. Most failures are caught
' and turned into default return values, and a few raise a message box.
Option Explicit On
Imports LogDataNet

Partial Public Class ClsAcadLateBind
    '-------------------------------------------------------------------
    '--------------------------------------------- Late-binding code


#Region "Document Object Properties Property and Methods"
#Region "Document Object"

#Region "Document Object Properties Property and Methods"

#End Region

#End Region


#Region "Document Properties"

#Region "DimZin"

#End Region

#End Region

#End Region


#Region "Closing Documents and the Application."
#Region "Close"


#Region "Close Active or Specified Document"
    ''' <summary>
    ''' Waits for AutoCAD to become quiescent, trying 51 times with a 100 ms sleep each time (about
    ''' 5 seconds). It then compares the value with each open document's path plus "\" plus its
    ''' name, ignoring case. On a match, that document becomes m_oActiveDoc and is activated. If
    ''' nothing matches or AutoCAD stays busy, m_oActiveDoc keeps its old value and no error is
    ''' raised.
    ''' </summary>
    Public WriteOnly Property SetMyDocumentAndActiveLayout() As String
        Set(ByVal value As String)
            Try
                Dim oDoc
                Dim iii As Int16

                ' The Exit For after the document scan ends the wait loop after the first
                ' quiescent check, whether or not a match was found.
                For iii = 0 To 50 'max 5 Sec

                    If m_oAcadApp.GetAcadState.IsQuiescent = False Then
                        Threading.Thread.Sleep(100)
                    Else
                        For Each oDoc In m_oAcadApp.Documents
                            If UCase(value) = UCase(oDoc.Path & "\" & oDoc.Name) Then
                                m_oActiveDoc = oDoc
                                m_oActiveDoc.Activate()
                                Exit For
                            End If
                        Next
                        Exit For
                    End If

                Next
            Catch ex As Exception

            End Try

        End Set
    End Property
    Public ReadOnly Property GetActiveDocFileNameExt() As String
        Get
            GetActiveDocFileNameExt = m_oActiveDoc.Name
        End Get
    End Property
    ''' <summary>
    ''' Returns an empty string when no document is held; otherwise joins the path, after it goes
    ''' through clsUtil.Path_FixTrailingSeparator, with the document name.
    ''' </summary>
    Public ReadOnly Property GetActiveDocFullName() As String
        Get
            Dim sOut As String
            If Not m_oActiveDoc Is Nothing Then
                sOut = clsUtil.Path_FixTrailingSeparator(m_oActiveDoc.Path, "") & m_oActiveDoc.Name
                Return sOut
            Else
                Return ""
            End If

        End Get
    End Property
    ''' <summary>
    ''' Same result as GetActiveDocFullName, but an exception from the late-bound call is retried.
    ''' It sleeps only between attempts, so the defaults allow 5 tries and 4 waits of 300 ms (1.2
    ''' s). If retryCount is 0 or less, the loop never runs and it returns "".
    ''' </summary>
    Public ReadOnly Property GetActiveDocFullNameRetry(Optional retryCount As Integer = 5, Optional msWaitBeforeEachRetry As Integer = 300) As String
        Get
            For ii = 0 To retryCount - 1
                Try
                    If m_oActiveDoc Is Nothing Then
                        Return ""
                    End If
                    Return clsUtil.Path_FixTrailingSeparator(m_oActiveDoc.Path, "") & m_oActiveDoc.Name
                Catch ex As Exception
                    If ii = retryCount - 1 Then
                        Exit For
                    End If
                    Threading.Thread.Sleep(msWaitBeforeEachRetry)
                End Try
            Next
            Return ""
        End Get
    End Property

#End Region

#End Region
#End Region

    ''' <summary>
    ''' When SetOrAddActiveDoc returns False, the code treats AutoCAD as not responding. The getter
    ''' warns the user and reports 1, and it also reports 1 if the read throws. The setter silently
    ''' skips the write.
    ''' </summary>
    Public Property AcadFileDiaVar() As Integer
        Get
            Try

                If SetOrAddActiveDoc() = False Then
                    MessageBox.Show("AutoCAD is not responding!" & vbCrLf & "Please verify if AutoCAD is waiting for a user input, and then click the OK button to try again.", "Attention! Error 02", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return 1
                End If

                Return m_oActiveDoc.GetVariable("FILEDIA")

            Catch ex As Exception
                Return 1
            End Try


            'The FILEDIA system variable is automatically
            'reset to 1 after using the GETFILE function.
        End Get

        Set(ByVal value As Integer)
            Try
                If SetOrAddActiveDoc() Then
                    m_oActiveDoc.SetVariable("FILEDIA", value)
                End If
            Catch ex As Exception
                'Do nothing
            End Try

        End Set
    End Property
    ''' <summary>
    ''' Works like AcadFileDiaVar, but reports 0 on failure and also warns the user when the setter
    ''' cannot reach a document.
    ''' </summary>
    Public Property BackgroundPlotVar() As Integer
        Get
            Try
                If SetOrAddActiveDoc() Then
                    Return m_oActiveDoc.GetVariable("BACKGROUNDPLOT")
                Else
                    MessageBox.Show("AutoCAD is not responding!" & vbCrLf & "Please verify if AutoCAD is waiting for a user input, and then click the OK button to try again.", "Attention! Error 03", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return 0
                End If

            Catch ex As Exception
                Return 0
            End Try
        End Get

        Set(ByVal value As Integer)
            Try
                If SetOrAddActiveDoc() Then
                    m_oActiveDoc.SetVariable("BACKGROUNDPLOT", value)
                Else
                    MessageBox.Show("AutoCAD is not responding!" & vbCrLf & "Please verify if AutoCAD is waiting for a user input, and then click the OK button to try again.", "Attention! Error 04", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End If

            Catch ex As Exception
                'Do nothing
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Returns True only when a document was available and the write did not throw; any failure
    ''' gives False.
    ''' </summary>
    Public Function SetVariable(ByVal sVariableName As String, ByVal iValue As Integer) As Boolean
        Try
            If SetOrAddActiveDoc() Then
                m_oActiveDoc.SetVariable(sVariableName, iValue)
            Else
                Return False
            End If

        Catch ex As Exception
            Return False
        End Try

        Return True

    End Function

    ''' <summary>
    ''' Appends result rows to dtFiles_Reults with seven columns: file, status, time, item, and up
    ''' to three value parts. Each row of dtSystem_Variables names a variable in its "Data_Text"
    ''' column. A variable whose read throws adds no row and does not stop the loop. The function
    ''' returns False only when no document can be reached.
    ''' </summary>
    Public Function Get_All_Variables(ByVal sPathAndFileName As String, ByRef dtSystem_Variables As DataTable, ByRef dtFiles_Reults As DataTable) As Boolean

        If SetOrAddActiveDoc() = False Then
            MessageBox.Show("AutoCAD is not responding!" & vbCrLf & "Please verify if AutoCAD is waiting for a user input, and then click the OK button to try again." & vbCrLf & "(PStyle Mode)", "Attention! Error 05", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If

        For Each oVar As DataRow In dtSystem_Variables.Rows
            Try

                Dim oObject = m_oActiveDoc.GetVariable(oVar("Data_Text").ToString)

                ' A scalar fills the first value column. An array is split by its upper bound:
                ' bound 1 (two elements) fills two columns, and bound 2 or 3 fills three columns.
                If IsArray(oObject) = False Then
                    dtFiles_Reults.Rows.Add(sPathAndFileName, "Read OK.", Now, oVar("Data_Text").ToString, oObject.ToString, "", "") 'X
                ElseIf UBound(oObject) = 1 Then
                    dtFiles_Reults.Rows.Add(sPathAndFileName, "Read OK.", Now, oVar("Data_Text").ToString, oObject(0).ToString, oObject(1).ToString, "") 'X X
                ElseIf UBound(oObject) = 2 Then
                    dtFiles_Reults.Rows.Add(sPathAndFileName, "Read OK.", Now, oVar("Data_Text").ToString, oObject(0).ToString, oObject(1).ToString, oObject(2).ToString) 'X X X
                ElseIf UBound(oObject) = 3 Then
                    dtFiles_Reults.Rows.Add(sPathAndFileName, "Read OK.", Now, oVar("Data_Text").ToString, oObject(0).ToString, oObject(1).ToString, oObject(2).ToString) 'X X X
                Else
                    Throw New Exception("Error: UBound(oOject) > 3 !")
                End If

            Catch ex As Exception
            End Try
        Next

        Try
            Dim FileSize As Long
            ' The division gives a Double that is rounded into a Long, so a 1536-byte file (1.5
            ' KB) is reported as 2KB.
            FileSize = FileLen(sPathAndFileName) / 1024
            dtFiles_Reults.Rows.Add(sPathAndFileName, "Read OK.", Now, "File size", FileSize.ToString & "KB", "", "")

        Catch ex As Exception
            ' FileLen throwing for any reason is recorded with this status, and the count rows
            ' below are still added.
            dtFiles_Reults.Rows.Add(sPathAndFileName, "File Not Found Exception.", Now, "", "", "", "")
        End Try

        ' These counts come from ThisDrawing rather than from m_oActiveDoc.
        dtFiles_Reults.Rows.Add(sPathAndFileName, "Read OK.", Now, "Block definitions count", ThisDrawing.Blocks.Count.ToString, "", "")
        dtFiles_Reults.Rows.Add(sPathAndFileName, "Read OK.", Now, "Groups count", ThisDrawing.Groups.Count.ToString, "", "")
        dtFiles_Reults.Rows.Add(sPathAndFileName, "Read OK.", Now, "Layers count", ThisDrawing.Layers.Count.ToString, "", "")

        Return True
    End Function

    ''' <summary>
    ''' Tries up to 11 times (i from 0 until it exceeds 10) and sleeps 1 second after each failed
    ''' attempt, so a drawing that never opens takes about 11 seconds before False is returned. On
    ''' success the newly active document becomes m_oActiveDoc.
    ''' </summary>
    Public Function OpenDWG(ByVal sDwgPathNameExt As String, Optional ByRef bAsReadOnly As Boolean = False) As Boolean
        'Declares the incaremntal loop variable "i" as an integer.
        Dim i As Integer = 0

        'Starts running the loop from the beginning.
        Do

            Try
                'Checks If AutoCAD manages (only) single-document, or multiple-documents.
                If m_oAcadApp.Application.Preferences.System.SingleDocumentMode = True Then
                    ' Single-document mode uses the Document object's Open, and multi-document
                    ' mode uses the Documents collection.
                    m_oAcadApp.Application.Document.Open(sDwgPathNameExt, bAsReadOnly)
                    m_oActiveDoc = m_oAcadApp.ActiveDocument
                    Return True
                Else
                    m_oAcadApp.Application.Documents.Open(sDwgPathNameExt, bAsReadOnly)
                    m_oActiveDoc = m_oAcadApp.ActiveDocument
                    Return True
                End If
            Catch es As Exception
                System.Threading.Thread.Sleep(1000)
            End Try
            i = i + 1
        Loop Until i > 10


        Return False

    End Function

    ''' <summary>
    ''' Returns "" on success, or when the application or sFileName is Nothing. Otherwise it returns
    ''' the full text of the last exception once retryCount attempts have failed, sleeping only
    ''' between attempts.
    ''' </summary>
    Public Function CloseActiveDocument(bSaveChanges As Boolean, sFileName As String, Optional retryCount As Integer = 10, Optional msWaitBeforeEachRetry As Integer = 300) As String

        Dim sOut As String = ""

        For ii = 0 To retryCount - 1
            Try

                If m_oAcadApp Is Nothing Then
                    Return ""
                End If
                If sFileName Is Nothing Then
                    Return ""
                End If
                ' An empty name is replaced by the active document's own name. Because sFileName
                ' keeps this value, later retries reuse it.
                If sFileName.Length = 0 Then
                    sFileName = m_oAcadApp.ActiveDocument.Name
                End If

                'Closes a document.
                'Makes the document visible before closing in case it's in a minimized
                'state.


                If IsAutoCADVisible() = "No" Then
                    m_oAcadApp.Visible = True
                    m_oAcadApp.ActiveDocument.Close(bSaveChanges, sFileName)
                    m_oAcadApp.Visible = False
                Else
                    m_oAcadApp.ActiveDocument.Close(bSaveChanges, sFileName)
                End If

                ' Cleared only after Close succeeds, so a failed close leaves the stale reference
                ' in place for the next attempt.
                m_oActiveDoc = Nothing


                Return ""

            Catch ex As Exception
                sOut = ex.ToString
                If ii = retryCount - 1 Then
                    Exit For
                End If
                Threading.Thread.Sleep(msWaitBeforeEachRetry)
                Continue For
            End Try
        Next

        Return sOut


    End Function
    ''' <summary>
    ''' A single-attempt form of CloseActiveDocument. It returns only the exception message instead
    ''' of the full exception text.
    ''' </summary>
    Public Function CloseActiveDocumentOLD(bSaveChanges As Boolean, sFileName As String) As String
        Try

            If m_oAcadApp Is Nothing Then
                Return ""
            End If
            If sFileName Is Nothing Then
                Return ""
            End If
            If sFileName.Length = 0 Then
                sFileName = m_oAcadApp.ActiveDocument.Name
            End If

            'Closes a document.
            'Makes the document visible before closing in case it's in a minimized
            'state.


            If IsAutoCADVisible() = "No" Then
                m_oAcadApp.Visible = True
                m_oAcadApp.ActiveDocument.Close(bSaveChanges, sFileName)
                m_oAcadApp.Visible = False
            Else
                m_oAcadApp.ActiveDocument.Close(bSaveChanges, sFileName)
            End If

            m_oActiveDoc = Nothing

        Catch ex As Exception
            Return ex.Message
        End Try
        Return ""


    End Function

    ''' <summary>
    ''' Closes every open document one at a time. Any error is swallowed, so the caller gets no
    ''' indication of which documents stayed open.
    ''' </summary>
    Public Sub CloseAllDocuments(bSaveDocument As Boolean)

        Try
            Dim oDocs As String()

            ' The names are copied into an array first because each close changes the
            ' application's Documents collection during the loop.
            oDocs = (From k In Me.GetAllOpenDocumentFullNames(5, 300) Select k).ToArray()

            For Each k In oDocs
                Try
                    ' The document of the collected name is made active, then closed (and saved
                    ' under its own name). CloseActiveDocument reports failures through its return
                    ' value, which is ignored here.
                    SetMyDocumentAndActiveLayout = k
                    CloseActiveDocument(bSaveDocument, k, 10, 300)
                Catch ex As Exception
                    ' If activation or the first close throws, one more close of whatever document
                    ' is active is attempted before moving to the next name.
                    Try
                        CloseActiveDocument(bSaveDocument, k, 10, 300)
                    Catch ex2 As Exception

                    End Try
                End Try

            Next

        Catch ex As Exception

        End Try
    End Sub


End Class 'ClsAcadLateBind
