Imports System.IO

Namespace Global.LogDataNet

    ''' <summary>
    ''' The program's log. Entries go to every listener added; a failing write is swallowed, so
    ''' logging never throws to its caller.
    ''' </summary>
    Public Class Logger
        Private Shared ReadOnly m_lstListeners As New List(Of Logging.LogFileListener)

        Public Shared Sub Add(ByVal oListener As Logging.LogFileListener)
            SyncLock m_lstListeners
                m_lstListeners.Add(oListener)
            End SyncLock
        End Sub

        Public Shared Sub Info(ByVal sMessage As String, Optional ByVal sSource As String = "", Optional ByVal iLine As Integer = 0)
            Write("INFO", sMessage, sSource, iLine)
        End Sub

        Public Shared Sub Warn(ByVal sMessage As String, Optional ByVal sSource As String = "", Optional ByVal iLine As Integer = 0)
            Write("WARN", sMessage, sSource, iLine)
        End Sub

        Public Shared Sub [Error](ByVal ex As Exception, Optional ByVal sSource As String = "", Optional ByVal iLine As Integer = 0)
            Write("ERROR", If(ex Is Nothing, "", ex.ToString), sSource, iLine)
        End Sub

        ''' <summary>
        ''' The file the first listener writes to now, or an empty string when there is none.
        ''' </summary>
        Public Shared Function GetLogPathAndFileName() As String
            SyncLock m_lstListeners
                If m_lstListeners.Count = 0 Then Return ""
                Return m_lstListeners(0).GetLogPathAndFileName()
            End SyncLock
        End Function

        Private Shared Sub Write(ByVal sLevel As String, ByVal sMessage As String, ByVal sSource As String, ByVal iLine As Integer)
            Dim sEntry As String = Now.ToString("yyyy-MM-dd HH:mm:ss.fff") & " [" & sLevel & "] "
            If sSource <> "" Then sEntry &= sSource & IIf(iLine <> 0, ":" & iLine, "").ToString & " "
            sEntry &= sMessage
            SyncLock m_lstListeners
                For Each oListener As Logging.LogFileListener In m_lstListeners
                    oListener.Write(sEntry)
                Next
            End SyncLock
        End Sub
    End Class

    Namespace Logging

        ''' <summary>
        ''' Writes entries to appName &amp; "_" &amp; Now.ToString(fileSuffixPattern) &amp; ".log" in the data
        ''' folder (relative to the program's folder unless rooted). Past the size a new file is
        ''' started with "_1", "_2", ... added to the name, and only the newest retain-count files
        ''' of the app are kept.
        ''' </summary>
        Public Class LogFileListener
            Private ReadOnly m_sAppName As String
            Private ReadOnly m_sDataFolder As String
            Private ReadOnly m_sFileSuffixPattern As String
            Private ReadOnly m_lMaxFileSize As Long
            Private ReadOnly m_iRetainPolicyFileCount As Integer
            Private m_sBaseName As String = ""
            Private m_iPart As Integer

            Public Sub New(ByVal appName As String, ByVal dataFolder As String, ByVal fileSuffixPattern As String, ByVal maxFileSizeInMB As Integer, ByVal retainPolicyFileCount As Integer)
                m_sAppName = appName
                m_sDataFolder = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, Environment.ExpandEnvironmentVariables(dataFolder))
                m_sFileSuffixPattern = fileSuffixPattern
                m_lMaxFileSize = CLng(maxFileSizeInMB) * 1024 * 1024
                m_iRetainPolicyFileCount = retainPolicyFileCount
            End Sub

            Public Function GetLogPathAndFileName() As String
                Try
                    Dim sBaseName As String = m_sAppName & "_" & Now.ToString(m_sFileSuffixPattern)
                    ' A new suffix (a new day for a date pattern) starts again at its first part.
                    If sBaseName <> m_sBaseName Then
                        m_sBaseName = sBaseName
                        m_iPart = 0
                    End If
                    Dim sFile As String = PartFileName()
                    Do While File.Exists(sFile) AndAlso New FileInfo(sFile).Length >= m_lMaxFileSize
                        m_iPart += 1
                        sFile = PartFileName()
                    Loop
                    Return sFile
                Catch ex As Exception
                    Return ""
                End Try
            End Function

            Public Sub Write(ByVal sEntry As String)
                Try
                    Directory.CreateDirectory(m_sDataFolder)
                    Dim sFile As String = GetLogPathAndFileName()
                    Dim bNewFile As Boolean = Not File.Exists(sFile)
                    File.AppendAllText(sFile, sEntry & Environment.NewLine)
                    If bNewFile Then DeleteOldFiles()
                Catch ex As Exception
                End Try
            End Sub

            Private Function PartFileName() As String
                Return Path.Combine(m_sDataFolder, m_sBaseName & IIf(m_iPart > 0, "_" & m_iPart, "").ToString & ".log")
            End Function

            Private Sub DeleteOldFiles()
                Dim lstFiles As List(Of FileInfo) = New DirectoryInfo(m_sDataFolder).GetFiles(m_sAppName & "_*.log").OrderByDescending(Function(f) f.LastWriteTimeUtc).ThenByDescending(Function(f) f.Name.Length).ThenByDescending(Function(f) f.Name).ToList
                For i As Integer = m_iRetainPolicyFileCount To lstFiles.Count - 1
                    lstFiles(i).Delete()
                Next
            End Sub
        End Class

    End Namespace

End Namespace
