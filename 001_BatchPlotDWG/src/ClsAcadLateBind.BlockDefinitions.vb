' Lists, renames and names the block definitions of the active drawing through late-bound objects,
' adding one DataTable row per block or per entity. List_Block_Definitions walks
' m_oActiveDoc.Blocks and fills a row for each block. It can ask the user to name an unnamed
' block, using GenerateBlockName to find a free name, and can recurse into block entities through
' List_EntitiesInBlock_Recursive. It can also offer to delete empty definitions.
' Rename_Block_Definitions pairs two name tables row by row and records a status for each pair.
' The public list and rename methods report progress through the clsAcadLateBind_ClassMessage
' event and return an empty string on success or the message of the exception that ended them.
Imports System.Linq
Imports System.Runtime.InteropServices
Imports Growl_Notification

Partial Public Class ClsAcadLateBind
#Region " Variables "

#End Region
#Region " Declarations "

#End Region
#Region " Constructor "

#End Region
#Region " Destructor "

#End Region
#Region " Event Handlers "


#End Region
#Region " Private Methods "

#End Region
#Region " Public Methods "
    ''' <summary>
    ''' The three CheckBoxes act as options. If the user answers Cancel to a delete prompt, the
    ''' empty-block box is unchecked, which stops all further delete prompts in this call. An
    ''' exception ends the loop, but rows already added stay in the table.
    ''' </summary>
    Public Function List_Block_Definitions(ByRef dtFiles_Reults As DataTable,
                                                 ByRef chkListBlockDefinitions_IncludeXref As CheckBox,
                                                 ByRef chkListBlockDefinitions_ListEntitiesPropertiesInsideBlocks As CheckBox,
                                                 ByRef chkListBlockDefinitions_DetectEmptyBlockDefinition As CheckBox) As String
        Dim oBlock As Object
        Dim lCounter As Long
        Try
            With m_oActiveDoc
                For Each oBlock In .Blocks
                    ' Rows.Add with no arguments creates and appends the row at once, so a block
                    ' keeps its row even if a later property read throws.
                    Dim iDTFilesReults As DataRow = dtFiles_Reults.Rows.Add
                    lCounter += 1
                    ' lCounter is raised before the message, so numbering starts at 1: the third
                    ' block shows "Processing block 3 of N". The total comes from
                    ' ThisDrawing.Blocks, not m_oActiveDoc.
                    RaiseEvent clsAcadLateBind_ClassMessage("Processing block " & lCounter & " of " & ThisDrawing.Blocks.Count & " (Name: " & oBlock.Name & ")")
                    '--- add data to the header of the DataTable 
                    iDTFilesReults.Item("Path and File Name") = GetActiveDocFullName
                    iDTFilesReults.Item("Status") = "Read OK."
                    iDTFilesReults.Item("Date") = Now
                    '--- add data to the body of the DataTable 
                    iDTFilesReults.Item("Block definition name") = oBlock.Name
                    iDTFilesReults.Item("New Block definition name") = oBlock.Name
                    iDTFilesReults.Item("Number of entities in block") = oBlock.Count

                    ' "Is XRef" and "Is Layout" are written only when True, so other rows leave
                    ' those cells unset.
                    If oBlock.IsXRef = True Then
                        iDTFilesReults.Item("Is XRef") = oBlock.IsXRef
                    End If
                    ' Layout blocks get no Units or Explodable values; all other blocks get a
                    ' units name from ConvertBlockUnits, which is "" for an unmatched value.
                    If oBlock.IsLayout = True Then
                        iDTFilesReults.Item("Is Layout") = oBlock.IsLayout
                    Else
                        iDTFilesReults.Item("Units") = ConvertBlockUnits(oBlock.Units)
                        iDTFilesReults.Item("Explodable") = oBlock.Explodable
                    End If
                    ' For an unnamed block, the InputBox offers a free numeric name from
                    ' GenerateBlockName(). An empty reply, which is also what Cancel gives, leaves
                    ' the block unnamed.
                    If oBlock.Name = "" Then
                        Dim sSuggestion As String = GenerateBlockName()
                        Dim sNewName As String = InputBox("Block definition found with no name." & vbCrLf & "Blocks with no name are illegal." & vbCrLf & vbCrLf & "Do you want to give it a name?", "", sSuggestion)
                        If sNewName = "" Then
                            'skip
                        Else
                            ' GenerateBlockName returns the typed name if it is free, or the name
                            ' with the lowest free number appended ("Door" taken gives "Door1"),
                            ' or "" when it finds nothing. The user is asked again only on "", and
                            ' an empty reply ends the loop with no rename.
                            Do
                                sNewName = GenerateBlockName(sNewName)
                                If sNewName <> "" Then
                                    oBlock.Name = sNewName
                                    Exit Do
                                End If
                                sNewName = InputBox("Selected block name already exists." & vbCrLf & "Please enter a different name.", , sSuggestion)
                            Loop Until sNewName = ""
                        End If
                    End If

                    ' When Xrefs are excluded, a block whose name contains "|" (InStr returns 0
                    ' when absent) gets no entity listing and no empty check. Its own row has
                    ' already been added.
                    If chkListBlockDefinitions_IncludeXref.Checked = False Then

                        If InStr(1, oBlock.Name, "|", CompareMethod.Text) = 0 Then

                            ' Blocks flagged as Xref are skipped here even when their name has no
                            ' "|".
                            If chkListBlockDefinitions_ListEntitiesPropertiesInsideBlocks.Checked AndAlso oBlock.IsXRef = False Then
                                List_EntitiesInBlock_Recursive(dtFiles_Reults, oBlock, chkListBlockDefinitions_IncludeXref)
                            End If
                            ' A block counts as empty when it is not a layout and Count < 1. Yes
                            ' deletes it; No keeps it and goes on prompting; Cancel unchecks the
                            ' box.
                            If chkListBlockDefinitions_DetectEmptyBlockDefinition.Checked And oBlock.IsLayout = False AndAlso oBlock.Count < 1 Then
                                Dim iMsgBoxResult As MsgBoxResult
                                iMsgBoxResult = MsgBox("Delete empty block definition named: " & oBlock.Name, MsgBoxStyle.YesNoCancel)
                                If iMsgBoxResult = MsgBoxResult.Yes Then
                                    Try
                                        ' The failure is caught for this block only, so the loop
                                        ' goes on with the next block.
                                        oBlock.Delete()
                                    Catch ex As Exception
                                        MsgBox("Object is referenced and could not be deleted!")
                                    End Try
                                Else
                                    If iMsgBoxResult = MsgBoxResult.Cancel Then chkListBlockDefinitions_DetectEmptyBlockDefinition.Checked = False
                                End If
                            End If ' a check for chkListBlockDefinitions_DetectEmptyBlockDefinition.Checked
                        End If ' a check for XREF

                    Else
                        '---else of a check on chkListBlockDefinitions_IncludeXref.Checked 
                        If chkListBlockDefinitions_ListEntitiesPropertiesInsideBlocks.Checked Then
                            ' With Xrefs included, every block is listed, and
                            ' List_EntitiesInBlock_Recursive also follows references into Xref
                            ' blocks because the same checked box is passed on.
                            List_EntitiesInBlock_Recursive(dtFiles_Reults, oBlock, chkListBlockDefinitions_IncludeXref)
                        End If
                        ' This branch also excludes Xref blocks and names containing "|" from the
                        ' delete prompt, while the other branch tests only the name.
                        If chkListBlockDefinitions_DetectEmptyBlockDefinition.Checked And oBlock.IsLayout = False And InStr(1, oBlock.Name, "|", CompareMethod.Text) = 0 AndAlso (oBlock.Count < 1 And oBlock.IsXRef = False) Then
                            Dim iMsgBoxResult As MsgBoxResult
                            iMsgBoxResult = MsgBox("Delete empty block named: " & oBlock.Name, MsgBoxStyle.YesNoCancel)
                            If iMsgBoxResult = MsgBoxResult.Yes Then
                                Try
                                    oBlock.Delete()
                                Catch ex As Exception
                                    MsgBox("Object is referenced and could not be deleted")
                                End Try
                            Else
                                If iMsgBoxResult = MsgBoxResult.Cancel Then chkListBlockDefinitions_DetectEmptyBlockDefinition.Checked = False
                            End If
                        End If 'a check for chkListBlockDefinitions_DetectEmptyBlockDefinition.Checked And oBlock.IsLayout = False ...
                    End If 'a check for chkListBlockDefinitions_IncludeXref.Checked 
                Next oBlock
            End With
            ' An empty string tells the caller the whole loop finished.
            Return ""
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function
    ''' <summary>
    ''' Adds one row per entity of the block, then goes on into the block of each block reference
    ''' (into an Xref only when chkListBlockDefinitions_IncludeXref is checked). Rows of a nested
    ''' block carry its name in "Nested block name".
    ''' </summary>
    Private Sub List_EntitiesInBlock_Recursive(ByRef dtFiles_Reults As DataTable,
                                               ByVal oBlock As Object,
                                               ByRef chkListBlockDefinitions_IncludeXref As CheckBox,
                                               Optional ByVal sNestedBlockName As String = "")
        Dim oEntity As Object
        For Each oEntity In oBlock
            ' Entity rows repeat the file header columns of the block rows. "Nested block name" is
            ' "" for entities listed directly under the starting block.
            Dim iDTFilesReults As DataRow = dtFiles_Reults.Rows.Add
            iDTFilesReults.Item("Path and File Name") = GetActiveDocFullName
            iDTFilesReults.Item("Status") = "Read OK."
            iDTFilesReults.Item("Date") = Now
            iDTFilesReults.Item("Nested block name") = sNestedBlockName
            iDTFilesReults.Item("Object name") = oEntity.ObjectName
            iDTFilesReults.Item("Color") = oEntity.color
            iDTFilesReults.Item("Layer") = oEntity.Layer
            iDTFilesReults.Item("Line type") = oEntity.Linetype
            iDTFilesReults.Item("Linetype scale") = oEntity.LinetypeScale
            iDTFilesReults.Item("Line weight") = oEntity.Lineweight
            iDTFilesReults.Item("Plot style name") = oEntity.PlotStyleName
            ' "Hidden" stores the inverse of Visible.
            iDTFilesReults.Item("Hidden") = Not oEntity.Visible
            ' Only block references have their insert units read and are followed; other entity
            ' types get just the common columns.
            If oEntity.ObjectName = "AcDbBlockReference" Then
                iDTFilesReults.Item("Insert units") = oEntity.InsUnits
                iDTFilesReults.Item("Insert units factor") = oEntity.InsUnitsFactor
                ' The reference's Name is used to find its definition. No visited set is kept, so
                ' a definition inserted three times is listed three times.
                Dim oNestedBlock As Object = m_oActiveDoc.Blocks.Item(oEntity.Name)
                If oNestedBlock.IsXRef = False OrElse chkListBlockDefinitions_IncludeXref.Checked Then
                    List_EntitiesInBlock_Recursive(dtFiles_Reults, oNestedBlock, chkListBlockDefinitions_IncludeXref, oNestedBlock.Name)
                End If
            End If
        Next oEntity
    End Sub
    ''' <summary>
    ''' Maps an insert-units value to a display name. Any value that matches none of the listed
    ''' constants yields "".
    ''' </summary>
    Private Function ConvertBlockUnits(ByVal iUnits As Integer) As String
        Select Case iUnits
            Case acInsertUnitsAngstroms
                Return "Angstroms"
            Case acInsertUnitsAstronomicalUnits
                Return "Astronomical Units"
            Case acInsertUnitsCentimeters
                Return "Centimeters"
            Case acInsertUnitsDecameters
                Return "Decameters"
            Case acInsertUnitsDecimeters
                Return "Decimeters"
            Case acInsertUnitsFeet
                Return "Feet"
            Case acInsertUnitsGigameters
                Return "Gigameters"
            Case acInsertUnitsHectometers
                Return "Hectometers"
            Case acInsertUnitsInches
                Return "Inches"
            Case acInsertUnitsKilometers
                Return "Kilometers"
            Case acInsertUnitsLightYears
                Return "Light Years"
            Case acInsertUnitsMeters
                Return "Meters"
            Case acInsertUnitsMicroinches
                Return "Microinches"
            Case acInsertUnitsMicrons
                Return "Microns"
            Case acInsertUnitsMiles
                Return "Miles"
            Case acInsertUnitsMillimeters
                Return "Millimeters"
            Case acInsertUnitsMils
                Return "Mils"
            Case acInsertUnitsNanometers
                Return "Nanometers"
            Case acInsertUnitsParsecs
                Return "Parsecs"
            Case acInsertUnitsUnitless
                Return "Unitless"
            Case acInsertUnitsYards
                Return "Yards"
            Case Else
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' Row i of dtOldNames and row i of dtNewNames, column 0 of each, form one pair. If dtNewNames
    ''' has fewer rows, the indexing throws, which ends the loop and returns the message.
    ''' </summary>
    Public Function Rename_Block_Definitions(ByRef dtFiles_Reults As DataTable,
                                                  ByRef dtOldNames As DataTable,
                                                  ByRef dtNewNames As DataTable,
                                                  ByRef UserDGV1_BatchResults_DataGridView1 As DataGridView) As String
        Try
            '---Receives the old and new names and renames all block definitions found
            Dim lCounter As Integer
            With m_oActiveDoc
                For lCounter = 0 To dtOldNames.Rows.Count - 1
                    Dim iDTFilesReults As DataRow = dtFiles_Reults.Rows.Add
                    RaiseEvent clsAcadLateBind_ClassMessage("Processing block " & lCounter + 1 & " of " & dtOldNames.Rows.Count & " (Name: " & dtOldNames.Rows(lCounter)(0).ToString & ")")

                    Dim lRowCounter As Integer = UserDGV1_BatchResults_DataGridView1.RowCount
                    Dim oBlockDefinition As Object = Nothing
                    '--- add data to the header of the DataTable 
                    iDTFilesReults.Item("Path and File Name") = GetActiveDocFullName
                    iDTFilesReults.Item("Date") = Now
                    ' Both names are trimmed before lookup and before being recorded, so " Door "
                    ' and "Door" are treated alike.
                    iDTFilesReults.Item("Old block definition name") = Trim(dtOldNames.Rows(lCounter)(0).ToString)
                    iDTFilesReults.Item("New block definition name") = Trim(dtNewNames.Rows(lCounter)(0).ToString)
                    Try
                        ' Blocks.Item throws when the name is absent, and that exception serves as
                        ' the "not found" test. Success here means the new name is taken, so no
                        ' rename is tried. For example, old "Door" with new "Door" gets "The new
                        ' name already exists!"
                        oBlockDefinition = .Blocks.Item(Trim(dtNewNames.Rows(lCounter)(0).ToString))
                        '--- At this point, the new block name exist in the collection of blocks
                        iDTFilesReults.Item("Status") = "The new name already exists!"
                    Catch ex As Exception
                        Try
                            ' This is reached only when the new name is free; a failure here means
                            ' the old name is absent too.
                            oBlockDefinition = .Blocks.Item(Trim(dtOldNames.Rows(lCounter)(0).ToString))
                            Try
                                oBlockDefinition.Name = Trim(dtNewNames.Rows(lCounter)(0).ToString)
                                ' The rename is judged by reading the name back and comparing it
                                ' to the old name, not by the assignment alone.
                                If oBlockDefinition.Name <> Trim(dtOldNames.Rows(lCounter)(0).ToString) Then
                                    iDTFilesReults.Item("Status") = "Renamed OK."
                                Else
                                    iDTFilesReults.Item("Status") = "Could not rename!"
                                End If
                            Catch ex2 As Exception
                                iDTFilesReults.Item("Status") = "Could not rename!"
                            End Try
                        Catch ex3 As Exception
                            '--- Not found the old block name in the collection of blocks
                            iDTFilesReults.Item("Status") = "Block definition not found!"
                        End Try
                    End Try
                Next lCounter
            End With

            Return ""
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function
    ''' <summary>
    ''' Probes ThisDrawing.Blocks by catching lookup exceptions and tries at most 100000 candidates.
    ''' It returns "" when none is free or any other error occurs.
    ''' </summary>
    Public Function GenerateBlockName(Optional ByVal sUserSuggestion As String = "") As String
        '---Returns an empty string if the block name is not valid for a block definition name 
        Dim lCounter As Integer
        Try
            If sUserSuggestion = "" Then
                'this code is for generating a numeric block name such as "1" and "25"
                For lCounter = 1 To 100000
                    Try
                        Dim test = ThisDrawing.Blocks.Item(CStr(lCounter))
                    Catch ex As Exception '---If we are here it means that the referenced block definition name was not found!
                        ' The Integer is converted to String on return.
                        Return lCounter
                    End Try
                Next lCounter
                'reached lCounter = x but did not find a free numeric name
                Return ""
            Else
                'this code is for generating a name safe for block definitions when a user suggests a block definition name
                Try
                    ' If the suggestion exists, numbers 1 to 100000 are appended until a free name
                    ' is found: with "Door" and "Door1" taken, "Door2" is returned.
                    Dim oExisting = ThisDrawing.Blocks.Item(sUserSuggestion)
                    'ok name exists try again
                    For lCounter = 1 To 100000
                        Try
                            Dim test = ThisDrawing.Blocks.Item(sUserSuggestion & lCounter) ' see if this name exists 
                        Catch ex As Exception '---If we are here it means that the referenced block definition name was not found!
                            Return sUserSuggestion & lCounter
                        End Try
                    Next lCounter
                    'reached lCounter = x but did not find a suitable name - try again with a different name
                    Return ""
                Catch ex As Exception 'the user suggestion is not used yet - so return it
                    ' Any failure of the first lookup lands here, so the suggestion is returned
                    ' unchanged. This also holds when the lookup fails for a reason other than the
                    ' name being absent.
                    Return sUserSuggestion
                End Try
            End If
        Catch ex As Exception
            Return ""
        End Try
    End Function
#End Region
End Class
