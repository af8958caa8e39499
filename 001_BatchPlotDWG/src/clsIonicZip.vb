' Builds zip archives with the Ionic.Zip library and reports failures as message strings, where an
' empty string means success. DoZip replaces the shared archive, adds each file at the archive
' root, raises DoneWithFile after each one, then saves. The Add methods and SaveZip all work on
' the same m_oZip, so direct callers must add first and save afterwards.
Imports System.IO

Public Class clsIonicZip
    Public Event DoneWithFile(ByVal iFileCount As Integer, ByVal strFileName As String)
    ''' <summary>
    ''' Entries accumulate here across Add calls until DoZip replaces it or SaveZip writes it.
    ''' </summary>
    Private m_oZip As New Ionic.Zip.ZipFile

    Public Function DoZip(ByVal sFullPathFilesToZip() As String, ByVal sDestinationZipFile As String) As String
        Dim sFullPathFileToZip As String = ""
        Dim sMessage As String = ""
        ' Files added by an earlier call that returned early are dropped.
        m_oZip = New Ionic.Zip.ZipFile
        Try
            Dim iFilesAdded As Integer = 0
            For Each sFullPathFileToZip In sFullPathFilesToZip
                ' Counted before the add, so for three files the events report 1, 2 and 3.
                iFilesAdded += 1
                sMessage = AddFileNoPath(sFullPathFileToZip)
                If sMessage <> "" Then
                    ' Stops at the first failing file; no event fires for it and nothing is saved.
                    Return sMessage
                Else
                    RaiseEvent DoneWithFile(iFilesAdded, sFullPathFileToZip)
                End If
            Next
            sMessage = SaveZip(sDestinationZipFile)
            Return sMessage
        Catch ex As System.Exception
            Return ex.Message
        End Try
    End Function

    Public Function AddFileSpecificPath(ByVal sFullPathFileToZip As String, ByVal sDirectoryPathInArchiveIfAny As String) As String
        If System.IO.File.Exists(sFullPathFileToZip) = True Then
            Try
                m_oZip.AddFile(sFullPathFileToZip, sDirectoryPathInArchiveIfAny)
                Return ""
            Catch ex As Exception
                Return ex.Message
            End Try
        Else
            Return "File Not Found"
        End If
    End Function

    Public Function AddFileNoPath(ByVal sFullPathFileToZip As String) As String
        If System.IO.File.Exists(sFullPathFileToZip) = True Then
            Try
                ' An empty directory puts the file at the root, so two files with the same name
                ' from different folders map to the same entry.
                m_oZip.AddFile(sFullPathFileToZip, "")
                Return ""
            Catch ex As Exception
                Return ex.Message
            End Try
        Else
            Return "File Not Found"
        End If
    End Function

    Public Function AddFileOriginalPath(ByVal sFullPathFileToZip As String) As String
        If System.IO.File.Exists(sFullPathFileToZip) = True Then
            Try
                ' Keeps the file's own directory path inside the archive.
                m_oZip.AddFile(sFullPathFileToZip)
                Return ""
            Catch ex As Exception
                Return ex.Message
            End Try
        Else
            Return "File Not Found"
        End If
    End Function

    Public Function SaveZip(ByVal sDestinationZipFile As String) As String
        Try
            m_oZip.Save(sDestinationZipFile)
            Return ""
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function
End Class
