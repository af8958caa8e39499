' Stand-in for AutoCAD 2024's application object (ProgId AutoCAD.Application.25.0). Made by
' CreateObject it is a new hidden session with one new drawing. Made for GetObject (the program's
' stubs/GetObject.vb sets AppDomain data "ROT.Attach" to the ProgId first) it attaches to the
' running session, the process named acad that stubs/acad starts, and opens the drawings its
' command line lists after "--" (the first is the active one; with none, one new drawing); without
' that process it fails as CreateObject does. The first one made is registered as the running one
' (AppDomain data "ROT:autocad.application.25.0"), which GetObject then returns.
Imports System.Runtime.InteropServices

<ProgId("AutoCAD.Application.25.0")>
Public Class AcadApplication
    Private Const sProgId As String = "AutoCAD.Application.25.0"
    Friend m_oActiveDocument As AcadDocument
    Private ReadOnly m_oDocuments As New AcadDocuments
    Private ReadOnly m_iSession As Integer = -1
    ' Session variables, not kept in a drawing.
    Friend ReadOnly Variables As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {{"FILEDIA", 1S}, {"BACKGROUNDPLOT", 2S}, {"MODEMACRO", ""}}

    Public Property Visible As Boolean

    Public Sub New()
        m_oDocuments.App = Me
        Dim asDrawings() As String = {}
        If String.Equals(TryCast(AppDomain.CurrentDomain.GetData("ROT.Attach"), String), sProgId, StringComparison.OrdinalIgnoreCase) Then
            Dim aoSessions() As Process = Process.GetProcessesByName("acad")
            If aoSessions.Length = 0 Then Throw New Exception("Cannot create ActiveX component.")
            m_iSession = aoSessions(0).Id
            Dim asArgs() As String = IO.File.ReadAllText("/proc/" & m_iSession & "/cmdline").Split(ChrW(0))
            If Array.IndexOf(asArgs, "--") >= 0 Then asDrawings = asArgs.Skip(Array.IndexOf(asArgs, "--") + 1).Where(Function(s) s <> "").ToArray()
            Visible = True
        End If
        For Each sDrawing As String In asDrawings
            Try
                m_oDocuments.Open(sDrawing)
            Catch ex As Exception
                ' A drawing that cannot be read is not opened; the session starts without it.
            End Try
        Next
        If m_oDocuments.Count = 0 Then m_oDocuments.Add()
        m_oActiveDocument = DirectCast(m_oDocuments.List(0), AcadDocument)
        If AppDomain.CurrentDomain.GetData("ROT:" & sProgId.ToLowerInvariant()) Is Nothing Then AppDomain.CurrentDomain.SetData("ROT:" & sProgId.ToLowerInvariant(), Me)
    End Sub

    Public ReadOnly Property Caption As String
        Get
            Return "AutoCAD 2024 (stand-in)" & If(m_oActiveDocument Is Nothing, "", " - [" & m_oActiveDocument.Name & "]")
        End Get
    End Property

    Public ReadOnly Property Application As AcadApplication
        Get
            Return Me
        End Get
    End Property

    Public ReadOnly Property Documents As AcadDocuments
        Get
            Return m_oDocuments
        End Get
    End Property

    Public ReadOnly Property ActiveDocument As AcadDocument
        Get
            If m_oActiveDocument Is Nothing Then Throw New InvalidOperationException("No document is open")
            Return m_oActiveDocument
        End Get
    End Property

    Public ReadOnly Property Preferences As Object
        Get
            Return New With {.System = New With {.SingleDocumentMode = False}}
        End Get
    End Property

    ' Nothing runs in the background, so the session is always waiting for input.
    Public Function GetAcadState() As Object
        Return New With {.IsQuiescent = True}
    End Function

    Public Sub ZoomAll()
    End Sub

    Public Sub ZoomExtents()
    End Sub

    Public Function GetInterfaceObject(ProgID As String) As Object
        If Not String.Equals(ProgID, "ObjectDBX.AxDbDocument.25", StringComparison.OrdinalIgnoreCase) Then Throw New Exception("Problem in loading application")
        Return New AxDbDocument(Me)
    End Function

    ' Ends the session: no longer the running one, its drawings closed unsaved, and the acad
    ' process it attached to stopped.
    Public Sub Quit()
        If AppDomain.CurrentDomain.GetData("ROT:" & sProgId.ToLowerInvariant()) Is Me Then AppDomain.CurrentDomain.SetData("ROT:" & sProgId.ToLowerInvariant(), Nothing)
        m_oDocuments.List.Clear()
        m_oActiveDocument = Nothing
        If m_iSession > 0 Then Process.GetProcessById(m_iSession).Kill()
    End Sub
End Class

Public Class AcadDocuments
    Inherits AcadCollection
    Friend App As AcadApplication
    Private m_iNew As Integer

    ' A new drawing, DrawingN.dwg, from the template; it becomes the active one.
    Public Function Add(Optional Template As Object = Nothing) As AcadDocument
        m_iNew += 1
        Dim oDoc As New AcadDocument(App)
        oDoc.Load(Nothing, "Drawing" & m_iNew & ".dwg")
        List.Add(oDoc)
        App.m_oActiveDocument = oDoc
        Return oDoc
    End Function

    ' Opens a drawing file (or activates it when it is open already); it becomes the active one.
    Public Function Open(Name As String, Optional [ReadOnly] As Object = Nothing, Optional Password As Object = Nothing) As AcadDocument
        Dim sFile As String = Dxf.LocalPath(Name)
        Dim oDoc As AcadDocument = List.Cast(Of AcadDocument).FirstOrDefault(Function(o) o.FullName = sFile)
        If oDoc Is Nothing Then
            oDoc = New AcadDocument(App)
            oDoc.Load(sFile)
            List.Add(oDoc)
        End If
        App.m_oActiveDocument = oDoc
        Return oDoc
    End Function
End Class
