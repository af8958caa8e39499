' Reads block attribute values from a drawing into a caller-owned DataTable, and writes edited
' values from such a table back into the attributes, using late-bound COM calls on the selection
' sets that CreateSSet returns. ListAttributesByBlockName selects block references by name in
' model space, paper space or both, and appends one row per attribute.
' UpdateAttributesByBlockNameAndTag selects the same references and copies the new text from rows
' that match by block name and tag. Both methods check a caller-supplied text for "Exit" between
' references and store any exception in sResultMessage. After a failure they sleep and retry up to
' retryCount times, and they return False when asked to stop or when the retries run out.
Imports System.Data.OleDb
Imports System.IO

Partial Public Class ClsAcadLateBind

    ''' <summary>
    ''' Appends one row per attribute found, with these values in order: the path, the status
    ''' "Pending.", the current time, "M" or "P" for the space, the block's effective name, the tag
    ''' and the text. Rows.Add fills the columns by position, so the table needs at least these
    ''' seven columns in this order. Each space has its own retry loop, so a model-space failure
    ''' sets the failure flag but paper space is still read.
    ''' </summary>
    Public Function ListAttributesByBlockName(ByRef sPathAndFileName As String,
                                            sBlockReferenceNames As String,
                                            ByRef iTextMatches As Integer, ByRef dtBlockAttributeValuesAndTags As DataTable,
                                            bModelSpaceAttributes As Boolean, bPaperSpaceAttributes As Boolean,
                                            ByRef s_btnExit_Text As String, ByRef sResultMessage As String,
                                            Optional retryCount As Integer = 5, Optional msWaitBeforeEachRetry As Integer = 300) As Boolean
        ' Assigning to the function name sets the value that an early Exit Function returns, so a
        ' stop request yields False.
        ListAttributesByBlockName = False
        Dim bFailed As Boolean = False
        If bModelSpaceAttributes Then
            ' With retryCount 5, the attempts run for i = 0 to 4, and a failure on i = 4 marks
            ' this space as failed. A retryCount of 0 or less runs no attempt and leaves the flag
            ' clear.
            For i As Integer = 0 To retryCount - 1
                ' Rows added by a failed attempt are removed before the next one.
                Dim iRowsBefore As Integer = dtBlockAttributeValuesAndTags.Rows.Count
                Try
                    ' Define a selection filter for Block Reference (INSERT) entities, in ModelSpace
                    For Each oBlockReference In CreateSSet(False, "oSset", acSelectionSetAll, Nothing, {67, 0, 2, sBlockReferenceNames})
                        ' Checked before each reference, so a stop request takes effect between
                        ' references, and rows already added stay in the table.
                        If s_btnExit_Text = "Exit" Then
                            Exit Function
                        End If
                        ' Check if the block reference has attributes
                        If oBlockReference.ObjectName = "AcDbBlockReference" AndAlso oBlockReference.HasAttributes Then
                            ' Get the attributes of the block reference
                            Dim attributes As Object = oBlockReference.GetAttributes()
                            ' LBound and UBound walk the returned COM array whatever its lower
                            ' bound is, and each element supplies TagString and TextString.
                            For attrib As Long = LBound(attributes) To UBound(attributes)
                                ' EffectiveName is used so that a dynamic block's row carries the
                                ' name of its block definition rather than an anonymous name.
                                dtBlockAttributeValuesAndTags.Rows.Add(sPathAndFileName, "Pending.", Now, "M", oBlockReference.EffectiveName.ToString, attributes(attrib).TagString, attributes(attrib).TextString)
                            Next
                            ' GetAttributes does not return constant attributes, because they
                            ' belong to the block definition. They are read here and recorded with
                            ' the same columns.
                            Dim constantattributes As Object = oBlockReference.GetConstantAttributes()
                            For attrib As Long = LBound(constantattributes) To UBound(constantattributes)
                                dtBlockAttributeValuesAndTags.Rows.Add(sPathAndFileName, "Pending.", Now, "M", oBlockReference.EffectiveName.ToString, constantattributes(attrib).TagString, constantattributes(attrib).TextString)
                            Next
                        End If
                    Next
                Catch ex As Exception
                    ' The message is overwritten on each failed attempt, so it keeps the text of
                    ' the most recent exception, even if a later attempt succeeds.
                    sResultMessage = ex.ToString
                    ' The final failed attempt sets the failure flag and leaves the loop without
                    ' sleeping.
                    If i = retryCount - 1 Then bFailed = True : Exit For
                    ' All rows appended by this attempt sit at or after index iRowsBefore, so
                    ' removing at that index until the count drops discards them. For example,
                    ' with 10 rows before and 13 now, three rows are removed.
                    While dtBlockAttributeValuesAndTags.Rows.Count > iRowsBefore : dtBlockAttributeValuesAndTags.Rows.RemoveAt(iRowsBefore) : End While
                    Threading.Thread.Sleep(msWaitBeforeEachRetry)
                    Continue For
                End Try
                ' Reached only when the whole set was read without an exception, which ends the
                ' retries for this space.
                Exit For
            Next
        End If
        ' Same steps as for model space, except that code 67 is set to 1 to select paper-space
        ' entities and the space column is marked "P".
        If bPaperSpaceAttributes Then
            For i As Integer = 0 To retryCount - 1
                Dim iRowsBefore As Integer = dtBlockAttributeValuesAndTags.Rows.Count
                Try
                    ' Define a selection filter for Block Reference (INSERT) entities, in PaperSpace
                    For Each oBlockReference In CreateSSet(False, "oSset", acSelectionSetAll, Nothing, {67, 1, 2, sBlockReferenceNames})
                        If s_btnExit_Text = "Exit" Then
                            Exit Function
                        End If
                        ' Check if the block reference has attributes
                        If oBlockReference.ObjectName = "AcDbBlockReference" AndAlso oBlockReference.HasAttributes Then
                            ' Get the attributes of the block reference
                            Dim attributes As Object = oBlockReference.GetAttributes()
                            For attrib As Long = LBound(attributes) To UBound(attributes)
                                dtBlockAttributeValuesAndTags.Rows.Add(sPathAndFileName, "Pending.", Now, "P", oBlockReference.EffectiveName.ToString, attributes(attrib).TagString, attributes(attrib).TextString)
                            Next

                            Dim constantattributes As Object = oBlockReference.GetConstantAttributes()
                            For attrib As Long = LBound(constantattributes) To UBound(constantattributes)
                                dtBlockAttributeValuesAndTags.Rows.Add(sPathAndFileName, "Pending.", Now, "P", oBlockReference.EffectiveName.ToString, constantattributes(attrib).TagString, constantattributes(attrib).TextString)
                            Next
                        End If
                    Next
                Catch ex As Exception
                    sResultMessage = ex.ToString
                    If i = retryCount - 1 Then bFailed = True : Exit For
                    While dtBlockAttributeValuesAndTags.Rows.Count > iRowsBefore : dtBlockAttributeValuesAndTags.Rows.RemoveAt(iRowsBefore) : End While
                    Threading.Thread.Sleep(msWaitBeforeEachRetry)
                    Continue For
                End Try
                Exit For
            Next
        End If
        ' True when each requested space was read without a failure left.
        ListAttributesByBlockName = Not bFailed
    End Function
    ''' <summary>
    ''' For each attribute of each matching reference, looks up rows with the same effective block
    ''' name and tag and a non-empty new text. No match counts as not found. One match sets the
    ''' text, calls Update, and marks the row "Value changed.". More than one match throws. Both
    ''' spaces share one retry loop, so a paper-space failure repeats the model-space pass as well.
    ''' The table needs the named columns used in the filter and assignments.
    ''' </summary>
    Public Function UpdateAttributesByBlockNameAndTag(ByRef sPathAndFileName As String,
                                                        sBlockReferenceNames As String,
                                                        ByRef iAttributeTagFound As Integer,
                                                        ByRef iAttributeTagNotFound As Integer,
                                                        ByRef dtBlockAttributeValuesAndTags As DataTable,
                                                        bModelSpaceAttributes As Boolean,
                                                        bPaperSpaceAttributes As Boolean,
                                                        ByRef s_btnExit_Text As String,
                                                        ByRef sResultMessage As String,
                                                        Optional retryCount As Integer = 5,
                                                        Optional msWaitBeforeEachRetry As Integer = 300) As Boolean
        UpdateAttributesByBlockNameAndTag = False
        ' Becomes True only after every requested space finishes without an exception, and it is
        ' returned when the retries are used up.
        Dim bDone As Boolean = False
        For i As Integer = 0 To retryCount - 1
            bDone = False
            ' The counters restart on each attempt, so they count only the last pass, not the sum
            ' of all retried passes.
            iAttributeTagNotFound = 0
            iAttributeTagFound = 0
            Try
                If bModelSpaceAttributes Then
                    ' Define a selection filter for Block Reference (INSERT) entities, in ModelSpace
                    Dim oMSblockReferenceSet = CreateSSet(False, "oSset", acSelectionSetAll, Nothing, {67, 0, 2, sBlockReferenceNames})
                    ' When there is no set, model space is skipped without an error and paper
                    ' space is still processed.
                    If Not oMSblockReferenceSet Is Nothing Then
                        For Each oMSblockReference As Object In oMSblockReferenceSet
                            ' A stop request returns the False set above, even if some attributes
                            ' have already been changed.
                            If s_btnExit_Text = "Exit" Then
                                Exit Function
                            End If
                            ' Check if the block reference has attributes
                            If oMSblockReference.ObjectName = "AcDbBlockReference" AndAlso oMSblockReference.HasAttributes Then
                                ' Get the attributes of the block reference
                                Dim attributes As Object = oMSblockReference.GetAttributes()
                                For attrib As Long = LBound(attributes) To UBound(attributes)
                                    ' See if we find an entry for this block in our data table
                                    Dim dataRows As DataRow() = dtBlockAttributeValuesAndTags.Select(" [Block Name] = '" & Replace(oMSblockReference.EffectiveName.ToString, "'", "''") & "' AND [Attribute Tag] = '" + Replace(CStr(attributes(attrib).TagString), "'", "''") + "' AND [New Attribute Text] <> '' ")
                                    If dataRows.Length = 0 Then
                                        iAttributeTagNotFound += 1
                                    ElseIf dataRows.Length = 1 Then
                                        iAttributeTagFound += 1
                                        ' The table value is assigned through late binding to the
                                        ' COM attribute's TextString. Update then applies the
                                        ' change to the drawing object.
                                        attributes(attrib).TextString = dataRows(0)("New Attribute Text")
                                        attributes(attrib).Update()
                                        ' The matched row also records the current drawing's path,
                                        ' showing which file the value was applied to.
                                        dataRows(0)("Path and File Name") = sPathAndFileName
                                        dataRows(0)("Status") = "Value changed."
                                    Else
                                        ' Thrown inside the Try, so the catch below retries it
                                        ' like any other failure. The table does not change
                                        ' between attempts, so each retry meets the same duplicate
                                        ' until the attempts run out.
                                        Throw New Exception("Error: there should be a maximum of one attribute for: " & sPathAndFileName & ", " & oMSblockReference.EffectiveName.ToString & ", " + attributes(attrib).TagString)
                                    End If
                                Next
                                ' Constant attributes are looked up and updated the same way as
                                ' the regular attributes above.
                                Dim constantattributes As Object = oMSblockReference.GetConstantAttributes()
                                For attrib As Long = LBound(constantattributes) To UBound(constantattributes)
                                    ' See if we find an entry for this block in our data table
                                    Dim dataRows As DataRow() = dtBlockAttributeValuesAndTags.Select(" [Block Name] = '" & Replace(oMSblockReference.EffectiveName.ToString, "'", "''") & "' AND [Attribute Tag] = '" + Replace(CStr(constantattributes(attrib).TagString), "'", "''") + "' AND [New Attribute Text] <> '' ")
                                    If dataRows.Length = 0 Then
                                        iAttributeTagNotFound += 1
                                    ElseIf dataRows.Length = 1 Then
                                        iAttributeTagFound += 1
                                        constantattributes(attrib).TextString = dataRows(0)("New Attribute Text")
                                        constantattributes(attrib).Update()
                                        dataRows(0)("Status") = "Value changed."
                                    Else
                                        Throw New Exception("Error: there should be a maximum of one attribute for: " & sPathAndFileName & ", " & oMSblockReference.EffectiveName.ToString & ", " + constantattributes(attrib).TagString)
                                    End If
                                Next
                            End If
                        Next
                    End If
                End If

                ' Runs in the same attempt after model space, with code 67 set to 1 to select
                ' paper-space references.
                If bPaperSpaceAttributes Then
                    ' Define a selection filter for Block Reference (INSERT) entities, in PaperLayout
                    Dim oPSblockReferenceSet = CreateSSet(False, "oSset", acSelectionSetAll, Nothing, {67, 1, 2, sBlockReferenceNames})
                    If Not oPSblockReferenceSet Is Nothing Then
                        For Each oPSblockReference As Object In oPSblockReferenceSet
                            ' Same stop check as in model space, returning False between
                            ' references.
                            If s_btnExit_Text = "Exit" Then Exit Function
                            ' Check if the block reference has attributes
                            If oPSblockReference.ObjectName = "AcDbBlockReference" AndAlso oPSblockReference.HasAttributes Then
                                ' Get the attributes of the block reference
                                Dim attributes As Object = oPSblockReference.GetAttributes()
                                For attrib As Long = LBound(attributes) To UBound(attributes)
                                    ' See if we find an entry for this block in our data table
                                    Dim dataRows As DataRow() = dtBlockAttributeValuesAndTags.Select(" [Block Name] = '" & Replace(oPSblockReference.EffectiveName.ToString, "'", "''") & "' AND [Attribute Tag] = '" + Replace(CStr(attributes(attrib).TagString), "'", "''") + "' AND [New Attribute Text] <> '' ")
                                    If dataRows.Length = 0 Then
                                        iAttributeTagNotFound += 1
                                    ElseIf dataRows.Length = 1 Then
                                        iAttributeTagFound += 1
                                        attributes(attrib).TextString = dataRows(0)("New Attribute Text")
                                        attributes(attrib).Update()
                                        dataRows(0)("Status") = "Value changed."
                                    Else
                                        Throw New Exception("Error: there should be a maximum of one attribute for: " & sPathAndFileName & ", " & oPSblockReference.EffectiveName.ToString & ", " + attributes(attrib).TagString)
                                    End If
                                Next
                                Dim constantattributes As Object = oPSblockReference.GetConstantAttributes()
                                For attrib As Long = LBound(constantattributes) To UBound(constantattributes)
                                    ' See if we find an entry for this block in our data table
                                    Dim dataRows As DataRow() = dtBlockAttributeValuesAndTags.Select(" [Block Name] = '" & Replace(oPSblockReference.EffectiveName.ToString, "'", "''") & "' AND [Attribute Tag] = '" + Replace(CStr(constantattributes(attrib).TagString), "'", "''") + "' AND [New Attribute Text] <> '' ")
                                    If dataRows.Length = 0 Then
                                        iAttributeTagNotFound += 1
                                    ElseIf dataRows.Length = 1 Then
                                        iAttributeTagFound += 1
                                        constantattributes(attrib).TextString = dataRows(0)("New Attribute Text")
                                        constantattributes(attrib).Update()
                                        dataRows(0)("Status") = "Value changed."
                                    Else
                                        Throw New Exception("Error: there should be a maximum of one attribute for: " & sPathAndFileName & ", " & oPSblockReference.EffectiveName.ToString & ", " + constantattributes(attrib).TagString)
                                    End If
                                Next
                            End If
                        Next
                    End If
                End If
            Catch ex As Exception
                ' Attributes changed and rows marked before the exception keep those changes,
                ' because nothing is undone before the retry.
                sResultMessage = ex.ToString
                ' With no attempts left, the loop ends and bDone stays False, so the caller sees a
                ' failure along with the last error text.
                If i = retryCount - 1 Then Exit For
                Threading.Thread.Sleep(msWaitBeforeEachRetry)
                Continue For
            End Try
            ' Reached only after a pass through every requested space that raised no exception.
            bDone = True
            Exit For
        Next
        Return bDone
    End Function
End Class
