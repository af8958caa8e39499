' Stand-in for AutoCAD's drawing database: a drawing is a DXF text file (a group code line, then its
' value line), whatever its extension. DxfItem holds one object of the file (from its code 0 on) as
' its list of groups; what the stand-in does not understand stays in the list and is written back.
Imports System.Globalization
Imports System.Text

Friend Class DxfItem
    Public ReadOnly Codes As New List(Of Integer)
    Public ReadOnly Values As New List(Of String)

    Public Sub New()
    End Sub

    ' Pairs: code, value, code, value ...
    Public Sub New(ParamArray aoPairs() As Object)
        For i As Integer = 0 To aoPairs.Length - 2 Step 2
            Add(CInt(aoPairs(i)), aoPairs(i + 1))
        Next
    End Sub

    Public ReadOnly Property Type As String
        Get
            Return If(Codes.Count > 0 AndAlso Codes(0) = 0, Values(0), "")
        End Get
    End Property

    Public Sub Add(iCode As Integer, oValue As Object)
        Codes.Add(iCode)
        Values.Add(Dxf.Str(oValue))
    End Sub

    ' Index of the first group with the code, after the subclass marker "100 sSubclass" when given
    ' (up to the next marker), and before the extended data (1001 on).
    Public Function Find(iCode As Integer, Optional sSubclass As String = Nothing) As Integer
        Dim i As Integer = 0
        If sSubclass IsNot Nothing Then
            ' An item without that subclass marker (written by hand) is searched whole.
            i = FindMarker(sSubclass) + 1
            If i = 0 Then sSubclass = Nothing
        End If
        For i = i To Codes.Count - 1
            If Codes(i) = 1001 OrElse (sSubclass IsNot Nothing AndAlso Codes(i) = 100) Then Exit For
            If Codes(i) = iCode Then Return i
        Next
        Return -1
    End Function

    Private Function FindMarker(sSubclass As String) As Integer
        For i As Integer = 0 To Codes.Count - 1
            If Codes(i) = 100 AndAlso Values(i) = sSubclass Then Return i
        Next
        Return -1
    End Function

    Public Function GetS(iCode As Integer, Optional sDefault As String = "", Optional sSubclass As String = Nothing) As String
        Dim i As Integer = Find(iCode, sSubclass)
        Return If(i < 0, sDefault, Values(i))
    End Function

    Public Function GetD(iCode As Integer, dDefault As Double, Optional sSubclass As String = Nothing) As Double
        Dim i As Integer = Find(iCode, sSubclass)
        Return If(i < 0, dDefault, Dxf.Num(Values(i)))
    End Function

    Public Function GetI(iCode As Integer, iDefault As Integer, Optional sSubclass As String = Nothing) As Integer
        Return CInt(GetD(iCode, iDefault, sSubclass))
    End Function

    ' Sets the group, or adds it at the end of the subclass (or before the extended data).
    Public Sub SetV(iCode As Integer, oValue As Object, Optional sSubclass As String = Nothing)
        Dim i As Integer = Find(iCode, sSubclass)
        If i >= 0 Then
            Values(i) = Dxf.Str(oValue)
            Return
        End If
        Dim iAt As Integer = Codes.Count
        Dim iFrom As Integer = If(sSubclass Is Nothing, 1, FindMarker(sSubclass) + 1)
        If sSubclass IsNot Nothing AndAlso iFrom = 0 Then iFrom = 1 : sSubclass = Nothing
        For j As Integer = iFrom To Codes.Count - 1
            If Codes(j) = 1001 OrElse (sSubclass IsNot Nothing AndAlso Codes(j) = 100) Then iAt = j : Exit For
        Next
        Codes.Insert(iAt, iCode)
        Values.Insert(iAt, Dxf.Str(oValue))
    End Sub

    Public Function Point(iCode As Integer) As Double()
        Return New Double() {GetD(iCode, 0), GetD(iCode + 10, 0), GetD(iCode + 20, 0)}
    End Function

    Public Function Clone() As DxfItem
        Dim o As New DxfItem
        o.Codes.AddRange(Codes)
        o.Values.AddRange(Values)
        Return o
    End Function
End Class

Friend Module Dxf
    Public Function Num(s As String) As Double
        Return Double.Parse(s.Trim(), NumberStyles.Float, CultureInfo.InvariantCulture)
    End Function

    Public Function Str(o As Object) As String
        If o Is Nothing Then Return ""
        If TypeOf o Is Boolean Then Return If(CBool(o), "1", "0")
        If TypeOf o Is Double OrElse TypeOf o Is Single Then Return CDbl(o).ToString("R", CultureInfo.InvariantCulture)
        Return Convert.ToString(o, CultureInfo.InvariantCulture)
    End Function

    ' A path as the program gives it (its folders may be joined with "\") as a path of this machine.
    Public Function LocalPath(sPath As String) As String
        If IO.Path.DirectorySeparatorChar = "/"c Then sPath = sPath.Replace("\"c, "/"c)
        Return IO.Path.GetFullPath(sPath)
    End Function

    ' Reads the lines of a file into sections: (name, items). The header section is one item of all its groups.
    Public Function Read(asLines() As String, sFile As String) As List(Of KeyValuePair(Of String, List(Of DxfItem)))
        Dim oSections As New List(Of KeyValuePair(Of String, List(Of DxfItem)))
        Dim oItems As List(Of DxfItem) = Nothing
        Dim oItem As DxfItem = Nothing
        Dim bHeader As Boolean
        Dim iCode As Integer
        For i As Integer = 0 To asLines.Length - 2 Step 2
            If Not Integer.TryParse(asLines(i).Trim(), iCode) Then Throw New InvalidDataException("Not a valid drawing file: " & sFile)
            Dim sValue As String = asLines(i + 1)
            If iCode = 0 AndAlso sValue.Trim() = "SECTION" Then
                oItems = New List(Of DxfItem)
                i += 2
                Dim sName As String = asLines(i + 1).Trim()
                oSections.Add(New KeyValuePair(Of String, List(Of DxfItem))(sName, oItems))
                bHeader = (sName = "HEADER")
                oItem = If(bHeader, New DxfItem, Nothing)
                If bHeader Then oItems.Add(oItem)
            ElseIf iCode = 0 AndAlso (sValue.Trim() = "ENDSEC" OrElse sValue.Trim() = "EOF") Then
                oItems = Nothing
            ElseIf oItems IsNot Nothing Then
                If iCode = 0 AndAlso Not bHeader Then
                    oItem = New DxfItem
                    oItems.Add(oItem)
                    sValue = sValue.Trim()
                End If
                If oItem IsNot Nothing Then oItem.Add(iCode, sValue)
            End If
        Next
        If oSections.Count = 0 Then Throw New InvalidDataException("Not a valid drawing file: " & sFile)
        Return oSections
    End Function

    Public Sub Write(sFile As String, oSections As List(Of KeyValuePair(Of String, List(Of DxfItem))))
        Dim oText As New StringBuilder
        For Each oSection In oSections
            oText.Append("  0" & vbLf & "SECTION" & vbLf & "  2" & vbLf & oSection.Key & vbLf)
            For Each oItem As DxfItem In oSection.Value
                For i As Integer = 0 To oItem.Codes.Count - 1
                    oText.Append(oItem.Codes(i).ToString().PadLeft(3)).Append(vbLf).Append(oItem.Values(i)).Append(vbLf)
                Next
            Next
            oText.Append("  0" & vbLf & "ENDSEC" & vbLf)
        Next
        oText.Append("  0" & vbLf & "EOF" & vbLf)
        IO.File.WriteAllText(sFile, oText.ToString(), New UTF8Encoding(False))
    End Sub
End Module
