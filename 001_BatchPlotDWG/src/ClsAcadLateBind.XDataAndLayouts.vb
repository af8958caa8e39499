' Reads, appends and clears extended entity data (XData) on drawing entities through late-bound
' COM calls, and also imports page setups, sets the viewport target and reads layout names.
' List_XData walks a selection set of all entities and writes one row per XData item into the
' caller's table, below a header row for the drawing. Append_XData and Remove_XData rebuild the
' parallel type-code and value arrays that SetXData takes. All methods work through the shared
' m_oActiveDoc and m_oAcadApp references, which must be set before any of them is called.
Imports System.Data
Imports System.Data.SqlClient
Imports System.IO
Imports System.Configuration.ConfigurationManager
Imports System.Management.ManagementObject
Imports System.Management
Imports System.Math
Imports System.Linq
Imports System.Threading
Imports System.Globalization.CultureInfo
Imports System.Runtime.InteropServices
Imports System.Net.Mail
Imports System.Net.NetworkInformation
Imports System.Xml.XPath
Partial Public Class ClsAcadLateBind


    Public Function List_XData(ByRef dtFiles_Reults As DataTable, ByRef txtListXData_ApplicationName As String) As String

        Dim oSelElementSet As Object
        Dim nCount As Long
        Dim oElement As Object
        Dim nIndex_Count As Integer
        Dim i As Integer
        Dim dr_value As DataRow

        Try

            'Add Row and Set Selection ---------------------------------------------------------------
            With m_oActiveDoc
                ' This first added row is the per-drawing header holding path, status and date;
                ' entity rows added below leave those columns blank.
                dr_value = dtFiles_Reults.Rows.Add
                ' The selection set is built over every entity in the drawing (acSelectionSetAll).
                oSelElementSet = CreateSSet(False, "oSset", acSelectionSetAll, nIndex_Count)

                dr_value("Path and File Name") = GetActiveDocFullName
                dr_value("Status") = "Read OK."
                dr_value("Date") = Now

                For Each oElement In oSelElementSet

                    nCount = nCount + 1
                    RaiseEvent clsAcadLateBind_ClassMessage("Processing entity " & nCount & " of " & oSelElementSet.Count & " (Name: " & oElement.ObjectName & ")")

                    Dim dt_X_Data As New DataTable

                    ' Each XData item becomes its own row tagged with the entity's name and ID, so
                    ' an entity carrying three items adds three rows.
                    If GetXData(oElement, dt_X_Data, txtListXData_ApplicationName) Then
                        For Each drXD As DataRow In dt_X_Data.Rows
                            Dim drX As DataRow
                            drX = dtFiles_Reults.Rows.Add
                            drX("Object Name") = oElement.ObjectName
                            drX("Object ID") = oElement.ObjectID
                            drX("Data Type") = drXD.Item("DataType")
                            drX("Data Value") = drXD.Item("DataValue")
                        Next
                    End If

                Next

            End With

            ' An empty string means success; on failure the exception message is returned instead.
            Return ""

        Catch ex As Exception
            ' The error is recorded in the table's first row, which is the header only if the
            ' table was empty on entry.
            dtFiles_Reults.Rows(0).Item("Status") = ex.Message
            Return ex.Message

        End Try

    End Function

    Public Sub Remove_XData(ByVal oEntity As Object, ByVal sApplicationName As String)

        Dim oDxfType As Short()
        Dim oDataValue As Object
        Dim nXdataIndex As Integer

        ReDim oDxfType(0)
        ReDim oDataValue(0)

        ' Writing just the 1001 application-name group with no values after it clears that
        ' application's data from the entity.
        oDxfType(0) = 1001
        oDataValue(0) = sApplicationName
        oEntity.SetXData(oDxfType, oDataValue)

    End Sub

    Public Sub Append_XData(ByVal oEntity As Object, ByVal sApplicationName As String, ByVal sData As String)

        Dim oDxfType As Short()
        Dim oDataValue As Object
        Dim nXdataIndex As Integer

        ' Both arrays are filled by reference and stay empty when the entity has no data for this
        ' application.
        oEntity.GetXData(sApplicationName, oDxfType, oDataValue)

        ' XData must start with the 1001 application-name group, so an empty result is seeded with
        ' it before any value is added.
        If oDxfType Is Nothing OrElse VarType(oDxfType) = vbEmpty Then
            ReDim oDxfType(0)
            ReDim oDataValue(0)

            oDxfType(0) = 1001
            oDataValue(0) = sApplicationName
        End If

        ' Both arrays grow together so codes and values stay paired; for example {1001,1000}
        ' becomes {1001,1000,1000} with the new string last.
        ReDim Preserve oDxfType(UBound(oDxfType) + 1)
        ReDim Preserve oDataValue(UBound(oDataValue) + 1)

        oDxfType(UBound(oDxfType)) = 1000
        oDataValue(UBound(oDataValue)) = sData

        ' SetXData replaces the application's whole list, which is why the full array, old items
        ' included, is written back.
        oEntity.SetXData(oDxfType, oDataValue)


    End Sub

    Public Function Get_ActiveDrawing_FullPath() As String


        Return m_oActiveDoc.fullname


    End Function

    Public Function Import_Page_Setup(ByVal sSourceDWG As String, ByVal DGV_ImportPageSetup As DataGridView) As String

        Try

            'Set File Load Dialog to Off
            With m_oActiveDoc

                ' With FILEDIA at 0, -psetupin reads the file name from the command line instead
                ' of opening a dialog; each Chr(13) acts as Enter.
                ThisDrawing.SendCommand("filedia" + Chr(13) + "0" + Chr(13))

                For Each drv As DataGridViewRow In DGV_ImportPageSetup.SelectedRows


                    ' Imports each selected page setup by name from the source drawing and answers
                    ' the command's follow-up prompt with Yes.
                    ThisDrawing.SendCommand("-psetupin" & Chr(13) & sSourceDWG & Chr(13) & drv.Cells("Page Setup Name").Value.ToString & Chr(13) & "Yes" & Chr(13))


                Next

                'Set File Load Dialog to ON
                ThisDrawing.SendCommand("filedia" + Chr(13) + "1" + Chr(13))

            End With


            Return ""

        Catch ex As Exception

            Return ex.Message

        End Try

    End Function

    Public Sub SetViewportTarget(ByVal x As Double, ByVal y As Double, ByVal z As Double)
        Dim v As Object
        Dim t As Object
        Dim p() As Double

        ' Only the first viewport is changed, and only while model space is active.
        v = m_oActiveDoc.Viewports(0)
        t = v.Target
        If m_oActiveDoc.ActiveSpace = acModelSpace Then
            ' The target must be passed as a three-element Double array in x, y, z order.
            p = New Double(2) {x, y, z}
            v.Target = p
            ' Reassigning the active viewport applies the new target; the regen and zoom extents
            ' then redraw the view.
            m_oActiveDoc.ActiveViewport = v
            m_oActiveDoc.Regen(acAllViewports)
            m_oAcadApp.ZoomExtents()
        End If
    End Sub

    ''' <summary>
    ''' Send Comand to active document for AUTOCAD or BRICSCAD
    ''' </summary>
    ''' <param name="sSendCommand"></param>
    Public Sub SendCommand(ByRef sSendCommand As String)
        Try

            ' Does nothing when no application is attached; errors are shown in a message box
            ' instead of being thrown to the caller.
            If Not (m_oAcadApp Is Nothing) Then
                m_oAcadApp.ActiveDocument.SendCommand(sSendCommand)
            End If

        Catch ex As Exception

            MsgBox(ex.Message)

        End Try
    End Sub

    Public Function GetObjectLayoutNameERROR() As String

        Dim oObject As Object

        For Each oObject In m_oAcadApp.ActiveDocument.Layouts

            'End of loop: oObject contains the last object in collection:
        Next

        Dim oLayouts As Object
        oLayouts = m_oAcadApp.ActiveDocument.Layouts

        MsgBox(oLayouts.count.ToString)

        Dim nIndex As Integer

        ' The counter runs from 1 while the collection is indexed from zero, hence nIndex - 1.
        For nIndex = 1 To oLayouts.count
            Debugger.Break()
            m_oAcadApp.ActiveDocument.ActiveLayout = oLayouts(nIndex - 1)
        Next


        Return ""

    End Function

    Public Function GetActiveLayoutName(ByRef sResultMessage As String, Optional retryCount As Integer = 5, Optional msWaitBeforeEachRetry As Integer = 300) As String
        ' With the defaults there are up to 5 tries and 4 waits of 300 ms; no wait follows the
        ' last failure. sResultMessage keeps the last exception text, and a retryCount of 0
        ' returns "" at once.
        For i As Integer = 0 To retryCount - 1
            Try
                Return m_oAcadApp.ActiveDocument.ActiveLayout.Name
            Catch ex As System.Exception
                sResultMessage = ex.ToString
                If i = retryCount - 1 Then
                    Exit For
                End If
                Threading.Thread.Sleep(msWaitBeforeEachRetry)
            End Try
        Next
        GetActiveLayoutName = ""
    End Function

    Public Function GetObjectLayoutName() As String
        Dim oObject As Object

        ' Returns the name of the first layout the collection yields; the code after this loop
        ' runs only when the collection is empty.
        For Each oObject In m_oAcadApp.ActiveDocument.Layouts

            GetObjectLayoutName = oObject.Name

            Exit Function

        Next

        Dim oLayouts As Object
        oLayouts = m_oAcadApp.ActiveDocument.Layouts

        Dim nIndex As Integer

        For nIndex = 1 To oLayouts.count
            Debugger.Break()
            m_oAcadApp.ActiveDocument.ActiveLayout = oLayouts(nIndex - 1)

            Dim Layout As Object = New System.Runtime.InteropServices.DispatchWrapper(Nothing) 'must be variant
            m_oAcadApp.ActiveDocument.ActiveLayout(Layout)
        Next


        Return ""

    End Function

    Private Sub WaitApplicationQuiescent()

        Dim nCountSleep As Integer

        ' Polling happens only while at least one document is open.
        If m_oAcadApp.Documents.Count <> 0 Then

            nCountSleep = 0

            ' Checks once per 100 ms sleep and stops early once the application is quiescent;
            ' otherwise it gives up after 601 sleeps, about 60 seconds.
            Do Until nCountSleep > 600

                If m_oAcadApp.GetAcadState.IsQuiescent = False Then

                    Threading.Thread.Sleep(100)

                    nCountSleep = nCountSleep + 1

                Else
                    Exit Do
                End If

            Loop

        End If

    End Sub

    ''' <summary>
    ''' Signature of the ClassMessage event that List_XData raises with per-entity progress text.
    ''' </summary>
    Public Delegate Sub clsAcadLateBind_ClassMessageEventHandler(ByVal sText As String)

End Class
