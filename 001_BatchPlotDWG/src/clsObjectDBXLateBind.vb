' Wraps one late-bound ObjectDBX document requested from a running application object, so drawings
' can be opened, searched, edited and saved. A caller first gets the document with GetObjectDBX or
' a fixed-version variant, then loads a file with OpenDoc. The query and edit methods walk the
' document's Layouts, ModelSpace, PaperSpace and Blocks, writing results into caller tables,
' collections or ByRef counters. Text replacement runs from SearchReplaceText through
' DoReplaceString to GetRegExpression, while the tag methods match attributes against a tag table.
' Long scans call DoEvents and go on only while Form1's exit button reads Cancel.
Imports System.Text.RegularExpressions

''' <summary>
''' Holds one document at a time in m_oAxDbDoc. The scanning methods read that field late-bound, so
''' they fail until a GetObjectDBX call has succeeded and OpenDoc has loaded a drawing.
''' </summary>
Friend Class clsObjectDBXLateBind
    Inherits ClsAcadLateBind

    ''' <summary>
    ''' The late-bound document object. The three GetObjectDBX functions set it, Cleanup clears it,
    ''' and the rest of the class reads it through properties and methods resolved at run time.
    ''' </summary>
    Private m_oAxDbDoc As Object

    Public Sub New(ByRef s_btnExit_Text As String)

    End Sub

    ''' <summary>
    ''' Maps a release year to a document interface version and asks the application for that
    ''' interface. A year not in the table, such as 2022 or 2010, returns False without touching
    ''' m_oAxDbDoc. If the request throws, the result is also False and the earlier document object
    ''' stays in place.
    ''' </summary>
    Public Function GetObjectDBX(ByVal iYearVersion As Integer) As Boolean
        Try
            Dim dVersion As Double

            ' Example: 2020 gives 23.1, so the first request asks for the interface with suffix
            ' 23.1. If that throws, the fallback asks for CInt(23.1) = 23.
            Select Case iYearVersion
                Case 2024 : dVersion = 25.0#
                Case 2021 : dVersion = 24.0#
                Case 2020 : dVersion = 23.1#
                Case 2019 : dVersion = 23.0#
                Case 2018 : dVersion = 22.0#
                Case 2017 : dVersion = 21.0#
                Case 2016 : dVersion = 20.1#
                Case 2015 : dVersion = 20.0#
                Case 2014 : dVersion = 19.1#
                Case 2013 : dVersion = 19.0#
                Case 2012 : dVersion = 18.2#
                Case 2011 : dVersion = 18.1#
                Case 2009 : dVersion = 17.2#
                Case 2006 : dVersion = 16.0#

                Case Else : Return False
            End Select

            ' 2009 maps to 17.2 and is collapsed here to 17.0. The request suffix then becomes
            ' CStr(17.0) = "17", the same interface name that GetObjectDBX17 asks for.
            If dVersion = 17.1# Or dVersion = 17.2# Then dVersion = 17.0#

            If dVersion < 16# Then
                m_oAxDbDoc = m_oAcadApp.GetInterfaceObject("ObjectDBX.AxDbDocument")
            Else
                Try
                    ' CStr keeps a fractional part, so 20.1 gives the suffix 20.1, while a whole
                    ' value such as 25.0 gives just 25.
                    m_oAxDbDoc = m_oAcadApp.GetInterfaceObject("ObjectDBX.AxDbDocument." & CStr(dVersion))

                Catch ex As Exception
                    ' fall back to the major version of the interface
                    m_oAxDbDoc = m_oAcadApp.GetInterfaceObject("ObjectDBX.AxDbDocument." & CStr(CInt(dVersion)))

                End Try
            End If
            ' Reached only when one of the requests above returned without an exception, so
            ' m_oAxDbDoc now holds the new document object.
            Return True

        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Asks directly for the version-17 document interface. It returns True when the request
    ''' succeeds and False when it throws, and a failure leaves m_oAxDbDoc as it was.
    ''' </summary>
    Public Function GetObjectDBX17() As Boolean

        Try
            m_oAxDbDoc = m_oAcadApp.GetInterfaceObject("ObjectDBX.AxDbDocument.17")
            Return True

        Catch ex As Exception
            Return False
        End Try


    End Function

    ''' <summary>
    ''' Same as GetObjectDBX17 but for the version-16 interface. It can be used when the year table
    ''' in GetObjectDBX is not wanted.
    ''' </summary>
    Public Function GetObjectDBX16() As Boolean

        Try
            m_oAxDbDoc = m_oAcadApp.GetInterfaceObject("ObjectDBX.AxDbDocument.16")

            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Nothing until a GetObjectDBX call succeeds, and Nothing again after Cleanup. Callers receive
    ''' the same object reference the methods here work on, so edits made through it are seen by
    ''' this class.
    ''' </summary>
    Public ReadOnly Property Document() As Object
        Get
            Document = m_oAxDbDoc
        End Get
    End Property

    ''' <summary>
    ''' Releases the document. After this, a GetObjectDBX call is needed again before any scan or
    ''' OpenDoc.
    ''' </summary>
    Public Sub Cleanup()
        m_oAxDbDoc = Nothing
        ' Collecting and then waiting for finalizers lets the runtime release the wrapper of the
        ' dropped COM document now, rather than at some later collection.
        GC.Collect()
        GC.WaitForPendingFinalizers()

    End Sub

    ''' <summary>
    ''' Loads the drawing file sName into the current document object, so a GetObjectDBX call must
    ''' have succeeded first. It returns True when Open returns normally.
    ''' </summary>
    Public Function OpenDoc(ByVal sName As String) As Boolean
        Try
            m_oAxDbDoc.Open(sName)
            Return True

        Catch ex As Exception
            ' This is the message raised when no document object exists yet. It is formatted
            ' through clsError and reported as False.
            If ex.Message = "Object variable or With block variable not set." Then
                clsError.FormatErrorText(ex, "")
                Return False
            End If
        End Try
    End Function

    ''' <summary>
    ''' Collects layout blocks that are flagged as external references into a Collection keyed by
    ''' handle. It returns Nothing rather than an empty collection.
    ''' </summary>
    Private Function GetXrefsOLD() As Collection
        'gets xrefs and attached images used in layouts

        Dim oCollect As New Collection
        Dim oBlk As Object
        Dim oBlkRefs As Object
        Dim oLayout As Object
        Dim oExtRef As Object

        For Each oLayout In m_oAxDbDoc.Layouts
            oBlk = oLayout.Block
            If oBlk.IsXRef Then
                'is xref
                On Error Resume Next
                'addition to workaround AutoCAD bug
                oExtRef = oBlk
                ' Adding a second item with an existing handle key raises an error, which On Error
                ' Resume Next swallows, so each handle enters the collection only once.
                oCollect.Add(oExtRef, CStr(oExtRef.Handle))
                On Error GoTo 0
            Else
                'check its block references
                For Each oBlkRefs In oBlk
                Next
            End If
        Next

        If oCollect.Count > 0 Then
            Return oCollect
        Else
            Return Nothing
        End If

    End Function


    ''' <summary>
    ''' Does the same walk as Get_Xrefs but gathers the objects into a Collection keyed by handle
    ''' instead of a table. It returns Nothing when nothing qualifies.
    ''' </summary>
    Public Function Get_XrefsOLD2() As Collection
        'gets xrefs and attached images used in layouts

        Dim oCollect As New Collection
        Dim oBlk As Object
        Dim oBlkRefs As Object
        Dim oLayout As Object
        Dim oExtRef As Object

        For Each oLayout In m_oAxDbDoc.Layouts
            oBlk = oLayout.Block
            If oBlk.IsXRef Then
                'is xref
                On Error Resume Next
                'addition to workaround AutoCAD bug
                oExtRef = oBlk
                oCollect.Add(oExtRef, CStr(oExtRef.Handle))
                On Error GoTo 0
            Else
                'check its block references
                For Each oBlkRefs In oBlk
                    ' Two tests apply in turn: ObjectName picks out block references, and the COM
                    ' type name then keeps only the external-reference inserts.
                    If oBlkRefs.ObjectName = "AcDbBlockReference" Then
                        'is block reference
                        If TypeName(oBlkRefs) = "IAcadExternalReference" Then
                            oExtRef = oBlkRefs
                            'addition to workaround AutoCAD bug
                            On Error Resume Next
                            ' A duplicate handle key raises an error that is swallowed here, so an
                            ' insert found twice is stored once.
                            oCollect.Add(oExtRef, CStr(oExtRef.Handle))
                            On Error GoTo 0
                        End If
                    End If
                Next
            End If
        Next

        If oCollect.Count > 0 Then
            Return oCollect
        Else
            Return Nothing
        End If

    End Function


    ''' <summary>
    ''' Builds a four-column table of external references. A layout block flagged IsXRef becomes a
    ''' row itself; otherwise the external-reference inserts inside that layout block are listed.
    ''' Each row holds the object, its Path, its Name and its Handle.
    ''' </summary>
    Public Function Get_Xrefs() As DataTable
        Dim dtXrefs As DataTable
        Dim oBlk As Object
        Dim oBlkRefs As Object
        Dim oLayout As Object
        Dim oExtRef As Object

        dtXrefs = New DataTable

        ' These columns are added without a type, so each one defaults to String.
        dtXrefs.Columns.Add("AcadExternalReference")
        dtXrefs.Columns.Add("FullPath")
        dtXrefs.Columns.Add("FileName")
        dtXrefs.Columns.Add("Handle")


        For Each oLayout In m_oAxDbDoc.Layouts
            oBlk = oLayout.Block
            If oBlk.IsXRef Then
                'is xref
                On Error Resume Next
                'addition to workaround AutoCAD bug
                oExtRef = oBlk
                ' If reading Path, Name or Handle throws, On Error Resume Next skips the whole
                ' Rows.Add statement, and that entity adds no row.
                dtXrefs.Rows.Add(oExtRef, oExtRef.Path, oExtRef.Name, oExtRef.Handle)
                On Error GoTo 0
            Else
                'check its block references
                For Each oBlkRefs In oBlk
                    If oBlkRefs.ObjectName = "AcDbBlockReference" Then
                        'is block reference
                        If TypeName(oBlkRefs) = "IAcadExternalReference" Then
                            oExtRef = oBlkRefs
                            'addition to workaround AutoCAD bug
                            On Error Resume Next
                            ' The same error handling as above applies, so an insert whose
                            ' properties cannot be read is left out of the table.
                            dtXrefs.Rows.Add(oExtRef, oExtRef.Path, oExtRef.Name, oExtRef.Handle)
                            On Error GoTo 0
                        End If
                    End If
                Next
            End If
        Next

        ' An empty scan returns Nothing, not an empty table, so callers must test for Nothing
        ' before reading Rows.
        If dtXrefs.Rows.Count > 0 Then
            Return dtXrefs
        Else
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' Repoints and renames one external-reference definition, found by its current name in the
    ''' Blocks table. It returns an empty string on success. Otherwise it returns a fixed message
    ''' for blank input or for a value that did not take effect, or the exception message when the
    ''' lookup or an assignment throws.
    ''' </summary>
    Public Function Change_Xref_Path(ByRef sExtReferenceOldName As String, ByRef sNewName As String, ByRef sNewPath As String) As String

        'ExtReferenceName is the currernt name of the dwg xref that should be changed

        Dim oBlk As Object
        Dim oExtRef As Object


        ' All three inputs must be non-empty. A single blank input stops the method before the
        ' document is touched.
        If sExtReferenceOldName = "" Or sNewName = "" Or sNewPath = "" Then
            Return "Missing input"
        End If

        Try
            oBlk = m_oAxDbDoc.Blocks.Item(sExtReferenceOldName)
            oExtRef = oBlk
            ' The path is written and read back before the name changes. So if the path does not
            ' take effect, the result is Cannot change path. and the old name is left untouched.
            oExtRef.Path = sNewPath
            If oExtRef.Path <> sNewPath Then

                Return "Cannot change path."

            End If

            ' The rename is checked the same way. After it succeeds, sExtReferenceOldName no
            ' longer finds this block, so a repeat call must pass sNewName as the old name.
            oExtRef.Name = sNewName
            If oExtRef.Name <> sNewName Then

                Return "Cannot change name."

            End If

            Return ""

        Catch ex As Exception
            Return ex.Message
        End Try

    End Function

    ''' <summary>
    ''' Public entry point to GetBlockReferencesDBX. It returns a handle-keyed Collection of
    ''' inserts, or Nothing when the layouts hold none.
    ''' </summary>
    Public Function BlockRefs() As Collection
        BlockRefs = GetBlockReferencesDBX()
    End Function

    ''' <summary>
    ''' Writes the document under its own Name. Returns True once the file is written, False when
    ''' saving fails.
    ''' </summary>
    Public Function Save() As Boolean
        Try
            m_oAxDbDoc.SaveAs(m_oAxDbDoc.Name)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Tests each block table record name for the search text as a case-insensitive substring,
    ''' layouts and external references included, and stops at the first hit. Example: a search for
    ''' door matches DOOR_01. Unlike the scans below, it does not poll the exit button.
    ''' </summary>
    Public Function IsBlockDefinitionPresent(ByRef sBlockDefinitionSearch As String) As Boolean

        For Each oBlock In m_oAxDbDoc.Blocks

            ' Lets the form process pending messages between records, so it stays responsive while
            ' a large table is walked.
            Application.DoEvents()

            If oBlock.Name.ToUpper.Contains(sBlockDefinitionSearch.ToUpper) Then
                Return True
            End If
        Next

        Return False

    End Function

    ''' <summary>
    ''' Walks the block of every layout, Model included, looking for an insert whose EffectiveName
    ''' contains the search text in any case. It returns False both when nothing matches and when
    ''' the scan is stopped, so the result alone does not show which of the two happened.
    ''' </summary>
    Public Function IsBlockReferencePresent(ByRef sBlockReferenceSearch As String) As Boolean

        'outer loop
        For Each oLayout In m_oAxDbDoc.Layouts
            'inner loop
            For Each oBlock In oLayout.Block

                ' Processes pending form messages before each entity, which lets the exit button's
                ' text change while the scan runs.
                Application.DoEvents()

                ' The scan goes on only while the exit button reads Cancel. As soon as its text is
                ' anything else, the function returns at the next entity.
                If Form1.btnExit.Text = "Cancel" Then
                    If oBlock.ObjectName = "AcDbBlockReference" Then
                        If oBlock.EffectiveName.ToUpper.Contains(sBlockReferenceSearch.ToUpper) Then
                            Return True
                        End If
                    End If
                Else
                    Return False

                End If

            Next 'inner loop
        Next

        Return False

    End Function

    ''' <summary>
    ''' Looks for one insert that passes three filters at once: its EffectiveName contains
    ''' sBlockReferenceSearch, one of its dynamic property names contains sPropertyName, and that
    ''' property's value contains sPropertyValue. Each filter ignores case, and an empty filter
    ''' accepts anything. Example: the arguments "", "WIDTH", "" are true for the first insert that
    ''' has a dynamic property whose name contains WIDTH.
    ''' </summary>
    Public Function IsBlockReferenceAndPropertyPresent(ByRef sBlockReferenceSearch As String, ByRef sPropertyName As String, ByRef sPropertyValue As String) As Boolean

        'outer loop
        For Each oLayout In m_oAxDbDoc.Layouts
            'inner loop
            For Each oBlock In oLayout.Block

                Application.DoEvents()

                If Form1.btnExit.Text = "Cancel" Then
                    If oBlock.ObjectName = "AcDbBlockReference" Then
                        If oBlock.EffectiveName.ToUpper.Contains(sBlockReferenceSearch.ToUpper) Or sBlockReferenceSearch.Length = 0 Then
                            'get the properties of the blockreference
                            Dim returnedProperties As Object = oBlock.GetDynamicBlockProperties
                            'loop through the dynamic blovk properties thant has been returned.
                            For Each oProperty In returnedProperties

                                'the property name matches or no property name is given
                                If oProperty.PropertyName.ToString.ToUpper.Contains(sPropertyName.ToUpper) Or sPropertyName.Length = 0 Then

                                    'check if the value of the property  is null
                                    If Not oProperty.value Is Nothing Then

                                        ' The value is turned into text with ToString before the
                                        ' substring test, so a numeric value of 1200 passes a
                                        ' value filter of 20.
                                        If oProperty.value.ToString.ToUpper.Contains(sPropertyValue.ToUpper) Or sPropertyValue.Length = 0 Then
                                            Return True
                                        End If
                                    Else
                                        ' A property whose value is Nothing passes only when no
                                        ' value filter is given.
                                        If sPropertyValue.Length = 0 Then
                                            Return True
                                        End If
                                    End If
                                End If
                            Next

                        End If
                    End If
                Else
                    Return False

                End If

            Next 'inner loop
        Next

        Return False

    End Function


    ''' <summary>
    ''' Adds one row per layer to dt and fills its FileID and Name columns, which the caller's table
    ''' must already have. Any failure returns False, but the rows added before it stay in dt.
    ''' </summary>
    Public Function Get_Layers(ByRef dt As DataTable,
                               lFileID As Long) As Boolean
        Dim oLayers As Object
        Try

            For Each oLayers In m_oAxDbDoc.Layers
                Dim row As DataRow = dt.Rows.Add()
                row("FileID") = lFileID
                row("Name") = oLayers.Name
            Next
            oLayers = Nothing

            Return True

        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Older form of GetTextItems. It appends to the first table of ds and returns ds itself, with
    ''' no exception handling, so an error reaches the caller.
    ''' </summary>
    Public Function GetTextItemsOLD(ds As DataSet, lFileID As Long) As DataSet
        'No layer associated to a text item

        'model space
        For Each oItems In m_oAxDbDoc.ModelSpace
            ' A stop ends only this pass. The paper-space and definition passes then stop at their
            ' first entity, because they check the button text again.
            If Form1.btnExit.Text = "Cancel" Then
                If Not oItems.ObjectName = "AcDbBlockReference" Then
                    Application.DoEvents()

                    'filter out entrites with blank strings
                    If oItems.ObjectName = "AcDbText" Or
                        oItems.ObjectName = "AcDbMText" Or
                        oItems.ObjectName = "AcDbAttribute" Or
                        oItems.ObjectName = "AcDbAttributeDefinition" Then

                        Dim row As DataRow = ds.Tables(0).Rows.Add()
                        row("FileID") = lFileID
                        row("TextInModelSpace") = oItems.TextString

                    End If
                End If
            Else
                Exit For
            End If
        Next

        ' paper space
        For Each oItems In m_oAxDbDoc.PaperSpace
            If Form1.btnExit.Text = "Cancel" Then
                If Not oItems.ObjectName = "AcDbBlockReference" Then
                    Application.DoEvents()

                    'filter out entrites with blank strings
                    If oItems.ObjectName = "AcDbText" Or
                        oItems.ObjectName = "AcDbMText" Or
                        oItems.ObjectName = "AcDbAttribute" Or
                        oItems.ObjectName = "AcDbAttributeDefinition" Then


                        Dim row As DataRow = ds.Tables(0).Rows.Add()
                        row("FileID") = lFileID
                        row("TextInPaperSpace") = oItems.TextString

                    End If
                End If
            Else
                Exit For
            End If

        Next


        'Block definitions
        For Each oBlock In m_oAxDbDoc.Blocks

            Application.DoEvents()
            If Form1.btnExit.Text = "Cancel" Then
                ' Keeps ordinary definitions only: names containing a vertical bar, external
                ' references and layout blocks are skipped. InStr returns 0 when the bar is
                ' absent.
                If InStr(1, oBlock.Name, "|", CompareMethod.Text) = 0 _
                    And oBlock.IsXRef = False _
                    And oBlock.IsLayout = False Then
                    For Each oItems In oBlock
                        If oItems.ObjectName = "AcDbText" Or
                            oItems.ObjectName = "AcDbMText" Then

                            Dim row As DataRow = ds.Tables(0).Rows.Add()
                            row("FileID") = lFileID
                            row("TextInBlocks") = oItems.TextString

                        End If
                    Next
                End If
            Else
                Exit For
            End If
        Next

        Return ds

    End Function

    ''' <summary>
    ''' Collects text from three places into dt: model-space text, paper-space text, and text inside
    ''' ordinary definitions. Each row gets FileID and exactly one of TextInModelSpace,
    ''' TextInPaperSpace or TextInBlocks, so the other two stay empty. It returns False if any
    ''' late-bound read throws, and the rows added before that stay.
    ''' </summary>
    Public Function GetTextItems(ByRef dt As DataTable,
                                 lFileID As Long) As Boolean

        Try
            'model space
            For Each oItems In m_oAxDbDoc.ModelSpace
                If Form1.btnExit.Text = "Cancel" Then
                    ' Inserts are skipped before the type filter, so their attribute references
                    ' are not read here. Only attribute objects lying directly in the space are
                    ' collected.
                    If Not oItems.ObjectName = "AcDbBlockReference" Then
                        Application.DoEvents()
                        'filter out entrites with blank strings
                        If oItems.ObjectName = "AcDbText" Or
                            oItems.ObjectName = "AcDbMText" Or
                            oItems.ObjectName = "AcDbAttribute" Or
                            oItems.ObjectName = "AcDbAttributeDefinition" Then
                            ' Rows.Add() with no arguments appends an empty row, which is then
                            ' filled. So dt needs FileID, TextInModelSpace, TextInPaperSpace and
                            ' TextInBlocks columns.
                            Dim row As DataRow = dt.Rows.Add()
                            row("FileID") = lFileID
                            row("TextInModelSpace") = oItems.TextString
                        End If
                    End If
                Else
                    ' A stop leaves this pass only. Each later pass sees the same button text and
                    ' leaves at its first entity.
                    Exit For
                End If
            Next

            ' paper space
            For Each oItems In m_oAxDbDoc.PaperSpace
                If Form1.btnExit.Text = "Cancel" Then
                    If Not oItems.ObjectName = "AcDbBlockReference" Then
                        Application.DoEvents()
                        'filter out entrites with blank strings
                        If oItems.ObjectName = "AcDbText" Or
                            oItems.ObjectName = "AcDbMText" Or
                            oItems.ObjectName = "AcDbAttribute" Or
                            oItems.ObjectName = "AcDbAttributeDefinition" Then
                            Dim row As DataRow = dt.Rows.Add()
                            row("FileID") = lFileID
                            row("TextInPaperSpace") = oItems.TextString
                        End If
                    End If
                Else
                    Exit For
                End If

            Next


            'Block definitions
            For Each oBlock In m_oAxDbDoc.Blocks

                Application.DoEvents()
                If Form1.btnExit.Text = "Cancel" Then
                    If InStr(1, oBlock.Name, "|", CompareMethod.Text) = 0 _
                    And oBlock.IsXRef = False _
                    And oBlock.IsLayout = False Then
                        ' Inside definitions only AcDbText and AcDbMText are taken; attribute
                        ' definitions there are not listed.
                        For Each oItems In oBlock
                            If oItems.ObjectName = "AcDbText" Or
                                oItems.ObjectName = "AcDbMText" Then
                                Dim row As DataRow = dt.Rows.Add()
                                row("FileID") = lFileID
                                row("TextInBlocks") = oItems.TextString
                            End If
                        Next
                    End If
                Else
                    Exit For
                End If
            Next


            ' Reached after all three passes, including passes cut short by a stop, so True does
            ' not mean that every entity was read.
            Return True

        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns True at the first text, multiline text, attribute or attribute definition in model
    ''' or paper space whose TextString contains sTextSearch, as IsTextInEntity decides. Inserts are
    ''' passed over. A false flag skips its space, so with both flags false the result is False at
    ''' once.
    ''' </summary>
    Public Function IsTextPresent(ByRef sTextSearch As String,
                                  ByRef bCaseSensitive As Boolean,
                                  bModelSpace As Boolean, bPaperSpace As Boolean) As Boolean

        'THis function will search all the objects in each block. A block can be a layout or a block definition

        If bModelSpace Then
            For Each oBlock In m_oAxDbDoc.ModelSpace

                If Form1.btnExit.Text = "Cancel" Then
                    If Not oBlock.ObjectName = "AcDbBlockReference" Then
                        Application.DoEvents()

                        If IsTextInEntity(sTextSearch, bCaseSensitive, oBlock) Then
                            Return True
                        End If
                    End If
                Else
                    ' A stop returns False, the same result as no match.
                    Return False

                End If

            Next
        End If

        If bPaperSpace Then

            'do the paper spaces

            For Each oBlock In m_oAxDbDoc.PaperSpace

                If Form1.btnExit.Text = "Cancel" Then
                    If Not oBlock.ObjectName = "AcDbBlockReference" Then
                        Application.DoEvents()

                        If IsTextInEntity(sTextSearch, bCaseSensitive, oBlock) Then
                            Return True
                        End If
                    End If
                Else
                    Return False

                End If
            Next

        End If

        Return False

    End Function


    ''' <summary>
    ''' Central find-and-replace pass. For each enabled area it takes the text-bearing entities,
    ''' runs each text through DoReplaceString once per lookup row, and writes the changed text back
    ''' when bReplace_Text__Replace is set. Without that flag the same matches are found and logged
    ''' as Opened OK, but no entity changes. lTextMatches and lTextEntities are running totals, so
    ''' they keep growing across calls. It returns True if any lookup row matched anywhere.
    ''' </summary>
    Public Function SearchReplaceText(ByRef dtFiles As System.Data.DataTable,
                                      ByRef lTextMatches As Long,
                                      ByRef lTextEntities As Long,
                                      ByRef sLookupDataFromExcel() As String,
                                      ByRef sReplaceDataFromExcel() As String,
                                      ByRef bCaseSensitive As Boolean,
                                      ByRef bWholeWord As Boolean,
                                      bModelSpace As Boolean,
                                      bPaperSpace As Boolean,
                                      bBlockDefinitions As Boolean,
                                      bModelSpaceAttributes As Boolean,
                                      bPaperSpaceAttributes As Boolean,
                                      bFindReplaceTextFromExcelFile As Boolean,
                                      bReplace_Text__Replace As Boolean) As Boolean

        'Replaces text in entities and attributes

        Dim o As Object
        Dim i As Long

        ' Becomes True at the first DoReplaceString result above 0. It is returned as it stands
        ' when a stop cuts the scan short.
        Dim bTextChecked As Boolean = False


        'do the modelspace
        If bModelSpace Then

            For Each oBlock In m_oAxDbDoc.ModelSpace

                If Form1.btnExit.Text = "Cancel" Then
                    Application.DoEvents()

                    ' Attribute references are not in this list. The attribute passes further down
                    ' reach them through their inserts.
                    If oBlock.ObjectName = "AcDbText" Or
                           oBlock.ObjectName = "AcDbMText" Or
                           oBlock.ObjectName = "AcDbAttributeDefinition" Then

                        ' sTextOld is passed by reference to DoReplaceString and comes back
                        ' holding the rewritten text. So each lookup row works on the result of
                        ' the row before it: rows A to B and then B to C turn A into C within one
                        ' entity.
                        Dim sTextOld As String = oBlock.TextString
                        ' The loop starts one past LBound, so the first element of both arrays is
                        ' never used. For arrays sized 0 to 3, rows 1, 2 and 3 are tried, and
                        ' sReplaceDataFromExcel must reach at least the same upper bound.
                        For i = LBound(sLookupDataFromExcel) + 1 To UBound(sLookupDataFromExcel)

                            ' Together the three clauses admit every row except an empty lookup
                            ' while bFindReplaceTextFromExcelFile is True. Outside that mode, an
                            ' empty lookup reaches DoReplaceString, which logs the entity without
                            ' changing it.
                            If (sLookupDataFromExcel(i) <> String.Empty And bFindReplaceTextFromExcelFile) Or
                                (sLookupDataFromExcel(i) = String.Empty And Not bFindReplaceTextFromExcelFile) Or
                                (sLookupDataFromExcel(i) <> String.Empty And Not bFindReplaceTextFromExcelFile) Then


                                If DoReplaceString(dtFiles,
                                                  lTextMatches,
                                                  lTextEntities,
                                                  sTextOld,
                                                  oBlock.Layer,
                                                  sLookupDataFromExcel(i),
                                                  sReplaceDataFromExcel(i),
                                                  bCaseSensitive,
                                                  bWholeWord,
                                                  oBlock.Handle, bReplace_Text__Replace) > 0 Then
                                    bTextChecked = True
                                    ' The entity is written after each matching row, not once at
                                    ' the end. Without the replace flag, the text in the drawing
                                    ' stays as it was read.
                                    If bReplace_Text__Replace Then oBlock.TextString = sTextOld
                                End If

                            End If

                        Next
                    End If
                Else
                    ' On a stop, returns what has been found so far; the remaining areas are not
                    ' visited.
                    Return bTextChecked
                End If
            Next
        End If


        'do the paperspace
        If bPaperSpace Then

            'works only for LayoutCollection
            'outer loop
            For Each oLayout In m_oAxDbDoc.Layouts

                'discard the Model (space) Layout tab
                If InStr(UCase(oLayout.Name), "MODEL") = 0 Then
                    'inner loop
                    For Each oBlock In oLayout.Block

                        If Form1.btnExit.Text = "Cancel" Then
                            Application.DoEvents()

                            ' Paper-space layouts use the same type list and lookup loop as model
                            ' space, taking the entities of each non-Model layout block in turn.
                            If oBlock.ObjectName = "AcDbText" Or
                                   oBlock.ObjectName = "AcDbMText" Or
                                   oBlock.ObjectName = "AcDbAttributeDefinition" Then

                                Dim sTextOld As String = oBlock.TextString
                                For i = LBound(sLookupDataFromExcel) + 1 To UBound(sLookupDataFromExcel)


                                    If (sLookupDataFromExcel(i) <> String.Empty And bFindReplaceTextFromExcelFile) Or
                                (sLookupDataFromExcel(i) = String.Empty And Not bFindReplaceTextFromExcelFile) Or
                                (sLookupDataFromExcel(i) <> String.Empty And Not bFindReplaceTextFromExcelFile) Then

                                        If DoReplaceString(dtFiles,
                                                              lTextMatches,
                                                              lTextEntities,
                                                              sTextOld,
                                                              oBlock.Layer,
                                                              sLookupDataFromExcel(i),
                                                              sReplaceDataFromExcel(i),
                                                              bCaseSensitive,
                                                              bWholeWord,
                                                              oBlock.Handle, bReplace_Text__Replace) > 0 Then
                                            bTextChecked = True
                                            If bReplace_Text__Replace Then oBlock.TextString = sTextOld
                                        End If
                                    End If

                                Next
                            End If
                        Else
                            ' On a stop, returns the result so far and skips the later areas.
                            Return bTextChecked

                        End If
                    Next
                End If
            Next

        End If

        'do the blockdefs
        If bBlockDefinitions Then

            ' Keeps ordinary definitions only, by the same vertical-bar, IsXRef and IsLayout tests
            ' used elsewhere. The stop test sits inside the entity loop, so a definition with no
            ' entities is passed without checking the button.
            For Each oBlock In m_oAxDbDoc.Blocks
                If InStr(1, oBlock.Name, "|", CompareMethod.Text) = 0 _
                    And oBlock.IsXRef = False _
                    And oBlock.IsLayout = False Then
                    For Each o In oBlock

                        If Form1.btnExit.Text = "Cancel" Then
                            Application.DoEvents()

                            ' Inside definitions only AcDbText and AcDbMText are searched, not
                            ' attribute definitions.
                            If o.ObjectName = "AcDbText" Or
                                   o.ObjectName = "AcDbMText" Then

                                Dim sTextOld As String = o.TextString
                                For i = LBound(sLookupDataFromExcel) + 1 To UBound(sLookupDataFromExcel)

                                    If (sLookupDataFromExcel(i) <> String.Empty And bFindReplaceTextFromExcelFile) Or
                                        (sLookupDataFromExcel(i) = String.Empty And Not bFindReplaceTextFromExcelFile) Or
                                        (sLookupDataFromExcel(i) <> String.Empty And Not bFindReplaceTextFromExcelFile) Then

                                        If DoReplaceString(dtFiles,
                                                           lTextMatches,
                                                           lTextEntities,
                                                           sTextOld,
                                                           o.Layer,
                                                           sLookupDataFromExcel(i),
                                                           sReplaceDataFromExcel(i),
                                                           bCaseSensitive,
                                                           bWholeWord,
                                                           o.Handle, bReplace_Text__Replace) > 0 Then
                                            bTextChecked = True
                                            ' Writes the rewritten text to the entity inside the
                                            ' definition, so every insert of that definition shows
                                            ' the change.
                                            If bReplace_Text__Replace Then o.TextString = sTextOld
                                        End If
                                    End If
                                Next
                            End If
                        Else
                            Return bTextChecked
                        End If
                    Next
                End If
            Next
        End If

        'do model space attributes
        If bModelSpaceAttributes Then


            For Each oBlock In m_oAxDbDoc.ModelSpace

                If Form1.btnExit.Text = "Cancel" Then
                    Application.DoEvents()
                    If oBlock.ObjectName = "AcDbBlockReference" Then

                        ' GetAttributes returns the variable attributes and GetConstantAttributes
                        ' the constant ones. Both arrays are handled the same way, with each
                        ' attribute tried against every lookup row.
                        If oBlock.HasAttributes Then

                            '//This code changes all TEXT attributes
                            '//Get attribute references from the IAcadBlockReference object
                            Dim varOne As Long
                            Dim varTwo As Long
                            Dim attRefs As Object = oBlock.GetAttributes

                            ' Runs from LBound to UBound of the returned array, and each element
                            ' is addressed late-bound by its index.
                            For varOne = LBound(attRefs) To UBound(attRefs)

                                Dim sTextOld As String = attRefs(varOne).TextString

                                For varTwo = LBound(sLookupDataFromExcel) + 1 To UBound(sLookupDataFromExcel)

                                    If (sLookupDataFromExcel(varTwo) <> String.Empty And bFindReplaceTextFromExcelFile) Or
                                        (sLookupDataFromExcel(varTwo) = String.Empty And Not bFindReplaceTextFromExcelFile) Or
                                        (sLookupDataFromExcel(varTwo) <> String.Empty And Not bFindReplaceTextFromExcelFile) Then


                                        If DoReplaceString(dtFiles,
                                                           lTextMatches,
                                                           lTextEntities,
                                                           sTextOld,
                                                           attRefs(varOne).Layer,
                                                           sLookupDataFromExcel(varTwo),
                                                           sReplaceDataFromExcel(varTwo),
                                                           bCaseSensitive,
                                                           bWholeWord,
                                                           attRefs(varOne).Handle, bReplace_Text__Replace) > 0 Then
                                            bTextChecked = True
                                            ' Writes back through the same array element that was
                                            ' read at the top of this loop, after each lookup row
                                            ' that matched.
                                            If bReplace_Text__Replace Then attRefs(varOne).TextString = sTextOld
                                        End If
                                    End If

                                Next
                            Next

                            '//This code changes all Constant attributes
                            '//Get constants attribute references from the IAcadBlockReference object
                            attRefs = oBlock.GetConstantAttributes
                            For varOne = LBound(attRefs) To UBound(attRefs)

                                Dim sTextOld As String = attRefs(varOne).TextString
                                For varTwo = LBound(sLookupDataFromExcel) + 1 To UBound(sLookupDataFromExcel)

                                    If (sLookupDataFromExcel(varTwo) <> String.Empty And bFindReplaceTextFromExcelFile) Or
                                        (sLookupDataFromExcel(varTwo) = String.Empty And Not bFindReplaceTextFromExcelFile) Or
                                        (sLookupDataFromExcel(varTwo) <> String.Empty And Not bFindReplaceTextFromExcelFile) Then

                                        If DoReplaceString(dtFiles,
                                                       lTextMatches,
                                                       lTextEntities,
                                                       sTextOld,
                                                       attRefs(varOne).Layer,
                                                       sLookupDataFromExcel(varTwo),
                                                       sReplaceDataFromExcel(varTwo),
                                                       bCaseSensitive,
                                                       bWholeWord,
                                                       attRefs(varOne).Handle, bReplace_Text__Replace) > 0 Then
                                            bTextChecked = True
                                            If bReplace_Text__Replace Then attRefs(varOne).TextString = sTextOld
                                        End If
                                    End If
                                Next
                            Next

                        End If
                    End If
                Else
                    ' On a stop, returns the result so far; the paper-space attribute pass is not
                    ' visited.
                    Return bTextChecked
                End If
            Next


        End If

        'do paperspace attributes
        If bPaperSpaceAttributes Then


            'works only for LayoutCollection
            'outer loop
            For Each oLayout In m_oAxDbDoc.Layouts

                'discard the Model (space) Layout tab
                If InStr(UCase(oLayout.Name), "MODEL") = 0 Then
                    'inner loop
                    For Each oBlock In oLayout.Block

                        If Form1.btnExit.Text = "Cancel" Then
                            Application.DoEvents()
                            ' Applies the same attribute handling as the model-space pass to
                            ' inserts in each layout except Model.
                            If oBlock.ObjectName = "AcDbBlockReference" Then

                                If oBlock.HasAttributes Then

                                    '//This code changes all TEXT attributes
                                    '//Get attribute references from the IAcadBlockReference object
                                    Dim varOne As Long
                                    Dim varTwo As Long
                                    Dim attRefs As Object = oBlock.GetAttributes

                                    For varOne = LBound(attRefs) To UBound(attRefs)

                                        Dim sTextOld As String = attRefs(varOne).TextString

                                        For varTwo = LBound(sLookupDataFromExcel) + 1 To UBound(sLookupDataFromExcel)

                                            If (sLookupDataFromExcel(varTwo) <> String.Empty And bFindReplaceTextFromExcelFile) Or
                                                (sLookupDataFromExcel(varTwo) = String.Empty And Not bFindReplaceTextFromExcelFile) Or
                                                (sLookupDataFromExcel(varTwo) <> String.Empty And Not bFindReplaceTextFromExcelFile) Then


                                                If DoReplaceString(dtFiles,
                                                                    lTextMatches,
                                                                    lTextEntities,
                                                                    sTextOld,
                                                                    attRefs(varOne).Layer,
                                                                    sLookupDataFromExcel(varTwo),
                                                                    sReplaceDataFromExcel(varTwo),
                                                                    bCaseSensitive,
                                                                    bWholeWord,
                                                                    attRefs(varOne).Handle, bReplace_Text__Replace) > 0 Then
                                                    bTextChecked = True
                                                    If bReplace_Text__Replace Then attRefs(varOne).TextString = sTextOld
                                                End If
                                            End If

                                        Next
                                    Next

                                    '//This code changes all Constant attributes
                                    '//Get constants attribute references from the IAcadBlockReference object
                                    attRefs = oBlock.GetConstantAttributes
                                    For varOne = LBound(attRefs) To UBound(attRefs)

                                        Dim sTextOld As String = attRefs(varOne).TextString
                                        For varTwo = LBound(sLookupDataFromExcel) + 1 To UBound(sLookupDataFromExcel)

                                            If (sLookupDataFromExcel(varTwo) <> String.Empty And bFindReplaceTextFromExcelFile) Or
                                                (sLookupDataFromExcel(varTwo) = String.Empty And Not bFindReplaceTextFromExcelFile) Or
                                                (sLookupDataFromExcel(varTwo) <> String.Empty And Not bFindReplaceTextFromExcelFile) Then

                                                If DoReplaceString(dtFiles,
                                                               lTextMatches,
                                                               lTextEntities,
                                                               sTextOld,
                                                               attRefs(varOne).Layer,
                                                               sLookupDataFromExcel(varTwo),
                                                               sReplaceDataFromExcel(varTwo),
                                                               bCaseSensitive,
                                                               bWholeWord,
                                                               attRefs(varOne).Handle, bReplace_Text__Replace) > 0 Then
                                                    bTextChecked = True
                                                    If bReplace_Text__Replace Then attRefs(varOne).TextString = sTextOld
                                                End If
                                            End If
                                        Next
                                    Next

                                End If
                            End If
                        Else
                            ' On a stop, returns the result so far.
                            Return bTextChecked
                        End If
                    Next
                End If
            Next

        End If
        ' Reached after every enabled area has been scanned. It is True if any lookup row matched.
        Return bTextChecked

    End Function

    Public Function SearchReplaceTextOLD(ByRef lTextMatches As Long,
                                         ByRef lTextEntities As Long,
                                         ByRef sLookupDataFromExcel() As String,
                                         ByRef sReplaceDataFromExcel() As String,
                                         ByRef bCaseSensitive As Boolean,
                                         ByRef bWholeWord As Boolean,
                                         bModelSpace As Boolean, bPaperSpace As Boolean,
                                         bBlockDefinitions As Boolean,
                                         bModelSpaceAttributes As Boolean,
                                         bPaperSpaceAttributes As Boolean,
                                         bFindReplaceTextFromExcelFile As Boolean) As Boolean

        'THis function will search all the objects in each block. A block can be a layout or a block definition

        Dim o As Object
        Dim i As Long

        Dim bTextChecked As Boolean = False


        'do the modelspace
        If bModelSpace Then

            For Each oBlock In m_oAxDbDoc.ModelSpace

                If Form1.btnExit.Text = "Cancel" Then
                    Application.DoEvents()

                    If oBlock.ObjectName = "AcDbText" Or
                           oBlock.ObjectName = "AcDbMText" Or
                           oBlock.ObjectName = "AcDbAttributeDefinition" Then

                        Dim sTextOld As String = oBlock.TextString
                        For i = LBound(sLookupDataFromExcel) + 1 To UBound(sLookupDataFromExcel)


                            If (sLookupDataFromExcel(i) <> String.Empty And bFindReplaceTextFromExcelFile) Or
                                (sLookupDataFromExcel(i) = String.Empty And Not bFindReplaceTextFromExcelFile) Or
                                (sLookupDataFromExcel(i) <> String.Empty And Not bFindReplaceTextFromExcelFile) Then
                            End If
                        Next
                    End If
                Else
                    Return bTextChecked

                End If

            Next
        End If


        'do the paperspace
        If bPaperSpace Then

            'works only for LayoutCollection
            'outer loop
            For Each oLayout In m_oAxDbDoc.Layouts
                'discard the Model (space) Layout tab
                If InStr(UCase(oLayout.Name), "MODEL") = 0 Then
                    'inner loop
                    For Each oBlock In oLayout.Block

                        If Form1.btnExit.Text = "Cancel" Then
                            Application.DoEvents()

                            If oBlock.ObjectName = "AcDbText" Or
                                   oBlock.ObjectName = "AcDbMText" Or
                                   oBlock.ObjectName = "AcDbAttributeDefinition" Then

                                Dim sTextOld As String = oBlock.TextString
                                For i = LBound(sLookupDataFromExcel) + 1 To UBound(sLookupDataFromExcel)


                                    If (sLookupDataFromExcel(i) <> String.Empty And bFindReplaceTextFromExcelFile) Or
                                (sLookupDataFromExcel(i) = String.Empty And Not bFindReplaceTextFromExcelFile) Or
                                (sLookupDataFromExcel(i) <> String.Empty And Not bFindReplaceTextFromExcelFile) Then
                                    End If

                                Next
                            End If
                        Else
                            Return bTextChecked

                        End If
                    Next
                End If
            Next

        End If


        'do the blockdefs
        If bBlockDefinitions Then

            For Each oBlock In m_oAxDbDoc.Blocks
                If InStr(1, oBlock.Name, "|", CompareMethod.Text) = 0 And oBlock.IsXRef = False And oBlock.IsLayout = False Then
                    For Each o In oBlock

                        If Form1.btnExit.Text = "Cancel" Then
                            Application.DoEvents()

                            If o.ObjectName = "AcDbText" Or
                                   o.ObjectName = "AcDbMText" Then

                                Dim sTextOld As String = o.TextString
                                For i = LBound(sLookupDataFromExcel) + 1 To UBound(sLookupDataFromExcel)

                                    If (sLookupDataFromExcel(i) <> String.Empty And bFindReplaceTextFromExcelFile) Or
                                        (sLookupDataFromExcel(i) = String.Empty And Not bFindReplaceTextFromExcelFile) Or
                                        (sLookupDataFromExcel(i) <> String.Empty And Not bFindReplaceTextFromExcelFile) Then
                                    End If
                                Next

                            End If
                        Else
                            Return bTextChecked
                        End If
                    Next
                End If

            Next
        End If

        'do model space attributes
        If bModelSpaceAttributes Then


            For Each oBlock In m_oAxDbDoc.ModelSpace

                If Form1.btnExit.Text = "Cancel" Then
                    Application.DoEvents()
                    If oBlock.ObjectName = "AcDbBlockReference" Then

                        If oBlock.HasAttributes Then

                            '//Get attribute references from the IAcadBlockReference object
                            Dim varOne As Long
                            Dim varTwo As Long
                            Dim attRefs As Object = oBlock.GetAttributes

                            For varOne = LBound(attRefs) To UBound(attRefs)

                                Dim sTextOld As String = attRefs(varOne).TextString


                                For varTwo = LBound(sLookupDataFromExcel) + 1 To UBound(sLookupDataFromExcel)

                                    If (sLookupDataFromExcel(varTwo) <> String.Empty And bFindReplaceTextFromExcelFile) Or
                                        (sLookupDataFromExcel(varTwo) = String.Empty And Not bFindReplaceTextFromExcelFile) Or
                                        (sLookupDataFromExcel(varTwo) <> String.Empty And Not bFindReplaceTextFromExcelFile) Then

                                    End If
                                Next

                            Next

                            '//Get constants attribute references from the IAcadBlockReference object
                            attRefs = oBlock.GetConstantAttributes
                            For varOne = LBound(attRefs) To UBound(attRefs)

                                Dim sTextOld As String = attRefs(varOne).TextString
                                For varTwo = LBound(sLookupDataFromExcel) + 1 To UBound(sLookupDataFromExcel)

                                    If (sLookupDataFromExcel(varTwo) <> String.Empty And bFindReplaceTextFromExcelFile) Or
                                        (sLookupDataFromExcel(varTwo) = String.Empty And Not bFindReplaceTextFromExcelFile) Or
                                        (sLookupDataFromExcel(varTwo) <> String.Empty And Not bFindReplaceTextFromExcelFile) Then

                                    End If
                                Next
                            Next

                        End If
                    End If
                Else
                    Return bTextChecked
                End If
            Next


        End If

        'do paperspace attributes
        If bPaperSpaceAttributes Then


            'works only for LayoutCollection
            'outer loop
            For Each oLayout In m_oAxDbDoc.Layouts

                'discard the Model (space) Layout tab
                If InStr(UCase(oLayout.Name), "MODEL") = 0 Then
                    'inner loop
                    For Each oBlock In oLayout.Block

                        If Form1.btnExit.Text = "Cancel" Then
                            Application.DoEvents()
                            If oBlock.ObjectName = "AcDbBlockReference" Then

                                If oBlock.HasAttributes Then

                                    '//Get attribute references from the IAcadBlockReference object
                                    Dim varOne As Long
                                    Dim varTwo As Long
                                    Dim attRefs As Object = oBlock.GetAttributes

                                    For varOne = LBound(attRefs) To UBound(attRefs)

                                        Dim sTextOld As String = attRefs(varOne).TextString

                                        For varTwo = LBound(sLookupDataFromExcel) + 1 To UBound(sLookupDataFromExcel)

                                            If (sLookupDataFromExcel(varTwo) <> String.Empty And bFindReplaceTextFromExcelFile) Or
                                                (sLookupDataFromExcel(varTwo) = String.Empty And Not bFindReplaceTextFromExcelFile) Or
                                                (sLookupDataFromExcel(varTwo) <> String.Empty And Not bFindReplaceTextFromExcelFile) Then
                                            End If

                                        Next
                                    Next

                                    '//Get constants attribute references from the IAcadBlockReference object
                                    attRefs = oBlock.GetConstantAttributes
                                    For varOne = LBound(attRefs) To UBound(attRefs)

                                        Dim sTextOld As String = attRefs(varOne).TextString
                                        For varTwo = LBound(sLookupDataFromExcel) + 1 To UBound(sLookupDataFromExcel)

                                            If (sLookupDataFromExcel(varTwo) <> String.Empty And bFindReplaceTextFromExcelFile) Or
                                                (sLookupDataFromExcel(varTwo) = String.Empty And Not bFindReplaceTextFromExcelFile) Or
                                                (sLookupDataFromExcel(varTwo) <> String.Empty And Not bFindReplaceTextFromExcelFile) Then

                                            End If
                                        Next
                                    Next

                                End If
                            End If
                        Else
                            Return bTextChecked
                        End If
                    Next
                End If
            Next

        End If


        Return bTextChecked

    End Function

    ''' <summary>
    ''' Read-only counterpart of SearchReplaceAttributeByTag. For each attribute whose tag appears
    ''' in dtAttributeValueAndTag, it records the file, the tag and the current text in
    ''' dtReplaceDataResults and adds one to lTextMatches, without writing to the drawing. The tag
    ''' table needs a Tag column, and paper-space matches also read NewValue.
    ''' </summary>
    Public Function SearchAttributeByTag(ByRef sPathAndFileName As String,
                                         ByRef lTextMatches As Long,
                                         ByRef dtAttributeValueAndTag As System.Data.DataTable,
                                         bModelSpaceAttributes As Boolean,
                                         bPaperSpaceAttributes As Boolean,
                                         ByRef dtReplaceDataResults As System.Data.DataTable) As Boolean

        'Gets a datatable that contains the link between tag and new value.
        'Do the block references and entities have attributes?

        Dim bTextFound As Boolean = False

        If bModelSpaceAttributes Then
            For Each oBlock In m_oAxDbDoc.ModelSpace 'modelspace
                If Form1.btnExit.Text = "Cancel" Then
                    If oBlock.ObjectName = "AcDbBlockReference" Then
                        'this is the block
                        'has attributes
                        If oBlock.HasAttributes Then

                            '//Get attribute references from the IAcadBlockReference object
                            Dim varOne As Long
                            Dim attRefs As Object = oBlock.GetAttributes

                            For varOne = LBound(attRefs) To UBound(attRefs)

                                Dim rowNewValueFinder() As System.Data.DataRow

                                ' Single quotes in the tag are doubled because the filter is a
                                ' DataTable expression literal. Example: the tag A'B becomes the
                                ' filter Tag = 'A''B'.
                                rowNewValueFinder = dtAttributeValueAndTag.Select("Tag = '" + CStr(attRefs(varOne).TagString).Replace("'", "''") + "'")

                                ' Only a tag that matches exactly one row counts. A tag with no
                                ' matching row, or with several, leaves the attribute unrecorded.
                                If rowNewValueFinder.Length = 1 Then

                                    lTextMatches += 1

                                    bTextFound = True

                                    ' Model-space result rows carry three values: the file, the
                                    ' tag and the current text.
                                    dtReplaceDataResults.Rows.Add(sPathAndFileName,
                                                              attRefs(varOne).TagString,
                                                              attRefs(varOne).TextString)

                                    'delete row so it cannot match another tag
                                    rowNewValueFinder(0).Delete()
                                    dtAttributeValueAndTag.EndInit()
                                End If
                            Next

                            '//Get constants attribute references from the IAcadBlockReference object
                            attRefs = oBlock.GetConstantAttributes

                            For varOne = LBound(attRefs) To UBound(attRefs)
                                Dim rowNewValueFinder() As System.Data.DataRow

                                rowNewValueFinder = dtAttributeValueAndTag.Select("Tag = '" + CStr(attRefs(varOne).TagString).Replace("'", "''") + "'")

                                If rowNewValueFinder.Length = 1 Then

                                    lTextMatches += 1

                                    bTextFound = True

                                    dtReplaceDataResults.Rows.Add(sPathAndFileName,
                                                              attRefs(varOne).TagString,
                                                              attRefs(varOne).TextString)

                                    'delete row so it cannot match another tag
                                    rowNewValueFinder(0).Delete()
                                    dtAttributeValueAndTag.EndInit()
                                End If

                            Next

                        End If
                    End If
                Else
                    Return bTextFound
                End If

                ' Stops scanning as soon as the tag table reports no rows, because no further
                ' attribute could then match.
                If dtAttributeValueAndTag.Rows.Count < 1 Then
                    Return bTextFound
                End If

            Next

        End If

        'do paperspaces
        If bPaperSpaceAttributes Then
            'outer loop
            For Each oLayout In m_oAxDbDoc.Layouts

                'discard the Model (space) Layout tab
                If InStr(UCase(oLayout.Name), "MODEL") = 0 Then
                    'inner loop
                    For Each oBlock In oLayout.Block

                        If Form1.btnExit.Text = "Cancel" Then
                            Application.DoEvents()
                            If oBlock.ObjectName = "AcDbBlockReference" Then
                                If oBlock.HasAttributes Then

                                    '//Get attribute references from the IAcadBlockReference object
                                    Dim varOne As Long
                                    Dim attRefs As Object = oBlock.GetAttributes

                                    For varOne = LBound(attRefs) To UBound(attRefs)
                                        Dim rowNewValue() As System.Data.DataRow

                                        rowNewValue = dtAttributeValueAndTag.Select("Tag = '" + CStr(attRefs(varOne).TagString).Replace("'", "''") + "'")

                                        If rowNewValue.Length = 1 Then

                                            lTextMatches += 1

                                            bTextFound = True

                                            ' Paper-space result rows add the requested NewValue
                                            ' as a fourth value.
                                            dtReplaceDataResults.Rows.Add(sPathAndFileName,
                                                              attRefs(varOne).TagString,
                                                              attRefs(varOne).TextString,
                                                              rowNewValue(0)("NewValue"))

                                            'delete row so it cannot match another tag
                                            rowNewValue(0).Delete()
                                            ' Because the matched row is deleted, a second
                                            ' attribute with the same tag later in the scan finds
                                            ' nothing, and only the first one met is recorded.
                                            dtAttributeValueAndTag.EndInit()

                                        End If
                                    Next

                                    '//Get constants attribute references from the IAcadBlockReference object
                                    attRefs = oBlock.GetConstantAttributes
                                    For varOne = LBound(attRefs) To UBound(attRefs)

                                        Dim rowNewValue() As System.Data.DataRow

                                        rowNewValue = dtAttributeValueAndTag.Select("Tag = '" + CStr(attRefs(varOne).TagString).Replace("'", "''") + "'")

                                        If rowNewValue.Length = 1 Then

                                            lTextMatches += 1

                                            bTextFound = True

                                            dtReplaceDataResults.Rows.Add(sPathAndFileName,
                                                              attRefs(varOne).TagString,
                                                              attRefs(varOne).TextString,
                                                              rowNewValue(0)("NewValue"))

                                            'delete row so it cannot match another tag
                                            rowNewValue(0).Delete()
                                            dtAttributeValueAndTag.EndInit()
                                        End If

                                    Next

                                End If
                            End If
                        Else
                            Return bTextFound
                        End If
                        ' This check runs after every entity, and returning here also ends the
                        ' outer layout loop.
                        If dtAttributeValueAndTag.Rows.Count < 1 Then
                            Return bTextFound
                        End If

                    Next
                End If
            Next

        End If

        Return bTextFound

    End Function

    ''' <summary>
    ''' Writes new attribute values by tag. An attribute whose TagString matches exactly one row of
    ''' dtAttributeValueAndTag receives that row's NewValue, and the old text, tag and new value are
    ''' logged with the file in dtReplaceDataResults. The tag row is then deleted, so each row is
    ''' applied at most once per call. Example: with rows DRAWNO to A12 and REV to B, and three
    ''' inserts carrying DRAWNO, only the first DRAWNO met changes.
    ''' </summary>
    Public Function SearchReplaceAttributeByTag(ByRef sPathAndFileName As String,
                                                ByRef lTextMatches As Long,
                                                ByRef dtAttributeValueAndTag As System.Data.DataTable,
                                                bModelSpaceAttributes As Boolean,
                                                bPaperSpaceAttributes As Boolean,
                                                ByRef dtReplaceDataResults As System.Data.DataTable) As Boolean


        'Gets a datatable that contains the link between tag and new value.
        'Do the block references and entities have attributes?

        Dim bTextReplaced As Boolean = False
        Dim strOldAttr As String

        If bModelSpaceAttributes Then
            For Each oBlock In m_oAxDbDoc.ModelSpace 'modelspace
                If Form1.btnExit.Text = "Cancel" Then
                    If oBlock.ObjectName = "AcDbBlockReference" Then
                        'this is the block
                        'has attributes
                        If oBlock.HasAttributes Then

                            '//This code changes all TEXT attributes
                            '//Get attribute references from the IAcadBlockReference object
                            Dim varOne As Long
                            Dim attRefs As Object = oBlock.GetAttributes

                            For varOne = LBound(attRefs) To UBound(attRefs)

                                Dim rowNewValueFinder() As System.Data.DataRow

                                rowNewValueFinder = dtAttributeValueAndTag.Select("Tag = '" + CStr(attRefs(varOne).TagString).Replace("'", "''") + "'")

                                If rowNewValueFinder.Length = 1 Then

                                    lTextMatches += 1

                                    bTextReplaced = True

                                    ' The old text must be read before the assignment below;
                                    ' otherwise the log would show the new value in both places.
                                    strOldAttr = attRefs(varOne).TextString
                                    attRefs(varOne).TextString = rowNewValueFinder(0)("NewValue")
                                    dtReplaceDataResults.Rows.Add(sPathAndFileName,
                                                              attRefs(varOne).TagString,
                                                              strOldAttr,
                                                              rowNewValueFinder(0)("NewValue"))
                                    'delete row so it cannot match another tag
                                    rowNewValueFinder(0).Delete()
                                    dtAttributeValueAndTag.EndInit()
                                End If
                            Next

                            '//This code changes all Constant attributes
                            '//Get constants attribute references from the IAcadBlockReference object
                            attRefs = oBlock.GetConstantAttributes

                            For varOne = LBound(attRefs) To UBound(attRefs)
                                Dim rowNewValueFinder() As System.Data.DataRow

                                rowNewValueFinder = dtAttributeValueAndTag.Select("Tag = '" + CStr(attRefs(varOne).TagString).Replace("'", "''") + "'")

                                If rowNewValueFinder.Length = 1 Then

                                    lTextMatches += 1

                                    bTextReplaced = True

                                    strOldAttr = attRefs(varOne).TextString
                                    attRefs(varOne).TextString = rowNewValueFinder(0)("NewValue")

                                    dtReplaceDataResults.Rows.Add(sPathAndFileName,
                                                              attRefs(varOne).TagString,
                                                              strOldAttr,
                                                              rowNewValueFinder(0)("NewValue"))

                                    'delete row so it cannot match another tag
                                    rowNewValueFinder(0).Delete()
                                    dtAttributeValueAndTag.EndInit()
                                End If

                            Next

                        End If
                    End If
                Else
                    Return bTextReplaced
                End If

                ' Once the tag table reports no rows, the remaining model-space entities and the
                ' paper-space pass are skipped.
                If dtAttributeValueAndTag.Rows.Count < 1 Then
                    Return bTextReplaced
                End If

            Next

        End If

        'do paperspaces
        If bPaperSpaceAttributes Then
            'outer loop
            For Each oLayout In m_oAxDbDoc.Layouts

                'discard the Model (space) Layout tab
                If InStr(UCase(oLayout.Name), "MODEL") = 0 Then
                    'inner loop
                    For Each oBlock In oLayout.Block

                        If Form1.btnExit.Text = "Cancel" Then
                            Application.DoEvents()
                            If oBlock.ObjectName = "AcDbBlockReference" Then
                                If oBlock.HasAttributes Then

                                    '//This code changes all TEXT attributes
                                    '//Get attribute references from the IAcadBlockReference object
                                    Dim varOne As Long
                                    Dim attRefs As Object = oBlock.GetAttributes

                                    For varOne = LBound(attRefs) To UBound(attRefs)
                                        Dim rowNewValue() As System.Data.DataRow

                                        rowNewValue = dtAttributeValueAndTag.Select("Tag = '" + CStr(attRefs(varOne).TagString).Replace("'", "''") + "'")

                                        If rowNewValue.Length = 1 Then

                                            lTextMatches += 1

                                            bTextReplaced = True

                                            strOldAttr = attRefs(varOne).TextString
                                            ' Paper-space matches also copy the old text into the
                                            ' tag row's OldValue column before the row is deleted;
                                            ' the model-space pass does not do this.
                                            rowNewValue(0)("OldValue") = attRefs(varOne).TextString
                                            attRefs(varOne).TextString = rowNewValue(0)("NewValue")

                                            dtReplaceDataResults.Rows.Add(sPathAndFileName,
                                                              attRefs(varOne).TagString,
                                                              strOldAttr,
                                                              rowNewValue(0)("NewValue"))

                                            'delete row so it cannot match another tag
                                            rowNewValue(0).Delete()
                                            dtAttributeValueAndTag.EndInit()

                                        End If
                                    Next

                                    '//This code changes all Constant attributes
                                    '//Get constants attribute references from the IAcadBlockReference object
                                    attRefs = oBlock.GetConstantAttributes
                                    For varOne = LBound(attRefs) To UBound(attRefs)

                                        Dim rowNewValue() As System.Data.DataRow

                                        rowNewValue = dtAttributeValueAndTag.Select("Tag = '" + CStr(attRefs(varOne).TagString).Replace("'", "''") + "'")

                                        If rowNewValue.Length = 1 Then

                                            lTextMatches += 1

                                            bTextReplaced = True

                                            strOldAttr = attRefs(varOne).TextString
                                            rowNewValue(0)("OldValue") = attRefs(varOne).TextString
                                            attRefs(varOne).TextString = rowNewValue(0)("NewValue")


                                            dtReplaceDataResults.Rows.Add(sPathAndFileName,
                                                              attRefs(varOne).TagString,
                                                              strOldAttr,
                                                              rowNewValue(0)("NewValue"))

                                            'delete row so it cannot match another tag
                                            rowNewValue(0).Delete()
                                            dtAttributeValueAndTag.EndInit()
                                        End If

                                    Next

                                End If
                            End If
                        Else
                            Return bTextReplaced
                        End If
                        ' Checked after each entity, and returning here ends both loops once no
                        ' tag rows remain.
                        If dtAttributeValueAndTag.Rows.Count < 1 Then
                            Return bTextReplaced
                        End If

                    Next
                End If
            Next

        End If

        Return bTextReplaced

    End Function

    ''' <summary>
    ''' Applies one lookup row to one entity's text. It finds the next match from index, replaces
    ''' that single occurrence, logs a row in dtFiles and adds one to lTextMatches, repeating until
    ''' no match is left. When at least one match was made, lTextEntities rises by one and 1 is
    ''' returned. sTextNew is updated in place for the caller. An empty sLookupData skips the
    ''' search, logs the text unchanged, and still counts as one match and one entity.
    ''' </summary>
    Private Function DoReplaceString(ByRef dtFiles As System.Data.DataTable,
                                     ByRef lTextMatches As Long,
                                     ByRef lTextEntities As Long,
                                     ByRef sTextNew As String,
                                     ByVal sLayer As String,
                                     ByVal sLookupData As String,
                                     ByVal sReplaceData As String,
                                     ByVal bCaseSensitive As Boolean,
                                     ByVal bWholeWord As Boolean,
                                     ByRef sHandle As String,
                                     ByVal bReplace_Text__Replace As Boolean) As Integer

        Dim oMatch As Match = Nothing

        ' we don't want to count matches in the same Entity twice
        Dim bAlreadyCounted As Boolean = False

        ' need to temporarily save text in case not saved and need to be reset
        Dim sTextOld As String = sTextNew

        ' Builds a literal search: GetRegExpression escapes sLookupData, adds word boundaries when
        ' bWholeWord is set, and ignores case unless bCaseSensitive is set.
        Dim myRegEx As Regex = GetRegExpression(sLookupData, , , bWholeWord, bCaseSensitive)

        If sLookupData <> String.Empty Then

            Dim index As Integer = 0
            ' index may equal the text length, which Regex.Match accepts; at that point the next
            ' match fails and the loop exits.
            Do While index <= Len(sTextNew)

                oMatch = myRegEx.Match(sTextNew, index)


                If oMatch.Success And sLookupData <> "" Then

                    bAlreadyCounted = True

                    ' Count 1 from the match's start rewrites just the match found. Example:
                    ' "A-A-A" with lookup "A" and replacement "B" becomes "B-A-A", then "B-B-A",
                    ' then "B-B-B". That is three passes, three log rows and lTextMatches + 3, but
                    ' lTextEntities + 1. Each "$" of sReplaceData is doubled, so the replacement is
                    ' written as typed and "$0" is no substitution.
                    Dim iLength As Integer = Len(sTextNew)
                    ' Example with a longer replacement: "A-A" with lookup A and replacement BB
                    ' gives "BB-A". The next search then starts at 0 + 1 + 4 - 3 = 2, just past
                    ' BB, so text that was just inserted is never searched again.
                    sTextNew = myRegEx.Replace(sTextNew, sReplaceData.Replace("$", "$$"), 1, oMatch.Index)
                    ' continue with the next search after the replacement
                    index = oMatch.Index + oMatch.Length + Len(sTextNew) - iLength

                    ' Each log row pairs sTextOld, the text as it was when this call began, with
                    ' the text after this single replacement. For A-A-A the rows read A-A-A to
                    ' B-A-A, A-A-A to B-B-A, and A-A-A to B-B-B.
                    If bReplace_Text__Replace Then

                        ' The row layout is document name, status, time, True, text before, text
                        ' after, layer and handle, so dtFiles needs eight columns that accept
                        ' these values in this order.
                        dtFiles.Rows.Add(m_oAxDbDoc.Name,
                                             "Replaced",
                                             Now,
                                             True, sTextOld, sTextNew, sLayer, sHandle)

                    Else

                        dtFiles.Rows.Add(m_oAxDbDoc.Name,
                                             "Opened OK",
                                             Now,
                                             True, sTextOld, sTextNew, sLayer, sHandle)
                    End If

                    lTextMatches = lTextMatches + 1

                Else
                    Exit Do
                End If
            Loop

        Else
            ' With no lookup text the entity is still logged and counted once, with the same text
            ' before and after.
            bAlreadyCounted = True

            If bReplace_Text__Replace Then

                dtFiles.Rows.Add(m_oAxDbDoc.Name,
                                         "Replaced",
                                         Now,
                                         True, sTextOld, sTextNew, sLayer, sHandle)

            Else

                dtFiles.Rows.Add(m_oAxDbDoc.Name,
                                         "Opened OK",
                                         Now,
                                         True, sTextOld, sTextNew, sLayer, sHandle)
            End If

            lTextMatches = lTextMatches + 1

        End If

        ' bAlreadyCounted is set once per call, however many matches were made, so lTextEntities
        ' grows by at most one here.
        If bAlreadyCounted Then
            lTextEntities = lTextEntities + 1
            Return 1
        Else
            Return 0
        End If

    End Function

    Private Function DoReplaceStringOLD(ByRef lTextMatches As Long,
                                     ByRef lTextEntities As Long,
                                     ByRef sTextNew As String,
                                     ByVal sLayer As String,
                                     ByVal sLookupData As String,
                                     ByVal sReplaceData As String,
                                     ByVal bCaseSensitive As Boolean,
                                     ByVal bWholeWord As Boolean,
                                     ByRef sHandle As String) As Integer

        Return 0

    End Function

    ''' <summary>
    ''' Turns a lookup string into a Regex. By default the text is escaped so it matches literally.
    ''' With bUseWildcards, * and ? become \w* and \w and the pattern is wrapped in word boundaries,
    ''' and with bUseRegulatExpression the text is used as a pattern unchanged. Whole-word mode adds
    ''' \b at both ends, and case is ignored unless bMatchCase is set.
    ''' </summary>
    Private Function GetRegExpression(ByVal sLookupData As String,
                                  Optional ByVal bUseRegulatExpression As Boolean = False,
                                  Optional ByVal bUseWildcards As Boolean = False,
                                  Optional ByVal bMatchWholeWord As Boolean = False,
                                  Optional ByVal bMatchCase As Boolean = False) As Regex

        Dim lookupData As String = sLookupData
        If Not bUseRegulatExpression Then
            If bUseWildcards Then
                ' Example: AB* becomes \bAB\w*\b, which matches AB, ABC or AB_1 as a whole word.
                lookupData = lookupData.Replace("*", "\w*")
                lookupData = lookupData.Replace("?", "\w")
                lookupData = String.Format("{0}{1}{0}", "\b", lookupData)
            Else
                ' Example: A.B becomes A\.B, so the dot matches only a dot; in whole-word mode it
                ' then becomes \bA\.B\b.
                lookupData = Regex.Escape(lookupData)
            End If
        End If
        If bMatchWholeWord Then
            lookupData = String.Format("{0}{1}{0}", "\b", lookupData)
        End If
        If bMatchCase Then
            Return New Regex(lookupData)
        Else
            Return New Regex(lookupData, RegexOptions.IgnoreCase)
        End If

    End Function


    Public Function IsTextPresentInBlockReferences(ByRef sTextSearch As String,
                                  ByRef bCaseSensitive As Boolean,
                                  bModelSpace As Boolean, bPaperSpace As Boolean) As Boolean

        Return True

    End Function


    ''' <summary>
    ''' Searches the entities inside ordinary definitions for sTextSearch through IsTextInEntity,
    ''' skipping nested inserts, and returns True at the first hit. A stop returns False.
    ''' </summary>
    Public Function IsTextPresentInBlocksDefinitions(ByRef sTextSearch As String,
                                        ByRef bCaseSensitive As Boolean,
                                        bModelSpace As Boolean, bPaperSpace As Boolean) As Boolean

        'THis function will search all the objects in each block definition

        'Block definitions
        For Each oBlock In m_oAxDbDoc.Blocks

            Application.DoEvents()
            If Form1.btnExit.Text = "Cancel" Then
                If InStr(1, oBlock.Name, "|", CompareMethod.Text) = 0 And oBlock.IsXRef = False And oBlock.IsLayout = False Then
                    'inner loop
                    For Each o In oBlock

                        If o.ObjectName <> "AcDbBlockReference" Then
                            If IsTextInEntity(sTextSearch, bCaseSensitive, o) Then
                                Return True
                            End If
                        End If
                    Next
                End If
            Else
                Return False
            End If


        Next

        Return False
    End Function


    ''' <summary>
    ''' Tests the TextString of text, multiline text, attribute and attribute definition objects for
    ''' sTextSearch as a substring, folding case with UCase unless bCaseSensitive is set. Example: a
    ''' search for ab finds ABC only when bCaseSensitive is False. For any other object type the
    ''' function returns False.
    ''' </summary>
    Private Function IsTextInEntity(ByRef sTextSearch As String,
                                    ByRef bCaseSensitive As Boolean,
                                    oEntity As Object) As Boolean

        If oEntity.ObjectName = "AcDbText" Or
           oEntity.ObjectName = "AcDbMText" Or
           oEntity.ObjectName = "AcDbAttribute" Or
           oEntity.ObjectName = "AcDbAttributeDefinition" Then

            Dim sEntityText As String = oEntity.TextString

            If bCaseSensitive Then
                If sEntityText.Contains(sTextSearch) Then
                    Return True
                End If
            Else

                If UCase(sEntityText).Contains(UCase(sTextSearch)) Then
                    Return True
                End If
            End If

        ElseIf oEntity.ObjectName = "AcDbBlockReference" Then
        End If

    End Function


    ''' <summary>
    ''' Runs the same test as IsTextInEntity, but returns the entity's whole text on a hit and an
    ''' empty string otherwise.
    ''' </summary>
    Private Function SearchTextInEntity(ByRef sTextSearch As String,
                                    ByRef bCaseSensitive As Boolean,
                                    oEntity As Object) As String

        If oEntity.ObjectName = "AcDbText" Or
           oEntity.ObjectName = "AcDbMText" Or
           oEntity.ObjectName = "AcDbAttribute" Or
           oEntity.ObjectName = "AcDbAttributeDefinition" Then

            Dim sEntityText As String = oEntity.TextString

            If bCaseSensitive Then
                If sEntityText.Contains(sTextSearch) Then
                    Return sEntityText
                End If
            Else

                If UCase(sEntityText).Contains(UCase(sTextSearch)) Then
                    Return sEntityText
                End If
            End If

        ElseIf oEntity.ObjectName = "AcDbBlockReference" Then
        End If

        Return ""

    End Function


    ''' <summary>
    ''' Sets TextString of the first entity whose Handle equals sHandle. It searches all layouts,
    ''' Model included, and then ordinary definitions. Handles are compared as strings, so case must
    ''' match what Handle returns. Attribute references are reached through their inserts in the
    ''' layouts. After a stop the remaining entities are passed over and the result is False.
    ''' </summary>
    Public Function SearchReplaceByHandle(ByRef sHandle As String, ByRef sTextNew As String) As Boolean
        'outer loop
        For Each oLayout In m_oAxDbDoc.Layouts
            'inner loop
            For Each oBlock In oLayout.Block

                If Form1.btnExit.Text = "Cancel" Then
                    Application.DoEvents()

                    If oBlock.Handle = sHandle Then

                        oBlock.TextString = sTextNew

                        Return True
                    End If
                    ' Attribute references belong to their inserts.
                    If oBlock.ObjectName = "AcDbBlockReference" AndAlso oBlock.HasAttributes Then
                        ' An insert's attributes are searched right after the insert's own handle
                        ' is tested, so an attribute is found as soon as the scan reaches its
                        ' insert.
                        For Each oAtt In oBlock.GetAttributes
                            If oAtt.Handle = sHandle Then
                                oAtt.TextString = sTextNew
                                Return True
                            End If
                        Next
                    End If
                End If
            Next
        Next


        For Each oBlock In m_oAxDbDoc.Blocks
            If InStr(1, oBlock.Name, "|", CompareMethod.Text) = 0 And oBlock.IsXRef = False And oBlock.IsLayout = False Then
                For Each o In oBlock
                    If Form1.btnExit.Text = "Cancel" Then
                        Application.DoEvents()

                        If o.Handle = sHandle Then

                            o.TextString = sTextNew

                            Return True

                        End If

                    End If

                Next
            End If
        Next

        Return False

    End Function

    ''' <summary>
    ''' Older form of GetBlockDefinitions. It writes into the first table of ds and returns ds, with
    ''' no exception handling.
    ''' </summary>
    Public Function GetBlockDefinitionsOLD(ds As DataSet, lFileID As Long) As DataSet
        'all types of blocks
        For Each oBlock In m_oAxDbDoc.Blocks

            Application.DoEvents()
            If Form1.btnExit.Text = "Cancel" Then
                If InStr(1, oBlock.Name, "|", CompareMethod.Text) = 0 And oBlock.IsXRef = False And oBlock.IsLayout = False Then

                    Dim row As DataRow = ds.Tables(0).Rows.Add()
                    row("FileID") = lFileID
                    If oBlock.Name.Length > 0 Then
                        row("Name") = oBlock.Name
                    Else
                        row("Name") = "-error, no name-"
                    End If

                End If
            End If
        Next

        Return ds

    End Function

    ''' <summary>
    ''' Adds one row per ordinary definition with FileID and Name, skipping names that contain a
    ''' vertical bar, external references and layout blocks. An empty name is stored as the text
    ''' -error, no name-. It returns False if any late-bound read throws, and the rows added before
    ''' that stay.
    ''' </summary>
    Public Function GetBlockDefinitions(ByRef dt As DataTable, lFileID As Long) As Boolean
        'all types of blocks

        Try
            For Each oBlock In m_oAxDbDoc.Blocks

                Application.DoEvents()
                If Form1.btnExit.Text = "Cancel" Then
                    If InStr(1, oBlock.Name, "|", CompareMethod.Text) = 0 And oBlock.IsXRef = False And oBlock.IsLayout = False Then

                        Dim row As DataRow = dt.Rows.Add()
                        row("FileID") = lFileID
                        If oBlock.Name.Length > 0 Then
                            row("Name") = oBlock.Name
                        Else
                            row("Name") = "-error, no name-"
                        End If

                    End If
                End If
            Next
            Return True

        Catch ex As Exception
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Older form of GetBlockReferencesAndXrefsDBX. It writes into the first table of ds and
    ''' returns ds, so an exception from the fallback Name read reaches the caller.
    ''' </summary>
    Public Function GetBlockReferencesAndXrefsDBX_old(ds As DataSet, lFileID As Long) As DataSet

        'outer loop
        For Each oLayout In m_oAxDbDoc.Layouts
            'inner loop
            For Each oBlock In oLayout.Block

                Application.DoEvents()
                If Form1.btnExit.Text = "Cancel" Then
                    If oBlock.ObjectName = "AcDbBlockReference" Then

                        Dim oBlockRef As Object = oBlock

                        Dim row As DataRow = ds.Tables(0).Rows.Add()
                        row("FileID") = lFileID
                        Try
                            If oBlockRef.EffectiveName.Length > 0 Then
                                row("EffectiveName") = oBlockRef.EffectiveName
                            Else
                                row("EffectiveName") = "-error, no name-"
                            End If


                        Catch ex As Exception
                            If oBlockRef.Name.Length > 0 Then
                                row("EffectiveName") = oBlockRef.Name
                            Else
                                row("EffectiveName") = "-error, no name-"
                            End If

                        End Try

                    End If
                End If
            Next 'inner loop
        Next

        Return ds

    End Function

    ''' <summary>
    ''' Adds one row per insert found in any layout, Model included, with FileID and EffectiveName.
    ''' External-reference inserts are block references too, so they are listed here as well.
    ''' </summary>
    Public Function GetBlockReferencesAndXrefsDBX(ByRef dt As DataTable, lFileID As Long) As Boolean

        Try
            'outer loop
            For Each oLayout In m_oAxDbDoc.Layouts
                'inner loop
                For Each oBlock In oLayout.Block

                    Application.DoEvents()
                    If Form1.btnExit.Text = "Cancel" Then
                        If oBlock.ObjectName = "AcDbBlockReference" Then

                            Dim oBlockRef As Object = oBlock

                            ' The row is added before the name is read. If even the fallback Name
                            ' read throws, the row stays with only FileID filled and the function
                            ' returns False.
                            Dim row As DataRow = dt.Rows.Add()
                            row("FileID") = lFileID
                            ' EffectiveName is tried first, and if reading it throws, Name is used
                            ' instead. Either name, when empty, is stored as -error, no name-.
                            Try
                                If oBlockRef.EffectiveName.Length > 0 Then
                                    row("EffectiveName") = oBlockRef.EffectiveName
                                Else
                                    row("EffectiveName") = "-error, no name-"
                                End If


                            Catch ex As Exception
                                If oBlockRef.Name.Length > 0 Then
                                    row("EffectiveName") = oBlockRef.Name
                                Else
                                    row("EffectiveName") = "-error, no name-"
                                End If

                            End Try

                        End If
                    End If
                Next 'inner loop
            Next
            Return True

        Catch ex As Exception
            Return False
        End Try


    End Function


    ''' <summary>
    ''' Collects every insert in every layout, Model included, into a Collection keyed by handle. A
    ''' duplicate-key error is swallowed, so each handle appears once, and the function returns
    ''' Nothing when no insert is found.
    ''' </summary>
    Private Function GetBlockReferencesDBX() As Collection

        Dim oBlkRefs As Collection
        oBlkRefs = New Collection

        Dim oBlock As Object
        Dim oLayout As Object
        Dim oBlkRef As Object
        'outer loop
        For Each oLayout In m_oAxDbDoc.Layouts
            'inner loop
            oBlock = oLayout.Block
            For Each oBlkRef In oBlock
                'look for name of block reference
                If oBlkRef.ObjectName = "AcDbBlockReference" Then
                    On Error Resume Next
                    oBlkRefs.Add(oBlkRef, CStr(oBlkRef.Handle))
                    On Error GoTo 0
                End If
            Next 'inner loop
        Next

        ' Return
        If oBlkRefs.Count > 0 Then
            GetBlockReferencesDBX = oBlkRefs
        Else
            GetBlockReferencesDBX = Nothing
        End If

    End Function

End Class
