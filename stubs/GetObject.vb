' Stand-in for the Visual Basic run-time's GetObject(, ProgId), which under Mono has no running
' object table to look in. Compiled into the program (root namespace), so the program's calls bind
' here. A running stand-in registers itself as AppDomain data "ROT:<progid>"; without one, the
' stand-in made by CreateObject attaches to the running session process (acad, EXCEL) or throws.
Public Module RunningObjectTable

    Public Function GetObject(Optional PathName As String = Nothing, Optional [Class] As String = Nothing) As Object
        If Not String.IsNullOrEmpty(PathName) Then Return Microsoft.VisualBasic.Interaction.GetObject(PathName, [Class])
        Dim o As Object = AppDomain.CurrentDomain.GetData("ROT:" & [Class].ToLowerInvariant())
        If o IsNot Nothing Then Return o
        AppDomain.CurrentDomain.SetData("ROT.Attach", [Class])
        Try
            Return CreateObject([Class])
        Finally
            AppDomain.CurrentDomain.SetData("ROT.Attach", Nothing)
        End Try
    End Function

End Module
