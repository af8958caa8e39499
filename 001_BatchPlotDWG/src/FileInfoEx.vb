''' <summary>
''' Wraps an IO.FileInfo built from a given path, and ToString returns only the file name without
''' its directory.
''' </summary>
Public Class FileInfoEx

    Public FileInfo As IO.FileInfo = Nothing

    Public Sub New(Path As String)

        FileInfo = New IO.FileInfo(Path)

    End Sub

    Public Overrides Function ToString() As String

        Return FileInfo.Name

    End Function

End Class
