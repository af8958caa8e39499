' Inserts one reference of each block definition in the active drawing that passes the filters,
' placing it in the active space and stacking the references downward in a column separated by a
' given offset. Each reference can be labelled with its name. Nameless and empty definitions bring
' up message boxes that let the user rename, delete or skip them. When dynamic expansion is on,
' the reference is replaced by one copy per allowed value of each visible, editable dynamic
' property, laid out to the right on the same row with optional value labels. Spacing depends on
' position state carried between iterations (the previous block's bottom and the previous copy's
' right edge), and at the end the inserted and skipped counts are written to the Status column of
' the first dtFiles row.
Partial Public Class ClsAcadLateBind

    ''' <summary>
    ''' Returns an empty string on success, or the message of an exception caught outside the
    ''' per-block handling. The offsets and text heights are in drawing units, and a height of zero
    ''' or less suppresses the matching labels without changing placement.
    ''' </summary>
    Public Function Insert_All_Blocks(ByRef dtFiles As DataTable,
                              ByRef txtInsertAllBlocks_OffsetBetweenBlocks As String,
                              ByRef txtInsertAllBlocks_OffsetBetweenBlocksAndBlocksNames As String,
                              ByRef txtInsertAllBlocks_OffsetBetweenDynamicBlocksStates As String,
                              ByRef chkInsertAllBlocks_SkipStarBlocks As CheckBox,
                              ByRef chkInsertAllBlocks_InsertTextWithBlockNames As CheckBox,
                              ByRef chkInsertAllBlocks_InsertDynamicBlocksInAllTheirStates As CheckBox,
                              ByRef chkInsertAllBlocks_InsertDynStatesNames As CheckBox,
                              ByVal dHeight_BlockName As Double,
                              ByVal dHeight_BlockState As Double) As String
        ' Counters for the summary: i counts inserted references and j counts XRef definitions. k
        ' counts names containing "*" while skipping is on, l counts names containing "|", and m
        ' counts blocks skipped by a No answer or a deletion. A layout definition that is not an
        ' XRef increases none of them.
        Dim i As Integer = 0
        Dim j As Integer = 0
        Dim k As Integer = 0
        Dim l As Integer = 0
        Dim m As Integer = 0
        Dim blnSkip As Boolean
        Dim Added = Nothing
        Dim strErrMsg As String
        Dim acadBlock = Nothing

        ' BasePoint starts at the origin and only its Y changes, carrying the insertion Y of the
        ' last placed block so the next one is positioned relative to it.
        Dim BasePoint(0 To 2) As Double
        Dim InsertionPoint(0 To 2) As Double

        Dim AddedInsertionPoint As Object
        Dim retPoint1 = Nothing
        Dim retPoint2 = Nothing

        Dim dOffsetBetweenBlocks As Double
        Dim dOffsetBetweenBlocksAndBlocksNames As Double
        Dim dOffsetBetweenDynamicBlocksStates As Double

        ' CDbl runs before the Try, so text that does not convert to a number throws to the caller
        ' instead of coming back as the returned message.
        dOffsetBetweenBlocks = CDbl(txtInsertAllBlocks_OffsetBetweenBlocks)
        dOffsetBetweenBlocksAndBlocksNames = CDbl(txtInsertAllBlocks_OffsetBetweenBlocksAndBlocksNames)
        dOffsetBetweenDynamicBlocksStates = CDbl(txtInsertAllBlocks_OffsetBetweenDynamicBlocksStates)

        ' All name labels share one X, the base X (0 here) plus the name offset; only their Y and
        ' Z are updated per block.
        InsertionPoint(0) = BasePoint(0) + dOffsetBetweenBlocksAndBlocksNames
        InsertionPoint(1) = BasePoint(1)
        InsertionPoint(2) = BasePoint(2)

        ' Holds the minimum Y and Z of the previous block's bounding box; starting at 0 puts the
        ' first block's top one offset below the origin.
        Dim BasePointBlockOld(0 To 2) As Object
        BasePointBlockOld(0) = 0
        BasePointBlockOld(1) = 0
        BasePointBlockOld(2) = 0
        Dim BasePointBlockNew(0 To 2) As Double

        Dim ret As Integer = 0
        ' Set once any dynamic-state copy of the current block is inserted; despite its name, it
        ' signals that the original reference should be deleted.
        Dim blnBlockHasBeenDeleted As Boolean

        Try
            For Each acadBlock In ThisDrawing.Blocks

                blnSkip = False
                blnBlockHasBeenDeleted = False
                ret = 0
                ' The number shown is the sum of the counters before this block, so it starts at
                ' 0, and layout definitions never advance it.
                RaiseEvent clsAcadLateBind_ClassMessage("Processing block " &
                                                        CStr(i + j + k + l + m) &
                                                        " of " & CStr(ThisDrawing.Blocks.Count) &
                                                        " (Name: " & acadBlock.Name &
                                                        ")")

                'Verify block is not in paper space
                If InStr(1, acadBlock.Name, "|", CompareMethod.Text) = 0 Then
                    'verify block is not in XRef / blocks in XRef
                    If acadBlock.IsLayout = False And acadBlock.IsXRef = False Then
                        'if IsStarBlock is true, skip blocks that start with "*" (for example "*Model" and "*Paper"). Otherwise create the block
                        If InStr(1, acadBlock.Name, "*", CompareMethod.Text) = 0 Or chkInsertAllBlocks_SkipStarBlocks.Checked = False Then
                            'verify block name is not null (unamed blocks: To handle with later, in a seperate function)
                            If acadBlock.Name = "" Then
                                ret = MsgBox("Block definition found with no name." & vbNewLine &
                                               "Blocks with no name are illegal." & vbNewLine & vbNewLine &
                                               "Do you want to give it a name?",
                                               vbYesNoCancel, "")
                                If ret = vbYes Then
                                    'Populate msgbox with block name suggestion for user
                                    Dim strBlockNameSuggestion As String
                                    Dim strBlockName As String
                                    ' The generated name is offered as the InputBox default and is
                                    ' reused on every re-prompt.
                                    strBlockNameSuggestion = GenerateBlockName("")
                                    strBlockName = InputBox("Block definition found with no name." & vbNewLine &
                                                       "Blocks with no name are illegal." & vbNewLine & vbNewLine &
                                                       "Do you want to give it a name?", , strBlockNameSuggestion)
                                    If strBlockName <> "" Then
                                        ' A non-empty result from GenerateBlockName becomes the
                                        ' block's name, while an empty result re-prompts the user.
                                        ' An empty answer from the user ends the loop with the
                                        ' block still nameless, so it is skipped below.
                                        Do
                                            strBlockName = GenerateBlockName(strBlockName)
                                            If strBlockName <> "" Then
                                                acadBlock.Name = strBlockName
                                                Exit Do
                                            Else
                                                strBlockName = InputBox("Selected block name already exists." & vbNewLine &
                                                                        "Please enter a different name.", , strBlockNameSuggestion)
                                                If strBlockName = "" Then Exit Do
                                            End If
                                        Loop
                                    End If
                                ElseIf ret = vbNo Then
                                    blnSkip = True
                                Else 'vbCancel: do nothing
                                End If
                                ' A block still without a name cannot be inserted, so it is skipped.
                                If acadBlock.Name = "" Then blnSkip = True
                            End If
                            'verify block is not empty
                            If acadBlock.Count = 0 AndAlso ret <> vbCancel Then
                                ' Reached only when the nameless prompt was not cancelled, because
                                ' ret is reset to 0 for each block. A Cancel here leaves blnSkip
                                ' False, so the empty definition still goes on to be inserted.
                                ret = MsgBox(acadBlock.Name & " has no entities. Do you want to delete it?",
                                             vbYesNoCancel, "")
                                If ret = vbYes Then
                                    Try
                                        ' Whether the delete succeeds or throws, the block is
                                        ' skipped and later counted in m.
                                        acadBlock.Delete()
                                        blnSkip = True
                                    Catch ex As Exception
                                        MsgBox("This block is referenced. Unable to delete it.")
                                        blnSkip = True
                                    End Try
                                ElseIf ret = vbNo Then
                                    blnSkip = True
                                Else 'vbCancel: do nothing
                                End If
                            End If

                            If blnSkip = False Then
                                Added = Nothing
                                If ThisDrawing.ActiveSpace = acModelSpace Then 'model space
                                    ' The reference is inserted unscaled and unrotated at
                                    ' BasePoint, which lands it at the previous block's insertion
                                    ' Y before it is moved.
                                    Added = ThisDrawing.ModelSpace.InsertBlock(BasePoint, acadBlock.Name, 1.0, 1.0, 1.0, 0)
                                Else
                                    Added = ThisDrawing.PaperSpace.InsertBlock(BasePoint, acadBlock.Name, 1.0, 1.0, 1.0, 0)
                                End If
                                ' i counts the insertion even if a later step in this Try fails;
                                ' such failures are swallowed and the loop continues with the next
                                ' definition.
                                i += 1
                                Try
                                    retPoint1 = Nothing
                                    retPoint2 = Nothing
                                    Added.GetBoundingBox(retPoint1, retPoint2)

                                    ' Computes the Y shift that puts this block's top one offset
                                    ' below the previous block's bottom. Example with offset 1: A
                                    ' spans -2..3 around its insertion point; New=-|0-3-1|=-4, so
                                    ' A ends at -6..-1 and Old becomes -6. B spans 0..5 and is
                                    ' inserted at -4 with its top at 1; New=-|(-6-1)-1|=-8, so B
                                    ' ends at -12..-7, a gap of 1.
                                    BasePointBlockNew(1) = -Math.Abs((BasePointBlockOld(1) - retPoint2(1)) - dOffsetBetweenBlocks)
                                    BasePointBlockNew(0) = BasePoint(0)
                                    ' Zeroing Y makes the Move a relative shift by New(1) from
                                    ' where the block already sits. i is at least 1 here, so the
                                    ' move always happens.
                                    BasePoint(1) = 0
                                    BasePointBlockNew(2) = BasePoint(2)
                                    If i > 0 Then
                                        Added.Move(BasePoint, BasePointBlockNew)
                                    End If

                                    ' The moved insertion point becomes the anchor row for this
                                    ' block's dynamic-state copies.
                                    AddedInsertionPoint = Added.InsertionPoint
                                    BasePoint(1) = BasePointBlockNew(1)
                                    retPoint1 = Nothing
                                    retPoint2 = Nothing
                                    Added.GetBoundingBox(retPoint1, retPoint2)
                                    ' The bounding box is re-read after the move so the next block
                                    ' is spaced from where this one actually ended.
                                    BasePointBlockOld(1) = retPoint1(1)
                                    BasePointBlockOld(2) = retPoint1(2)

                                    If chkInsertAllBlocks_InsertTextWithBlockNames.Checked Then
                                        'insert block's name
                                        InsertionPoint(1) = retPoint2(1)
                                        ' The label sits at the top of the moved block's bounding
                                        ' box, at the fixed label X.
                                        InsertionPoint(2) = retPoint2(2)
                                        If dHeight_BlockName > 0 Then
                                            If ThisDrawing.ActiveSpace = acModelSpace Then 'model space
                                                ' EffectiveName gives a dynamic block reference's
                                                ' definition name rather than an anonymous one.
                                                ThisDrawing.ModelSpace.AddText(Added.EffectiveName, InsertionPoint, dHeight_BlockName)
                                            Else
                                                ThisDrawing.PaperSpace.AddText(Added.EffectiveName, InsertionPoint, dHeight_BlockName)
                                            End If
                                        End If
                                    End If
                                    ' Lets the form process pending messages so it stays
                                    ' responsive during long runs.
                                    Application.DoEvents()

                                    If chkInsertAllBlocks_InsertDynamicBlocksInAllTheirStates.Checked Then

                                        Dim acadDynamicBlockProperties As Object 'as array
                                        Dim acadDynamicBlockProperty As Object
                                        Dim acadBlockProperties As Object
                                        Dim acadAllowedValues As Object
                                        Dim iDynBlock As Integer
                                        Dim jDynBlock As Integer
                                        Dim acadBlockRef As Object
                                        Dim BasePointDynStateNewTmp(0 To 2) As Double
                                        Dim BasePointDynStateOld(0 To 2) As Object
                                        BasePointDynStateOld(0) = 0
                                        BasePointDynStateOld(1) = 0
                                        BasePointDynStateOld(2) = 0
                                        Dim retPoint1DynState As Object
                                        Dim retPoint2DynState As Object
                                        Dim BasePointDynStateNew(0 To 2) As Double

                                        'Try properties of block and insert block at each state
                                        iDynBlock = -1
                                        ' Properties are read from the original reference.
                                        ' iDynBlock counts every property in this list, shown or
                                        ' not, so it indexes the same property on each copy.
                                        acadDynamicBlockProperties = Added.GetDynamicBlockProperties
                                        For Each acadDynamicBlockProperty In acadDynamicBlockProperties
                                            iDynBlock += 1
                                            If acadDynamicBlockProperty.Show = True Then
                                                If acadDynamicBlockProperty.ReadOnly = False Then
                                                    acadAllowedValues = acadDynamicBlockProperty.AllowedValues
                                                    ' Each allowed value yields one copy; an empty
                                                    ' AllowedValues array has UBound -1 and produces
                                                    ' none.
                                                    For jDynBlock = 0 To UBound(acadAllowedValues)
                                                        ' MODEMACRO shows this progress text in the AutoCAD
                                                        ' status bar until it is cleared after the loop.
                                                        ThisDrawing.SetVariable("MODEMACRO", "Dynamic property: " &
                                                                                iDynBlock + 1 & " of " & UBound(acadDynamicBlockProperties) + 1 & ", " &
                                                                                "Value: " & jDynBlock + 1 &
                                                                                " of " & UBound(acadAllowedValues) + 1)

                                                        'Insert block
                                                        acadBlockRef = Nothing
                                                        If ThisDrawing.ActiveSpace = acModelSpace Then 'model space
                                                            ' Copies are inserted at the original's moved
                                                            ' insertion point, so all states of a block share
                                                            ' its row.
                                                            acadBlockRef = ThisDrawing.ModelSpace.InsertBlock(AddedInsertionPoint, acadBlock.Name, 1.0, 1.0, 1.0, 0)
                                                        Else
                                                            acadBlockRef = ThisDrawing.PaperSpace.InsertBlock(AddedInsertionPoint, acadBlock.Name, 1.0, 1.0, 1.0, 0)
                                                        End If
                                                        ' Any successful insertion marks the original for
                                                        ' deletion after all states are placed.
                                                        If Not acadBlockRef Is Nothing Then blnBlockHasBeenDeleted = True

                                                        'Insert all dynamic blocks properties of a single block (Visibility, HorizontalStretch and VerticalStretch in one block)
                                                        acadBlockProperties = acadBlockRef.GetDynamicBlockProperties

                                                        ' Relies on the copy listing its dynamic properties
                                                        ' in the same order as the original, so the same
                                                        ' index addresses the same property.
                                                        acadBlockProperties(iDynBlock).Value = acadAllowedValues(jDynBlock)

                                                        'Place block in requested location
                                                        retPoint1DynState = Nothing
                                                        retPoint2DynState = Nothing
                                                        acadBlockRef.GetBoundingBox(retPoint1DynState, retPoint2DynState)
                                                        ' The X shift puts this copy's left edge one state
                                                        ' offset right of the previous copy's right edge.
                                                        ' Example with offset 3 and copies spanning -1..2
                                                        ' around X 0: the first copy stays and Old becomes
                                                        ' 2. The next gives |(2-(-1))+3|=6, moving it to
                                                        ' 5..8, a gap of 3.
                                                        BasePointDynStateNewTmp(0) = Math.Abs((BasePointDynStateOld(0) - retPoint1DynState(0)) + dOffsetBetweenDynamicBlocksStates)
                                                        BasePointDynStateNewTmp(1) = AddedInsertionPoint(1)
                                                        BasePointDynStateNewTmp(2) = AddedInsertionPoint(2)
                                                        ' Zeroing X, with Y and Z equal to the target's,
                                                        ' makes the Move a pure X shift.
                                                        AddedInsertionPoint(0) = 0
                                                        BasePointDynStateNewTmp(2) = AddedInsertionPoint(2)

                                                        ' Only the copy for property index 0 with its first
                                                        ' value stays at the original X; if that property is
                                                        ' hidden or read-only, every copy is shifted.
                                                        If iDynBlock > 0 Or jDynBlock > 0 Then
                                                            acadBlockRef.Move(AddedInsertionPoint, BasePointDynStateNewTmp)
                                                        End If

                                                        ' Restores the anchor's X to the column X for the
                                                        ' next copy.
                                                        AddedInsertionPoint(0) = BasePointBlockNew(0)

                                                        retPoint1DynState = Nothing
                                                        retPoint2DynState = Nothing
                                                        acadBlockRef.GetBoundingBox(retPoint1DynState, retPoint2DynState)
                                                        ' The moved copy's right edge is what the next copy
                                                        ' is spaced from. These values carry across all
                                                        ' properties of the same block.
                                                        BasePointDynStateOld(0) = retPoint2DynState(0)
                                                        BasePointDynStateOld(1) = retPoint2DynState(1)
                                                        BasePointDynStateOld(2) = retPoint2DynState(2)

                                                        If chkInsertAllBlocks_InsertDynStatesNames.Checked = True Then
                                                            'insert state name
                                                            BasePointDynStateNew(0) = retPoint1DynState(0)
                                                            BasePointDynStateNew(1) = retPoint1DynState(1)
                                                            BasePointDynStateNew(2) = retPoint1DynState(2)
                                                            If dHeight_BlockState > 0 Then
                                                                If ThisDrawing.ActiveSpace = acModelSpace Then 'model space
                                                                    ThisDrawing.ModelSpace.AddText(acadBlockProperties(iDynBlock).Value,
                                                                                                        BasePointDynStateNew, dHeight_BlockState)
                                                                Else
                                                                    ThisDrawing.PaperSpace.AddText(acadBlockProperties(iDynBlock).Value,
                                                                                                        BasePointDynStateNew, dHeight_BlockState)
                                                                End If
                                                            End If
                                                        End If
                                                    Next
                                                End If
                                            End If
                                        Next

                                        'delete original dynamic block if at least one new block was inserted
                                        If blnBlockHasBeenDeleted = True Then
                                            ' Removes the original so only the per-state copies
                                            ' remain in its row; it stays counted in i.
                                            Added.Delete()
                                        End If

                                    End If

                                Catch ex As Exception
                                End Try
                            Else
                                ' m counts every block skipped by a No answer or a delete (done or failed),
                                ' nameless ones included.
                                m += 1
                            End If
                        Else
                            ' k counts definitions whose name contains "*" anywhere while skipping
                            ' is checked; the summary reports them as anonymous.
                            k += 1
                        End If
                    ElseIf acadBlock.IsXRef = True Then
                        ' j counts XRef definitions only.
                        j += 1
                    End If
                Else
                    ' l counts definitions whose names contain "|", reported as blocks in XRefs.
                    l += 1
                End If
            Next

            ' Only the first row of dtFiles receives the summary, so the table needs at least one
            ' row and a Status column.
            dtFiles.Rows(0).Item("Status") = "Total blocks inserted: " & i &
                                             ", xRefs skipped: " & j &
                                             ", Blocks in xRefs skipped: " & l &
                                             ", Anonymous blocks skipped: " & k &
                                             ", Empty blocks skipped: " & m

            ' Clears the status-bar progress text, then zooms so all inserted geometry is in view.
            ThisDrawing.SetVariable("MODEMACRO", "")
            m_oAcadApp.ZoomExtents()
            strErrMsg = ""
        Catch ex As Exception
            ' An exception here ends the run: the summary is not written and MODEMACRO keeps its
            ' last progress text.
            strErrMsg = ex.Message
        End Try
        Return strErrMsg
    End Function

End Class
