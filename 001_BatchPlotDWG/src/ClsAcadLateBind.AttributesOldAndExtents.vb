' Reads block attribute tags and values from the active drawing into a DataTable, writes
' replacement values from that table back into matching attributes, and reports the drawing
' extents. Both attribute methods filter block references by name and by space (model first, then
' paper). Both read s_btnExit_Text before each entity so a run can be stopped part way through.
' The update pass uses the table's Block Name, Attribute Tag and New Attribute Text columns as a
' lookup, so it relies on rows that the listing pass or the caller has already filled in.
Imports System.Security.Permissions
Imports System.Runtime.CompilerServices
Imports System.Drawing.Printing
Imports System.Windows.Forms
Imports System.Management
Imports System.IO
Partial Public Class ClsAcadLateBind

#Region "Declarations"
#End Region


    ''' <summary>
    ''' Adds one row per attribute, both editable and constant, of every matching block reference.
    ''' Model-space rows come before paper-space rows. iCount and iTextMatches are not changed here,
    ''' and bExitStatus stays False, so the result is False whether the scan finishes or is stopped.
    ''' </summary>
    Public Function ListAttributesByBlockNameOLD(ByRef sPathAndFileName As String, sBlockReferenceNames As String, ByRef iTextMatches As Integer, ByRef dtBlockAttributeValuesAndTags As DataTable, bModelSpaceAttributes As Boolean, bPaperSpaceAttributes As Boolean, ByRef s_btnExit_Text As String) As Boolean

        Dim iCount As Integer
        Dim i As Long

        Dim bExitStatus As Boolean = False

        If bModelSpaceAttributes Then
            ' The filter pairs follow the trailing comments in this file: group 67 with 0 or 1
            ' picks model or paper space, and group 2 matches the block name in
            ' sBlockReferenceNames.
            Dim oSset As Object = CreateSSet(False, "oSset", acSelectionSetAll, iCount, 67, 0, 2, sBlockReferenceNames) 'selects entities in modelspace 

            If Not oSset Is Nothing Then
                For Each oEnt In oSset

                    ' The check runs once per entity, not once per attribute. When it stops the
                    ' scan, every attribute of the blocks already seen has been added and the
                    ' remaining blocks are skipped.
                    If s_btnExit_Text = "Exit" Then Return bExitStatus

                    ' Only block references carry attributes, so any other entity that passes the
                    ' filter is ignored.
                    If oEnt.ObjectName = "AcDbBlockReference" Then

                        If oEnt.HasAttributes Then

                            Dim oAttributes As Object = oEnt.GetAttributes() 'these are open door, open window and etc. attributes
                            ' If the array is empty, UBound is below LBound, so the loop body
                            ' never runs.
                            For i = LBound(oAttributes) To UBound(oAttributes)
                                ' Values are passed by position, so the table's columns must be in
                                ' this order: path, status, time, space flag, block name, tag,
                                ' text. "M" marks a model-space row, and EffectiveName gives the
                                ' block's definition name.
                                dtBlockAttributeValuesAndTags.Rows.Add(sPathAndFileName, "Pending.", Now(), "M", oEnt.EffectiveName.ToString, oAttributes(i).TagString, oAttributes(i).TextString)
                            Next i

                            ' Constant attributes are not returned by GetAttributes, so they are
                            ' read in a second call and added with the same layout.
                            Dim oAttributesConstant As Object = oEnt.GetConstantAttributes() 'these are room names and room numbers and door number
                            For i = LBound(oAttributesConstant) To UBound(oAttributesConstant)
                                dtBlockAttributeValuesAndTags.Rows.Add(sPathAndFileName, "Pending.", Now(), "M", oEnt.EffectiveName.ToString, oAttributesConstant(i).TagString, oAttributesConstant(i).TextString)
                            Next i

                        End If

                    End If

                Next

            End If
        End If


        ' Repeats the model-space pass for space value 1 and tags these rows "P".
        If bPaperSpaceAttributes Then

            Dim oSset As Object = CreateSSet(False, "oSset", acSelectionSetAll, iCount, 67, 1, 2, sBlockReferenceNames) 'selects entities in paperspace 

            If Not oSset Is Nothing Then
                For Each oEnt In oSset

                    If s_btnExit_Text = "Exit" Then Return bExitStatus

                    If oEnt.ObjectName = "AcDbBlockReference" Then

                        If oEnt.HasAttributes Then

                            Dim oAttributes As Object = oEnt.GetAttributes() 'title block attributes
                            For i = LBound(oAttributes) To UBound(oAttributes)
                                dtBlockAttributeValuesAndTags.Rows.Add(sPathAndFileName, "Pending.", Now(), "P", oEnt.EffectiveName.ToString, oAttributes(i).TagString, oAttributes(i).TextString)
                            Next i

                            Dim oAttributesConstant As Object = oEnt.GetConstantAttributes() 'room names, etc.
                            For i = LBound(oAttributesConstant) To UBound(oAttributesConstant)
                                dtBlockAttributeValuesAndTags.Rows.Add(sPathAndFileName, "Pending.", Now(), "P", oEnt.EffectiveName.ToString, oAttributesConstant(i).TagString, oAttributesConstant(i).TextString)
                            Next i

                        End If
                    End If
                Next

            End If
        End If

        Return bExitStatus

    End Function

    ''' <summary>
    ''' For each matching attribute, looks up its table row by block name and tag and copies in New
    ''' Attribute Text. Each attribute bumps either iAttributeTagFound or iAttributeTagNotFound, and
    ''' both counters add to the values the caller passed in. Like the listing method, it returns
    ''' False on every path.
    ''' </summary>
    Public Function UpdateAttributesByBlockNameAndTagOLD(ByRef sPathAndFileName As String, sBlockReferenceNames As String, ByRef iAttributeTagFound As Integer, ByRef iAttributeTagNotFound As Integer, ByRef dtBlockAttributeValuesAndTags As DataTable, bModelSpaceAttributes As Boolean, bPaperSpaceAttributes As Boolean, ByRef s_btnExit_Text As String) As Boolean

        Dim iCount As Integer
        Dim i As Long
        Dim bExitStatus As Boolean = False

        Dim foundRows() As System.Data.DataRow

        If bModelSpaceAttributes Then
            Dim oSset As Object = CreateSSet(False, "oSset", acSelectionSetAll, iCount, 67, 0, 2, sBlockReferenceNames) '67 - space (0 model), 2 - block name, sBlockReferenceNames - the name of the block
            ' No set could be built: there is nothing to update in model space.
            If oSset Is Nothing Then oSset = New Object() {}
            For Each oEnt In oSset

                If s_btnExit_Text = "Exit" Then Return bExitStatus

                ' Non-block entities are skipped, as in the listing method.
                If oEnt.ObjectName = "AcDbBlockReference" Then

                    If oEnt.HasAttributes Then

                        Dim oAttributes As Object = oEnt.GetAttributes() 'tag number, name, title, number
                        For i = LBound(oAttributes) To UBound(oAttributes)

                            ' Single quotes are doubled so that a name containing one stays a
                            ' valid filter literal: DOOR'S becomes 'DOOR''S'. Rows with an empty
                            ' New Attribute Text are excluded, so those attributes count as not
                            ' found and keep their value.
                            foundRows = dtBlockAttributeValuesAndTags.Select(" [Block Name] = " & "'" + oEnt.EffectiveName.ToString.Replace("'", "''") + "'" & " AND [Attribute Tag] = " & "'" + CStr(oAttributes(i).TagString).Replace("'", "''") + "'" & " AND [New Attribute Text] <> '' ")

                            ' Each attribute lands in exactly one branch. No row adds 1 to the
                            ' not-found count, one row writes the value, and more than one row
                            ' stops the whole run.
                            If foundRows.Length = 0 Then
                                iAttributeTagNotFound = iAttributeTagNotFound + 1
                            ElseIf foundRows.Length = 1 Then
                                iAttributeTagFound = iAttributeTagFound + 1
                                oAttributes(i).TextString = foundRows(0).Item("New Attribute Text") 'tag id, updates the attribute with the new value
                                ' Setting TextString alone does not refresh the entity; Update
                                ' pushes the new text into the drawing.
                                oAttributes(i).Update()
                                ' Only this branch records the file path on the matched row. The
                                ' other three branches set the status alone.
                                foundRows(0).Item("Path and File Name") = sPathAndFileName
                                foundRows(0).Item("Status") = "Value changed."

                            Else
                                ' The throw leaves any attributes already changed in this drawing
                                ' as they are, and leaves their rows marked "Value changed.".
                                Throw New Exception("Error: there should be a maximum of one attribute for: " & sPathAndFileName & ", " & oEnt.EffectiveName.ToString & ", " + oAttributes(i).TagString)
                            End If

                        Next i

                        Dim oAttributesConstant As Object = oEnt.GetConstantAttributes() 'room name, room number
                        For i = LBound(oAttributesConstant) To UBound(oAttributesConstant)

                            foundRows = dtBlockAttributeValuesAndTags.Select(" [Block Name] = " & "'" + oEnt.EffectiveName.ToString.Replace("'", "''") + "'" & " AND [Attribute Tag] = " & "'" + CStr(oAttributesConstant(i).TagString).Replace("'", "''") + "'" & " AND [New Attribute Text] <> '' ")

                            If foundRows.Length = 0 Then
                                iAttributeTagNotFound = iAttributeTagNotFound + 1
                            ElseIf foundRows.Length = 1 Then
                                iAttributeTagFound = iAttributeTagFound + 1
                                oAttributesConstant(i).TextString = foundRows(0).Item("New Attribute Text") 'tag id, updates the attribute with the new value
                                ' Constant attributes get the same lookup, write and Update as the
                                ' editable ones.
                                oAttributesConstant(i).Update()

                                foundRows(0).Item("Status") = "Value changed."
                            Else
                                Throw New Exception("Error: there should be a maximum of one attribute for: " & sPathAndFileName & ", " & oEnt.EffectiveName.ToString & ", " + oAttributesConstant(i).TagString)
                            End If

                        Next i

                    End If
                End If
            Next
        End If
        ' Unlike the model-space block, a missing set here is handled by skipping the loop rather
        ' than by swapping in an empty array.
        If bPaperSpaceAttributes Then

            Dim oSset As Object = CreateSSet(False, "oSset", acSelectionSetAll, iCount, 67, 1, 2, sBlockReferenceNames)  '67 - space (1 paper), 2 - block name, sBlockReferenceNames - the name of the block
            If Not oSset Is Nothing Then
                For Each oEnt In oSset

                    If s_btnExit_Text = "Exit" Then Return bExitStatus

                    If oEnt.ObjectName = "AcDbBlockReference" Then

                        If oEnt.HasAttributes Then

                            Dim oAttributes As Object = oEnt.GetAttributes() 'title block attributes
                            For i = LBound(oAttributes) To UBound(oAttributes)
                                foundRows = dtBlockAttributeValuesAndTags.Select(" [Block Name] = " & "'" + oEnt.EffectiveName.ToString.Replace("'", "''") + "'" & " AND [Attribute Tag] = " & "'" + CStr(oAttributes(i).TagString).Replace("'", "''") + "'" & " AND [New Attribute Text] <> '' ")

                                If foundRows.Length = 0 Then
                                    iAttributeTagNotFound = iAttributeTagNotFound + 1
                                ElseIf foundRows.Length = 1 Then
                                    iAttributeTagFound = iAttributeTagFound + 1
                                    oAttributes(i).TextString = foundRows(0).Item("New Attribute Text") 'tag id, updates the attribute with the new value
                                    oAttributes(i).Update()

                                    foundRows(0).Item("Status") = "Value changed."

                                Else
                                    ' Same duplicate rule as in model space. Two rows with the
                                    ' same block name and tag and a non-empty new value make the
                                    ' update fail.
                                    Throw New Exception("Error: there should be a maximum of one attribute for: " & sPathAndFileName & ", " & oEnt.EffectiveName.ToString & ", " + oAttributes(i).TagString)
                                End If

                            Next i

                            Dim oAttributesConstant As Object = oEnt.GetConstantAttributes() 'room names, etc.
                            For i = LBound(oAttributesConstant) To UBound(oAttributesConstant)

                                foundRows = dtBlockAttributeValuesAndTags.Select(" [Block Name] = " & "'" + oEnt.EffectiveName.ToString.Replace("'", "''") + "'" & " AND [Attribute Tag] = " & "'" + CStr(oAttributesConstant(i).TagString).Replace("'", "''") + "'" & " AND [New Attribute Text] <> '' ")

                                If foundRows.Length = 0 Then
                                    iAttributeTagNotFound = iAttributeTagNotFound + 1
                                ElseIf foundRows.Length = 1 Then
                                    iAttributeTagFound = iAttributeTagFound + 1
                                    oAttributesConstant(i).TextString = foundRows(0).Item("New Attribute Text") 'tag id, updates the attribute with the new value
                                    oAttributesConstant(i).Update()

                                    foundRows(0).Item("Status") = "Value changed."

                                Else
                                    Throw New Exception("Error: there should be a maximum of one attribute for: " & sPathAndFileName & ", " & oEnt.EffectiveName.ToString & ", " + oAttributesConstant(i).TagString)
                                End If

                            Next i
                        End If
                    End If
                Next

            End If
        End If

        ' Reached only when both passes finish without a stop request or a duplicate-row error.
        Return bExitStatus

    End Function

    ''' <summary>
    ''' Regen is called first, because EXTMIN and EXTMAX are then read from the document. Both
    ''' variables are three-element points indexed as X, Y, Z.
    ''' </summary>
    Public Sub GetDrawingExtents(ByRef dXMin As Double, ByRef dXMax As Double, ByRef dYMin As Double, ByRef dYMax As Double, ByRef dZMin As Double, ByRef dZMax As Double)
        'Returns the minimum and maximum x, y, z of the drawing extents

        ' Regenerate the DWG to get proper extents
        m_oActiveDoc.Regen(acAllViewports)

        ' Get the extents of the DWG
        Dim oExtentMin As Object = m_oActiveDoc.GetVariable("EXTMIN")
        Dim oExtentMax As Object = m_oActiveDoc.GetVariable("EXTMAX")

        ' The corners are copied as stored, so each min value comes from EXTMIN and each max value
        ' from EXTMAX, without comparing them.
        dXMin = oExtentMin(0)
        dYMin = oExtentMin(1)
        dZMin = oExtentMin(2)

        dXMax = oExtentMax(0)
        dYMax = oExtentMax(1)
        dZMax = oExtentMax(2)

    End Sub

    ''' <summary>
    ''' This overload returns the size of the extents box instead of its corners, after the same
    ''' regen and variable reads.
    ''' </summary>
    Public Sub GetDrawingExtents(ByRef dX As Double, ByRef dY As Double, ByRef dZ As Double)

        ' Regenerate the DWG to get proper extents
        m_oActiveDoc.Regen(acAllViewports)

        ' Get the extents of the DWG
        Dim oExtentMin As Object = m_oActiveDoc.GetVariable("EXTMIN")
        Dim oExtentMax As Object = m_oActiveDoc.GetVariable("EXTMAX")

        ' Math.Abs makes the result independent of which corner is larger. For example, EXTMIN
        ' (-10, 5, 0) and EXTMAX (90, 65, 0) give dX = 100, dY = 60 and dZ = 0.
        dX = Math.Abs(oExtentMin(0) - oExtentMax(0))
        dY = Math.Abs(oExtentMin(1) - oExtentMax(1))
        dZ = Math.Abs(oExtentMin(2) - oExtentMax(2))


    End Sub
End Class
