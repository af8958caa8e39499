' Selects every INSERT entity in the active drawing and appends one DataTable row per block
' reference with its general properties. Follow-on rows are added after it for each dynamic
' property and, when the attribute checkbox is checked, for each attribute and constant attribute.
' Bounding-box extents and center are filled in when AutoCAD can compute them. With the
' empty-detection checkbox checked, the user is asked whether to delete references whose block
' definition holds no objects. Progress is raised through the ClassMessage event, and the function
' returns an empty string or the caught error message.
Imports System.Drawing.Imaging
Partial Public Class ClsAcadLateBind

    'Function to list all block references in current drawing
    Public Function List_Block_References(ByRef dtFiles_Reults As DataTable, ByRef chkListBlockReferences_ListAttributes As CheckBox, ByRef chkListBlockReferences_DetectEmptyBlockReferences As CheckBox) As String
        Dim oSharedActiveDoc As Object = m_oActiveDoc
        Dim iCount As Integer
        ' This runs before the Try, so a failure while building the selection set reaches the
        ' caller instead of being returned as a message.
        Dim oBlockReferences As Object = CreateSSet(False, "oSset", acSelectionSetAll, iCount, 0, "INSERT")
        Dim oBlockReference As Object
        Dim lCounter As Long
        Dim dRotation_degress As Double

        Try
            For Each oBlockReference In oBlockReferences
                ' All rows go into one table, and follow-on rows fill only their own columns, so a
                ' detail row belongs to the nearest main block row above it.
                Dim drNew_Result As DataRow = dtFiles_Reults.Rows.Add
                lCounter = lCounter + 1
                RaiseEvent clsAcadLateBind_ClassMessage("Processing block " & lCounter & " of " & CStr(oBlockReferences.Count) & " (Name: " & oBlockReference.Name & ")")
                drNew_Result("Path and File Name") = GetActiveDocFullName()
                drNew_Result("Status") = "Read OK."
                drNew_Result("Date") = Now()
                drNew_Result("Block reference name") = oBlockReference.Name
                ' OwnerID points to the owning block table record, whose name tells model space
                ' from a paper space layout.
                drNew_Result("Model or Paper Space") = oSharedActiveDoc.ObjectIdToObject(oBlockReference.OwnerID).Name
                drNew_Result("Layer") = oBlockReference.Layer
                drNew_Result("Line type") = oBlockReference.Linetype
                drNew_Result("Line type scale") = oBlockReference.LinetypeScale
                'Convert lineweights to mm/100 to have values as displayed in Properties windows (Line weight field) in AutoCAD
                If oBlockReference.Lineweight = -1 Then 'acLnWtByLayer = -1
                    drNew_Result("Line weight") = "ByLayer"
                ElseIf oBlockReference.Lineweight = -2 Then 'acLnWtByBlock = -2
                    drNew_Result("Line weight") = "ByBlock"
                ElseIf oBlockReference.Lineweight = -3 Then 'acLnWtByLwDefault = -3
                    drNew_Result("Line weight") = "Default"
                Else
                    ' Any other value is the lineweight in hundredths of a millimetre, so 25 is
                    ' written as 0.25.
                    drNew_Result("Line weight") = oBlockReference.Lineweight / 100
                End If
                drNew_Result("Object name") = oBlockReference.ObjectName
                drNew_Result("Plot style name") = oBlockReference.PlotStyleName
                drNew_Result("Visible") = oBlockReference.Visible
                drNew_Result("Insert units") = oBlockReference.InsUnits
                drNew_Result("Ins units factor") = oBlockReference.InsUnitsFactor
                ' Rotation comes in radians, so a value of pi/2 gives 90 degrees.
                dRotation_degress = oBlockReference.Rotation * 180 / conPi
                drNew_Result("Rotation") = dRotation_degress 'degrees
                drNew_Result("X Effective scale factor") = oBlockReference.XEffectiveScaleFactor
                drNew_Result("X Scale factor") = oBlockReference.XScaleFactor
                drNew_Result("Y Effective scale factor") = oBlockReference.YEffectiveScaleFactor
                drNew_Result("Y Scale factor") = oBlockReference.YScaleFactor
                drNew_Result("Z Effective scale factor") = oBlockReference.ZEffectiveScaleFactor
                drNew_Result("Z Scale factor") = oBlockReference.ZScaleFactor
                ' Names containing a colon skip everything below, including effective name,
                ' extents, dynamic properties, attributes and the empty check, so those rows keep
                ' only the common properties.
                If InStr(1, oBlockReference.Name, ":", CompareMethod.Text) <= 0 Then
                    'Get effective name (ignores dynamic block name but uses block full name for anonymous blocks
                    drNew_Result("Effective name") = oBlockReference.EffectiveName
                    'Try to get bounding box for block Ref (raises an error if it's not a block reference)
                    Dim dMinExtents As Object = Nothing
                    ' GetBoundingBox fills these late-bound variables with three-element point
                    ' arrays, and on failure the coordinate columns stay empty.
                    Dim dMaxExtents As Object = Nothing
                    Try
                        oBlockReference.GetBoundingBox(dMinExtents, dMaxExtents)
                        drNew_Result("X min WCS coordinate") = dMinExtents(0) 'minPnt.X
                        drNew_Result("Y min WCS coordinate") = dMinExtents(1) 'minPnt.Y
                        drNew_Result("Z min WCS coordinate") = dMinExtents(2) 'minPnt.Z
                        drNew_Result("X max WCS coordinate") = dMaxExtents(0) 'maxPnt.X
                        drNew_Result("Y max WCS coordinate") = dMaxExtents(1) 'maxPnt.Y
                        drNew_Result("Z max WCS coordinate") = dMaxExtents(2) 'maxPnt.Z
                        'Block referece Insert Point is in "insert units". BoundingBBox extents are in actual drawing units (points '0,0 to '9,9 but displayed in drawing units to millimeters factor)
                        drNew_Result("X center block WCS coordinate") = dMinExtents(0) + (dMaxExtents(0) - dMinExtents(0)) / 2  'minPnt.X + (maxPnt.X - minPnt.X) / 2
                        ' Y and Z use the same midpoint formula as X, so a minimum of 2 and a
                        ' maximum of 10 give 2 + 8 / 2 = 6.
                        drNew_Result("Y center block WCS coordinate") = dMinExtents(1) + (dMaxExtents(1) - dMinExtents(1)) / 2  'minPnt.Y + (maxPnt.Y - minPnt.Y) / 2
                        drNew_Result("Z center block WCS coordinate") = dMinExtents(2) + (dMaxExtents(2) - dMinExtents(2)) / 2  'minPnt.Z + (maxPnt.Z - minPnt.Z) / 2
                    Catch ex As Exception
                        'Do nothing, bounding box could not be calculated
                    End Try

                    'List all dynamic properties
                    Dim oBlkDynProps As Object
                    ' An empty collection adds no rows, so each dynamic property row appears only
                    ' for properties the reference actually returns.
                    oBlkDynProps = oBlockReference.GetDynamicBlockProperties
                    ''Read all block properties to identify if Block Reference is recognized to be part of a dynamic block
                    For Each oBlkDynProp As Object In oBlkDynProps
                        Dim drNew_Dynamic_Result As DataRow = dtFiles_Reults.Rows.Add()
                        drNew_Dynamic_Result("Dynamic property name") = oBlkDynProp.PropertyName
                        drNew_Dynamic_Result("Dynamic property value") = oBlkDynProp.Value
                    Next
                    'Check for and list all Block attributes and constant attributes
                    If chkListBlockReferences_ListAttributes.Checked Then
                        ' HasAttributes guards both the regular and the constant attribute loops,
                        ' and constant attribute rows always follow the regular ones.
                        If oBlockReference.HasAttributes Then
                            Dim vnt As Object
                            vnt = oBlockReference.GetAttributes
                            ' GetAttributes returns a variant array, so its bounds are read with
                            ' LBound and UBound rather than assumed to start at zero.
                            For i As Integer = LBound(vnt) To UBound(vnt)
                                Dim drNew_Attribute_Instance As DataRow = dtFiles_Reults.Rows.Add()
                                drNew_Attribute_Instance("Attribute tag") = vnt(i).TagString
                                drNew_Attribute_Instance("Attribute text") = vnt(i).TextString
                            Next
                            Dim vntConstant As Object
                            vntConstant = oBlockReference.GetConstantAttributes
                            For iConstant As Integer = LBound(vntConstant) To UBound(vntConstant)
                                Dim drNew_Attribute_Instance As DataRow = dtFiles_Reults.Rows.Add()
                                drNew_Attribute_Instance("Constant attribute tag") = vntConstant(iConstant).TagString
                                drNew_Attribute_Instance("Constant attribute text") = vntConstant(iConstant).TextString
                            Next
                        End If
                    End If

                    ''Check for eventually empty block references
                    If chkListBlockReferences_DetectEmptyBlockReferences.Checked Then
                        ' The block definition is looked up by effective name, and a Count below
                        ' one means the definition contains no entities.
                        If oSharedActiveDoc.Blocks(oBlockReference.EffectiveName).Count < 1 Then
                            ' Yes deletes the reference and No keeps it. Cancel unchecks the
                            ' form's checkbox, so no later reference in this call, or in later
                            ' calls, is prompted until the user checks it again.
                            Dim msgError As MsgBoxResult = MsgBox("Delete empty block reference named: " & oBlockReference.Name, MsgBoxStyle.YesNoCancel)
                            If msgError = MsgBoxResult.Yes Then
                                Try
                                    ' The reference is deleted while the selection set is still
                                    ' being walked, and its row already added above stays in the
                                    ' table with status Read OK.
                                    oBlockReference.Delete
                                Catch ex As Exception
                                    MsgBox("Object could not be deleted!")
                                End Try
                            ElseIf msgError = MsgBoxResult.Cancel Then
                                chkListBlockReferences_DetectEmptyBlockReferences.Checked = False
                            End If
                        End If
                    End If
                End If
            Next
            ' Only this local alias is released, and m_oActiveDoc itself is left untouched.
            oSharedActiveDoc = Nothing
            Return ""
        Catch ex As Exception
            ' An error on any block ends the whole loop, but rows already added for earlier blocks
            ' remain in the table.
            Return ex.Message
        End Try
    End Function
End Class
