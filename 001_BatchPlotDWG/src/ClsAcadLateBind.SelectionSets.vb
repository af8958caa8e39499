' Builds AutoCAD selection sets through late-bound COM calls on the active document, and uses them
' to find block attributes whose tags are listed in a caller's table. CreateSSet deletes any set
' with the same name, adds a fresh one and fills it by on-screen picking or by a selection mode.
' The selection can be filtered by DXF group-code/value pairs, and the whole attempt is retried on
' failure; CreateSSetOLD is the single-attempt form. SearchAttributeByTag calls CreateSSet twice
' under the same name, first for model-space INSERT entities and then for paper-space ones, so the
' second call deletes the first set. Each matched tag is written to a results table and its row is
' deleted from the search table.
Partial Public Class ClsAcadLateBind

    ''' <summary>
    ''' Returns the filled set and its Count through iCountObjectsReturned, or Nothing with a count
    ''' of 0 when every attempt fails. varFilter holds alternating group code and value: 67, 0, 0,
    ''' "INSERT" gives types {67, 0} and data {0, "INSERT"}.
    ''' </summary>
    Public Function CreateSSet(bUserSelect As Boolean, sSSNameInput As String, iMode As Integer, ByRef iCountObjectsReturned As Integer, ParamArray varFilter() As Object) As Object

        Dim i As Integer
        ' An exception anywhere in an attempt (deleting, adding or selecting) restarts the whole
        ' attempt. There are five tries with a 300 ms sleep between them and none after the last,
        ' so at most about 1.2 s of waiting.
        Dim sMaxAttempts As Integer = 5
        Dim sAttemptPauseMs As Integer = 300
        For i = 0 To sMaxAttempts - 1
            Try
                'find and delete existing
                Dim oSsetsExisting As Object = m_oActiveDoc.SelectionSets
                Dim oSsetEx As Object
                ' Removing a same-named set first lets the Add below reuse the name on every call.
                For Each oSsetEx In oSsetsExisting
                    If oSsetEx.Name = sSSNameInput Then
                        oSsetsExisting.Item(sSSNameInput).Delete()
                        Exit For
                    End If
                Next oSsetEx

                Dim oSset As Object = oSsetsExisting.Add(sSSNameInput)
                Dim j As Integer = 0

                Dim sFilTypes() As Short
                Dim sFilData() As Object
                Dim sFilCnt As Integer
                ' An empty ParamArray has UBound -1, so the selection runs with no filter.
                If UBound(varFilter) = -1 Then
                    If bUserSelect = True Then  'allow users to use screen to select objects
                        oSset.SelectOnScreen()
                    Else
                        oSset.Select(iMode)
                    End If
                Else
                    'load filter arrays
                    sFilCnt = (UBound(varFilter) + 1) / 2 - 1
                    ReDim sFilTypes(sFilCnt)
                    ReDim sFilData(sFilCnt)
                    sFilCnt = 0
                    For j = 0 To UBound(varFilter) Step 2
                        ' Group codes go into the Short array that the filtered Select and
                        ' SelectOnScreen calls take, paired by index with the values in sFilData.
                        sFilTypes(sFilCnt) = CInt(varFilter(j))
                        sFilData(sFilCnt) = varFilter(j + 1)
                        sFilCnt = sFilCnt + 1
                    Next j

                    If bUserSelect = True Then  'allow users to use screen to select objects
                        oSset.SelectOnScreen(sFilTypes, sFilData)
                    Else
                        ' The two omitted arguments are the selection points; the filter arrays
                        ' follow them.
                        oSset.Select(iMode, , , sFilTypes, sFilData)
                    End If

                End If
                ' A count of zero is still a success and returns the empty set without retrying.
                iCountObjectsReturned = oSset.Count
                Return oSset
            Catch ex As System.Exception
                ' The last failed attempt leaves the loop without sleeping.
                If i = sMaxAttempts - 1 Then Exit For
                Threading.Thread.Sleep(sAttemptPauseMs)
            End Try
        Next i
        ' Reached only after every attempt has thrown.
        iCountObjectsReturned = 0
        Return Nothing

    End Function


    ''' <summary>
    ''' Runs the same steps as CreateSSet in one attempt: the first exception gives Nothing and a
    ''' count of 0.
    ''' </summary>
    Public Function CreateSSetOLD(bUserSelect As Boolean, sSSNameInput As String, iMode As Integer, ByRef iCountObjectsReturned As Integer, ParamArray varFilter() As Object) As Object
        Try
            'find and delete existing
            Dim oSsetsExisting As Object = m_oActiveDoc.SelectionSets
            Dim oSsetEx As Object
            For Each oSsetEx In oSsetsExisting
                If oSsetEx.Name = sSSNameInput Then
                    oSsetsExisting.Item(sSSNameInput).Delete()
                    Exit For
                End If
            Next oSsetEx

            Dim oSset As Object = oSsetsExisting.Add(sSSNameInput)
            Dim j As Integer = 0

            Dim sFilTypes() As Short
            Dim sFilData() As Object
            Dim sFilCnt As Integer
            If UBound(varFilter) = -1 Then
                If bUserSelect = True Then  'allow users to use screen to select objects
                    oSset.SelectOnScreen()
                Else
                    oSset.Select(iMode)
                End If
            Else
                'load filter arrays
                sFilCnt = (UBound(varFilter) + 1) / 2 - 1
                ReDim sFilTypes(sFilCnt)
                ReDim sFilData(sFilCnt)
                sFilCnt = 0
                For j = 0 To UBound(varFilter) Step 2
                    sFilTypes(sFilCnt) = CInt(varFilter(j))
                    sFilData(sFilCnt) = varFilter(j + 1)
                    sFilCnt = sFilCnt + 1
                Next j

                If bUserSelect = True Then  'allow users to use screen to select objects
                    oSset.SelectOnScreen(sFilTypes, sFilData)
                Else
                    oSset.Select(iMode, , , sFilTypes, sFilData)
                End If

            End If
            iCountObjectsReturned = oSset.Count
            Return oSset
        Catch ex As System.Exception
            iCountObjectsReturned = 0
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' Calls CreateSSet with a spread of filters: 67 with 0 or 1, entity type 0, layer 8 with a
    ''' wildcard, block name 2 and their combinations, plus screen picking. The 0/1 first arguments
    ''' convert to False/True, reused names delete the previous set, and every result is discarded.
    ''' </summary>
    Public Sub CreateSSetTest()
        Dim iCountObjectsReturned As Integer
        Me.CreateSSet(0, "oSset", acSelectionSetAll, iCountObjectsReturned, 67, 1)
        Me.CreateSSet(0, "oSset", acSelectionSetAll, iCountObjectsReturned, 67, 0)
        Me.CreateSSet(0, "oSset", acSelectionSetAll, iCountObjectsReturned, 67, 0, 0, "INSERT")
        Me.CreateSSet(0, "oSset", acSelectionSetAll, iCountObjectsReturned, 67, 1, 0, "INSERT")
        Me.CreateSSet(0, "oSset", acSelectionSetAll, iCountObjectsReturned, 0, "INSERT")
        Me.CreateSSet(0, "oSset2", acSelectionSetAll, iCountObjectsReturned)
        Me.CreateSSet(1, "oSset3", acSelectionSetWindow, iCountObjectsReturned)
        Me.CreateSSet(0, "oSset4", acSelectionSetAll, iCountObjectsReturned, 8, "L*", 0, "LWPOLYLINE")
        Me.CreateSSet(1, "oSset4", acSelectionSetAll, iCountObjectsReturned, 8, "L*", 0, "LWPOLYLINE")
        Me.CreateSSet(0, "oSset4", acSelectionSetAll, iCountObjectsReturned, 0, "TEXT")
        Me.CreateSSet(0, "oSset4", acSelectionSetAll, iCountObjectsReturned, 0, "INSERT", 2, "ti1*")
        Me.CreateSSet(0, "oSset4", acSelectionSetAll, iCountObjectsReturned, 0, "LWPOLYLINE")

    End Sub

    ''' <summary>
    ''' For each attribute tag found in the Tag column of dtAttributeValueAndTag, adds a row of file
    ''' name, tag, current text and a flag to dtReplaceDataResults. The flag says whether the text
    ''' equals the row's SearchValue. The tag is counted in iTextMatches, which is added to and
    ''' never reset, and its search row is deleted. Returns True if any tag matched.
    ''' </summary>
    Public Function SearchAttributeByTag(ByRef sFileName As String, ByRef iTextMatches As Integer, ByRef dtAttributeValueAndTag As DataTable,
                                         ByVal bModelSpaceAttributes As Boolean, bPaperSpaceAttributes As Boolean, ByRef dtReplaceDataResults As DataTable,
                                         ByRef s_btnExit_Text As String) As Boolean

        'arrAttributeValueAndTags have rows with duplicate values, dont work

        Dim oSSet As Object
        Dim iCountObjectsReturned As Integer
        Dim oEnt As Object
        Dim bSearchMatch As Boolean = False

        Dim oAttThisEnt As Object
        Dim oAttConsThisEnt As Object
        Dim j As Long

        ' Model space is selected with group 67 = 0 and entity type INSERT.
        If bModelSpaceAttributes = True Then
            oSSet = CreateSSet(0, "oSset", acSelectionSetAll, iCountObjectsReturned, 67, 0, 0, "INSERT")
            ' No set could be built: no model-space match, paper space is still searched.
            If oSSet Is Nothing Then GoTo SearchAttributes
            For Each oEnt In oSSet
                ' The exit text is read before each entity; "Exit" returns at once with the
                ' matches found so far and skips paper space.
                If s_btnExit_Text = "Exit" Then Return bSearchMatch

                If oEnt.ObjectName = "AcDbBlockReference" Then
                    If oEnt.HasAttributes Then
                        oAttThisEnt = oEnt.GetAttributes
                        'txt/mtext objects
                        For j = LBound(oAttThisEnt) To UBound(oAttThisEnt)
                            ' Single quotes in the tag are doubled so it stays inside the quoted
                            ' literal of the DataTable filter: tag A'B becomes 'A''B'.
                            Dim attDr() As DataRow = dtAttributeValueAndTag.Select("Tag = '" + Replace(oAttThisEnt(j).TagString, "'", "''") + "'")
                            ' Exactly one live row must match; a tag with no row or with two or
                            ' more is skipped. Select leaves out rows marked deleted, so after the
                            ' delete below, the same tag on a later block is not reported again.
                            If attDr.Length = 1 Then
                                iTextMatches += 1
                                bSearchMatch = True
                                dtReplaceDataResults.Rows.Add(sFileName, oAttThisEnt(j).TagString, oAttThisEnt(j).TextString,
                                                              CBool(IIf(oAttThisEnt(j).TextString = attDr(0).Item("SearchValue"), True, False)))
                                attDr(0).Delete()
                                dtAttributeValueAndTag.EndInit()
                            End If
                        Next j

                        ' Constant attributes are checked the same way against the same table,
                        ' after the ordinary ones.
                        oAttConsThisEnt = oEnt.GetConstantAttributes
                        For j = LBound(oAttConsThisEnt) To UBound(oAttConsThisEnt)
                            Dim attDr() As DataRow = dtAttributeValueAndTag.Select("Tag = '" + Replace(oAttConsThisEnt(j).TagString, "'", "''") + "'")
                            If attDr.Length = 1 Then
                                iTextMatches += 1
                                bSearchMatch = True
                                dtReplaceDataResults.Rows.Add(sFileName, oAttConsThisEnt(j).TagString, oAttConsThisEnt(j).TextString,
                                                              CBool(IIf(oAttConsThisEnt(j).TextString = attDr(0).Item("SearchValue"), True, False)))
                                attDr(0).Delete()
                                dtAttributeValueAndTag.EndInit()
                            End If
                        Next j
                    End If
                End If
                ' When the search table has no rows left, the rest of model space is skipped and
                ' the paper-space search runs.
                If dtAttributeValueAndTag.Rows.Count < 1 Then GoTo SearchAttributes
            Next
        End If

' Reached after the model-space loop, or directly when model space is off or its set could not be
' built.
SearchAttributes:
        If bPaperSpaceAttributes = True Then
            ' Reusing the name "oSset" makes CreateSSet delete the model-space set before building
            ' the paper-space one (67 = 1).
            oSSet = CreateSSet(0, "oSset", acSelectionSetAll, iCountObjectsReturned, 67, 1, 0, "INSERT")
            ' Without a paper-space set, whatever model space found is returned.
            If oSSet Is Nothing Then Return bSearchMatch
            For Each oEnt In oSSet
                If s_btnExit_Text = "Exit" Then Return bSearchMatch

                If oEnt.ObjectName = "AcDbBlockReference" Then
                    If oEnt.HasAttributes Then
                        oAttThisEnt = oEnt.GetAttributes
                        'txt/mtext objects
                        For j = LBound(oAttThisEnt) To UBound(oAttThisEnt)
                            Dim attDr() As DataRow = dtAttributeValueAndTag.Select("Tag = '" + Replace(oAttThisEnt(j).TagString, "'", "''") + "'")
                            If attDr.Length = 1 Then
                                iTextMatches += 1
                                bSearchMatch = True
                                dtReplaceDataResults.Rows.Add(sFileName, oAttThisEnt(j).TagString, oAttThisEnt(j).TextString,
                                                              CBool(IIf(oAttThisEnt(j).TextString = attDr(0).Item("SearchValue"), True, False)))
                                attDr(0).Delete()
                                dtAttributeValueAndTag.EndInit()
                            End If
                        Next j

                        oAttConsThisEnt = oEnt.GetConstantAttributes
                        For j = LBound(oAttConsThisEnt) To UBound(oAttConsThisEnt)
                            Dim attDr() As DataRow = dtAttributeValueAndTag.Select("Tag = '" + Replace(oAttConsThisEnt(j).TagString, "'", "''") + "'")
                            If attDr.Length = 1 Then
                                iTextMatches += 1
                                bSearchMatch = True
                                dtReplaceDataResults.Rows.Add(sFileName, oAttConsThisEnt(j).TagString, oAttConsThisEnt(j).TextString,
                                                              CBool(IIf(oAttConsThisEnt(j).TextString = attDr(0).Item("SearchValue"), True, False)))
                                attDr(0).Delete()
                                dtAttributeValueAndTag.EndInit()
                            End If
                        Next j
                    End If
                End If
                ' An empty search table ends the paper-space loop early.
                If dtAttributeValueAndTag.Rows.Count < 1 Then Exit For
            Next
        End If
        Return bSearchMatch
    End Function

End Class
