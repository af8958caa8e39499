' Supports swapping block references in the active drawing for references to another definition.
' One helper looks up an effective block name in an array of names already copied. Another renames
' an existing definition, adding a suffix, before a replacement is brought in. Two others copy
' layer, linetype, scale, rotation, dynamic property and attribute values from an old reference
' onto its new one. All objects are late-bound, so a missing member only shows up as a run-time
' error.
Option Explicit On

Imports System.Drawing
Imports System.Runtime.InteropServices.Marshal
Imports System.Security.Cryptography
Imports System.Windows.Forms
Imports System.Runtime.InteropServices


Partial Public Class ClsAcadLateBind


#Region "BLOCKS"

#Region "RenameExistingDefinition"

    ''' <summary>
    ''' Returns the index of the first element equal to the name, or 0 when there is none. The scan
    ''' starts one past the lower bound, so the slot at LBound is never compared. For a zero-based
    ''' array, index 0 is therefore free to mean "not found".
    ''' </summary>
    Private Function BlockDefAlreadyCopied(sExistingBlockNames() As String, sCurrentBlockEffectiveName As String) As Long

        Dim ix As Long
        For ix = LBound(sExistingBlockNames) + 1 To UBound(sExistingBlockNames)
            If sCurrentBlockEffectiveName = sExistingBlockNames(ix) Then
                BlockDefAlreadyCopied = ix
                Exit Function
            End If

        Next

        BlockDefAlreadyCopied = 0

    End Function


    Private Sub CopyAllBlockPropertyValues(oOldBlockReference As Object, ByVal oNewBlockReference As Object, ByRef chkReplaceBlocks_PreserveDynamicPropValues As CheckBox)

        Dim LayerLocked As Boolean

        Dim sgBlockDefinition_DynPropertiesCol As Object
        Dim sgNewBlock_DynPropertiesCol As Object
        Dim sgBlockDefinition_DynProperty As Object
        Dim sgNewBlock_DynProperty As Object
        ' The old reference's layer is unlocked while the new reference is placed on it and
        ' edited. LayerLocked records that this happened, so the lock is put back at the end.
        If ThisDrawing.Layers(oOldBlockReference.Layer).Lock = True Then
            LayerLocked = True
            ThisDrawing.Layers(oOldBlockReference.Layer).Lock = False
        End If

        oNewBlockReference.Layer = oOldBlockReference.Layer
        oNewBlockReference.Linetype = oOldBlockReference.Linetype
        oNewBlockReference.LinetypeScale = oOldBlockReference.LinetypeScale
        oNewBlockReference.Lineweight = oOldBlockReference.Lineweight
        oNewBlockReference.Rotation = oOldBlockReference.Rotation
        oNewBlockReference.XScaleFactor = oOldBlockReference.XScaleFactor
        oNewBlockReference.YScaleFactor = oOldBlockReference.YScaleFactor
        oNewBlockReference.ZScaleFactor = oOldBlockReference.ZScaleFactor

        ' Each old dynamic property is copied to the first new property with the same name.
        ' "Origin" is skipped. For example, an old Distance1 of 10 sets the new Distance1 to 10
        ' and leaves its Origin as it was. Any error ends the copying and is silently ignored.
        If chkReplaceBlocks_PreserveDynamicPropValues.Checked Then
            Try
                sgBlockDefinition_DynPropertiesCol = oOldBlockReference.GetDynamicBlockProperties()
                sgNewBlock_DynPropertiesCol = oNewBlockReference.GetDynamicBlockProperties()
                For Each sgBlockDefinition_DynProperty In sgBlockDefinition_DynPropertiesCol
                    For Each sgNewBlock_DynProperty In sgNewBlock_DynPropertiesCol
                        If sgBlockDefinition_DynProperty.PropertyName <> "Origin" AndAlso sgBlockDefinition_DynProperty.PropertyName = sgNewBlock_DynProperty.PropertyName Then
                            sgNewBlock_DynProperty.Value = sgBlockDefinition_DynProperty.Value
                            Exit For
                        End If
                    Next
                Next
            Catch ex As Exception
            End Try
        End If

        If LayerLocked Then
            ThisDrawing.Layers(oOldBlockReference.Layer).Lock = True
        End If

    End Sub

    Sub RenameExistingDefinition(ByVal sExistingBlockDefName As String, ByVal txtReplaceBlocks_Suffix As String)

        Dim oCurBlockDef As Object
        oCurBlockDef = ThisDrawing.Blocks.Item(sExistingBlockDefName)

        ' Layout and xref definitions are left unchanged.
        If Not oCurBlockDef.IsLayout And Not oCurBlockDef.IsXRef Then

            'Remove the asterisk from the beginning of the name due to the issue with Blockreference.Name returning a value of *U17 in the case of generated dimension blocks, but when attempting
            'to set this for the new block, getting an error due to invalid object name.

            If InStr(1, oCurBlockDef.Name, "*", CompareMethod.Text) Then
                ' Every asterisk is removed from the name, so "*U17" becomes "U17" before the
                ' suffix is added.
                oCurBlockDef.Name = Replace(oCurBlockDef.Name, "*", "", 1, -1, CompareMethod.Text)
            End If


            ' With suffix "_OLD", "U17" is passed to GenerateBlockName as "U17_OLD", and whatever
            ' that returns becomes the definition's new name.
            oCurBlockDef.Name = GenerateBlockName(oCurBlockDef.Name & txtReplaceBlocks_Suffix)
        End If

    End Sub

    Sub CopyAllAttributesValues(oSourceBlock As Object, oTargetBlock As Object)

        Try

            ' Values are copied only when both references have attributes. Within each collection,
            ' a source value goes to the first target whose tag matches. Tags with no match are
            ' ignored. Any error stops the remaining copying without being reported.
            If oSourceBlock.HasAttributes And oTargetBlock.HasAttributes Then
                Dim vSourceAttributes As Object
                Dim vTargetAttributes As Object
                vSourceAttributes = oSourceBlock.GetAttributes
                vTargetAttributes = oTargetBlock.GetAttributes

                Dim vSourceConstantAttributes As Object
                Dim vTargetConstantAttributes As Object
                vSourceConstantAttributes = oSourceBlock.GetConstantAttributes
                vTargetConstantAttributes = oTargetBlock.GetConstantAttributes

                Dim lSourceCounter As Long
                Dim lTargetCounter As Long
                For lSourceCounter = LBound(vSourceAttributes) To UBound(vSourceAttributes)
                    For lTargetCounter = LBound(vTargetAttributes) To UBound(vTargetAttributes)
                        If vSourceAttributes(lSourceCounter).TagString = vTargetAttributes(lTargetCounter).TagString Then
                            vTargetAttributes(lTargetCounter).TextString = vSourceAttributes(lSourceCounter).TextString
                            Exit For
                        End If
                    Next
                Next
                ' Constant attributes get the same tag-matched copy as ordinary attributes, in a
                ' separate pass.
                For lSourceCounter = LBound(vSourceConstantAttributes) To UBound(vSourceConstantAttributes)
                    For lTargetCounter = LBound(vTargetConstantAttributes) To UBound(vTargetConstantAttributes)
                        If vSourceConstantAttributes(lSourceCounter).TagString = vTargetConstantAttributes(lTargetCounter).TagString Then
                            vTargetConstantAttributes(lTargetCounter).TextString = vSourceConstantAttributes(lSourceCounter).TextString
                            Exit For
                        End If
                    Next
                Next
            End If

        Catch ex As Exception

        End Try

    End Sub

#End Region

#End Region


End Class
