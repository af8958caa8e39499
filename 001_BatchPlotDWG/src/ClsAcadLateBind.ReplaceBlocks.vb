Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.IO
Imports System.Runtime.InteropServices

Partial Public Class ClsAcadLateBind

    'Event to send messages to the main module

#Region "Block Commands"
    Function Replace_Blocks(ByRef dtFiles_Reults As DataTable,
                                        ByVal sSourceFileName As String,
                                        ByRef chkReplaceBlocks_ModelSpace As CheckBox,
                                        ByRef chkReplaceBlocks_AllPaperSpaces As CheckBox,
                                        ByRef radReplaceBlocks_PreserveExistingAttValues As RadioButton,
                                        ByRef chkReplaceBlocks_DeleteMatchedReferences As CheckBox,
                                        ByRef chkReplaceBlocks_DeleteMatchedDefinitions As CheckBox,
                                        ByRef chkReplaceBlocks_PreserveDynamicPropValues As CheckBox,
                                        ByRef txtReplaceBlocks_Suffix As String) As String
        'PURPOSE:   Replace selected blocks from source drawing

        Dim acadSourceDoc As Object
        Dim lngCOunter, lngCounter2 As Long

        acadSourceDoc = Nothing
        'Find the source drawing
        For Each doc In m_oAcadApp.Documents
            ' The match needs the full path with a backslash between folder and file name, and
            ' ignores case. An unsaved or differently spelled path leaves acadSourceDoc as Nothing
            ' and ends in the "should be open" message.
            If UCase(sSourceFileName) = UCase(doc.Path & "\" & doc.Name) Then
                acadSourceDoc = doc
                Exit For
            End If
        Next

        If Not acadSourceDoc Is Nothing Then
            ' This compares object references, so the same drawing open as both source and target
            ' is refused before anything is copied or deleted.
            If Not acadSourceDoc Is m_oActiveDoc Then 'Source and target should be different
                'Get custom selection set
                Dim oSSet As Object
                Dim iTotalCount As Integer

                oSSet = CreateSSet(False, "oSset", acSelectionSetAll, iTotalCount, 0, "INSERT")

                ' Index 0 of each of these arrays is an unused placeholder. Every loop over them
                ' starts at LBound + 1, and new entries are appended with ReDim Preserve.
                Dim Blks_to_Del_Names(0) As String 'To store the block names to be deleted (the target's definitions, renamed with the suffix)
                Dim Blks_to_Insert_Names(0) As String 'Names of the block definitions copied from source, used for inserting
                Dim Blks_to_Replace(0) As Object
                Dim oBlkRef
                Dim Blks_to_Replace_temp(0) As Object
                Dim strBlockName As String
                Dim objLayout As Object
                Dim lngCOunter_Replace_Blocks As Long
                Dim Blk_Must_be_Copied As Long = 0
                Dim Blk_already_Copied As Long = 0

                ' An empty selection set skips all processing and returns the "No blocks found"
                ' text instead of an empty string.
                If oSSet.Count > 0 Then
                    For Each oBlkRef In oSSet

                        'Create row for report
                        Dim rowBlockName As DataRow = dtFiles_Reults.Rows.Add()
                        lngCOunter_Replace_Blocks += 1
                        RaiseEvent clsAcadLateBind_ClassMessage("Analyzing block " & lngCOunter_Replace_Blocks & " of " & oSSet.Count & " (Name: " & oBlkRef.Name & ")")

                        'Report block reference name
                        rowBlockName("Path and File Name") = GetActiveDocFullName()
                        ' This stays "Read OK." for every row, including skipped ones. Only a
                        ' block missing from the source drawing overwrites it.
                        rowBlockName("Status") = "Read OK."
                        rowBlockName("Date") = Now 'Date of reading
                        rowBlockName("Block reference name") = oBlkRef.Name 'Active document


                        ' The owner is the space block, for example *Model_Space or *Paper_Space.
                        ' The MODEL/PAPER tests below depend on this name.
                        rowBlockName("Model or Paper Space") = m_oActiveDoc.ObjectIdToObject(oBlkRef.OwnerID).Name 'Active document
                        rowBlockName("Layer") = oBlkRef.Layer
                        objLayout = ThisDrawing.ObjectIdToObject(oBlkRef.OwnerID)
                        'Only process blocks that are in paper space "*PAPER_SPACE*"
                        'OR in model space "*MODEL_SPACE*"

                        If (InStr(1, UCase(objLayout.Name), "MODEL", CompareMethod.Text) > 0 And chkReplaceBlocks_ModelSpace.Checked) Or
                        (InStr(1, UCase(objLayout.Name), "PAPER", CompareMethod.Text) > 0 And chkReplaceBlocks_AllPaperSpaces.Checked) Then
                            ' References whose name contains a colon are never processed and keep
                            ' their "Read OK." status.
                            If InStr(1, oBlkRef.Name, ":", CompareMethod.Text) <= 0 Then
                                'Check if object is a block reference
                                If oBlkRef.ObjectName = "AcDbBlockReference" Then

                                    'Report block reference name
                                    RaiseEvent clsAcadLateBind_ClassMessage("Processing block " & lngCOunter_Replace_Blocks & " of " & oSSet.Count & " (Name: " & oBlkRef.EffectiveName & ")")
                                    Dim oBlkRef2
                                    ' This is reset for every reference so a definition found for
                                    ' an earlier block is not reused when the source lookup fails.
                                    Blks_to_Replace_temp(0) = Nothing

                                    rowBlockName("Effective name") = oBlkRef.EffectiveName 'Active document

                                    ' A result above 0 is used as an index into
                                    ' Blks_to_Insert_Names. That only holds while
                                    ' Blks_to_Del_Names and Blks_to_Insert_Names are appended
                                    ' together and stay aligned.
                                    Blk_already_Copied = BlockDefAlreadyCopied(Blks_to_Del_Names, oBlkRef.EffectiveName)


                                    'Skip blocks without an effective name
                                    If (oBlkRef.EffectiveName <> "") Then
                                        ' The definition was already copied for an earlier
                                        ' reference, so it is inserted again without another
                                        ' CopyObjects call.
                                        If Blk_already_Copied > 0 Then
                                            Blk_Must_be_Copied += 1

                                            Dim objTest2
                                            objTest2 = oBlkRef.InsertionPoint
                                            If (InStr(1, UCase(objLayout.Name), "MODEL", CompareMethod.Text) > 0) Then 'In case we are dealing with the model, it should be treated differently
                                                ' The new reference gets scale 1 and rotation 0 at
                                                ' the old insertion point. Any other scale or
                                                ' rotation must come from the property copy that
                                                ' follows.
                                                oBlkRef2 = objLayout.InsertBlock(objTest2, Blks_to_Insert_Names(Blk_already_Copied), 1.0, 1.0, 1.0, 0)
                                            Else
                                                oBlkRef2 = objLayout.InsertBlock(objTest2, Blks_to_Insert_Names(Blk_already_Copied), 1.0, 1.0, 1.0, 0)
                                            End If

                                            'Transfer all block properties values (excluding dynamic property values)
                                            CopyAllBlockPropertyValues(oBlkRef, oBlkRef2, chkReplaceBlocks_PreserveDynamicPropValues)

                                            'Transfer all attributes values
                                            If radReplaceBlocks_PreserveExistingAttValues.Checked Then
                                                CopyAllAttributesValues(oBlkRef, oBlkRef2)
                                            End If


                                            ' The old reference is only queued here. It is deleted
                                            ' after the loop, so its properties and attributes can
                                            ' still be read above and the selection set is not
                                            ' changed while it is being enumerated.
                                            ReDim Preserve Blks_to_Replace(UBound(Blks_to_Replace) + 1)
                                            Blks_to_Replace(UBound(Blks_to_Replace)) = oBlkRef
                                        Else

                                            'Check if the source drawing has this block
                                            Try
                                                ' Item throws when the source drawing has no block
                                                ' of that name. The empty Catch leaves the slot as
                                                ' Nothing, which means "not found".
                                                Blks_to_Replace_temp(0) = acadSourceDoc.Blocks.Item(oBlkRef.EffectiveName)
                                            Catch ex As Exception
                                            End Try
                                            If Not Blks_to_Replace_temp(0) Is Nothing Then

                                                Blk_Must_be_Copied += 1
                                                strBlockName = oBlkRef.EffectiveName

                                                ' These two appends must stay together. A name added
                                                ' to only one array would shift the index used for
                                                ' later reuse.
                                                ReDim Preserve Blks_to_Insert_Names(UBound(Blks_to_Insert_Names) + 1)
                                                Blks_to_Insert_Names(UBound(Blks_to_Insert_Names)) = oBlkRef.EffectiveName
                                                ' The target's own definition is kept under the suffixed name, which its
                                                ' references (and so EffectiveName) now carry, before the source's is copied in.
                                                RenameExistingDefinition(strBlockName, txtReplaceBlocks_Suffix)
                                                ReDim Preserve Blks_to_Del_Names(UBound(Blks_to_Del_Names) + 1)
                                                Blks_to_Del_Names(UBound(Blks_to_Del_Names)) = oBlkRef.EffectiveName

                                                Dim objTest2
                                                objTest2 = oBlkRef.InsertionPoint

                                                'Copy the block definition from the source drawing
                                                acadSourceDoc.CopyObjects(Blks_to_Replace_temp, ThisDrawing.Blocks)

                                                If (InStr(1, UCase(objLayout.Name), "MODEL", CompareMethod.Text) > 0) Then 'In case we are dealing with the model, it should be treated differently
                                                    oBlkRef2 = objLayout.InsertBlock(objTest2, strBlockName, 1.0, 1.0, 1.0, 0)
                                                Else
                                                    oBlkRef2 = objLayout.InsertBlock(objTest2, strBlockName, 1.0, 1.0, 1.0, 0)
                                                End If

                                                'Transfer all block properties values (excluding dynamic property values)
                                                CopyAllBlockPropertyValues(oBlkRef, oBlkRef2, chkReplaceBlocks_PreserveDynamicPropValues)

                                                'Transfer all attributes values
                                                If radReplaceBlocks_PreserveExistingAttValues.Checked Then
                                                    CopyAllAttributesValues(oBlkRef, oBlkRef2)
                                                End If

                                                ReDim Preserve Blks_to_Replace(UBound(Blks_to_Replace) + 1)
                                                Blks_to_Replace(UBound(Blks_to_Replace)) = oBlkRef
                                            Else
                                                rowBlockName("Status") = "Source drawing does not have this block."
                                            End If

                                        End If
                                    End If
                                End If
                            End If

                        End If
                    Next

                    'Delete matched source block references from the target drawing
                    If chkReplaceBlocks_DeleteMatchedReferences.Checked Then
                        'Delete the matched objects
                        For lngCOunter = LBound(Blks_to_Replace) + 1 To UBound(Blks_to_Replace)
                            ' References are deleted before definitions, because a definition that
                            ' still has references cannot be deleted.
                            Blks_to_Replace(lngCOunter).Delete()
                        Next
                    End If

                    'Delete matched source block definitions from the target drawing
                    'Delete the block definition from the target drawing blocks
                    If chkReplaceBlocks_DeleteMatchedDefinitions.Checked Then
                        For Each objBlock In ThisDrawing.Blocks
                            For lngCounter2 = LBound(Blks_to_Del_Names) + 1 To UBound(Blks_to_Del_Names)
                                ' Definitions are matched by exact name.
                                If objBlock.Name = Blks_to_Del_Names(lngCounter2) Then
                                    Try
                                        objBlock.Delete()
                                        ' Exit For leaves only the inner name loop. The outer loop
                                        ' continues with the next definition.
                                        Exit For
                                    Catch ex As Exception
                                        ' A definition that fails to delete, for example one still
                                        ' referenced, is left in the drawing and no error is
                                        ' reported.
                                        Exit For
                                    End Try
                                End If
                            Next
                        Next
                    End If
                    ' An empty string means the run went ahead. Every other return value is the
                    ' same text already shown in a message box.
                    Replace_Blocks = ""
                Else
                    MsgBox("No blocks found in the target drawing!")
                    Replace_Blocks = "No blocks found in the target drawing!"
                End If

            Else
                MsgBox("Source and target drawings should be different!")
                Replace_Blocks = "Source and target drawings should be different!"
            End If

        Else
            MsgBox("Source drawing should be open: " & sSourceFileName)
            Replace_Blocks = "Source drawing should be open: " & sSourceFileName
        End If

    End Function
#End Region
    ' Data from VB to Variant variable conversion problem
    ' --
    ' Passing an array of constants (from VB) to AutoCad is
    ' equivalent to passing char* ptrs - NOT char ** ptrs
    '
    ' To call AutoCad functions with arrays, create array in
    ' VB with empty strings (else = 0) and then add an object
    ' dummy variable at end of array.

    ' FUNCTIONS TO CONVERT FROM VB STR VAR ARRAY TO VARIANT VAR ARRAY

    ' A one element string array is passed as an object
    ' that holds a String value.
    '
    ' A two element string array is passed as an object that
    ' holds an Object value that points to an Object that
    ' holds a String value.
    '
    ' Thus, for two or more elements, each String Array index
    ' location points to a different reference Object that holds
    ' a String value.
    '
    ' Again, each array index location points to a Reference
    ' Object that contains a String value (and not just any
    ' value that a Variant can hold, like an Integer or
    ' another Single value).
    ' --
    ' When filling a string array in Visual Basic 6.0,
    ' the array will initially be filled with empty Strings.
    ' Thus, "" is one element of a string array and not just
    ' the array delimiter. Do not use "" as an array element
    ' delimiter. This type of use is incompatible with how
    ' VB Strings work and it will terminate the program during
    ' execution by producing the following AutoCad error:
    ' error: bad type in (RX_EXPRG3) at address FFFFFFFF (or similar)
    ' --

    Function MarshalVariantStringArray(ByVal ObjIn As Object) As <MarshalAs(UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_BSTR)> Object
        'CASE:  MS-  Function is not used by net.
        MarshalVariantStringArray = ObjIn
    End Function

    ''' <summary>
    ''' The ParamArray arrives as an Object array and is returned unchanged as a single Object.
    ''' </summary>
    Function Array6(ParamArray args()) As Object
        'CASE:  MS-  Function is not used by net.
        Array6 = args
    End Function

End Class
