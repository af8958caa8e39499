Imports BatchPlotDWG
Imports System.Net
Imports System.Windows.Forms

''' <summary>
''' The usage record Form1 sends when it closes, as the service at PublishURL
''' (QuariRo.Publish.dll.config, 127.0.0.1:8765) receives it.
''' </summary>
Public Class UsageRecordTests
    Inherits AcadTestSession

    <Fact>
    Public Sub ClosingTheMainWindow_PostsOneRecordOfTheProgram()
        Using oListener As New HttpListener
            oListener.Prefixes.Add("http://127.0.0.1:8765/")
            oListener.Start()
            Dim oRequest = oListener.GetContextAsync()
            Using oForm As New Form1
                GetType(Form1).GetMethod("Form1_FormClosing", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).
                    Invoke(oForm, {oForm, New FormClosingEventArgs(CloseReason.UserClosing, False)})
            End Using
            Assert.True(oRequest.Wait(20000), "No record was posted.")
            Dim oContext As HttpListenerContext = oRequest.Result
            Dim sRecord As String = New StreamReader(oContext.Request.InputStream).ReadToEnd()
            oContext.Response.StatusCode = 201
            oContext.Response.Close()

            Assert.Equal("POST", oContext.Request.HttpMethod)
            Assert.Contains("""DataTypeId"":""MainForm_FormClosing""", sRecord)
            Assert.Contains("""DeviceId"":""BatchPlotDWG""", sRecord)
            Assert.Matches("""s9"":""[0-9A-F]+""", sRecord)
        End Using
    End Sub

    ' A table as Form1_FormClosing fills it, with the user name in s1; d1 is left empty.
    Private Shared Function Record(sUser As String) As DataTable
        Dim dt As DataTable = QuariRo.Publish.GeneralFunctions.New_dtQuariRo().Copy
        dt.Rows.Add()
        dt.Rows(0)("DataTypeId") = "MainForm_FormClosing"
        dt.Rows(0)("DeviceId") = "BatchPlotDWG"
        dt.Rows(0)("s1") = sUser
        Return dt
    End Function

    ' The bodies of the next iCount records posted, read as UTF-8 (the JSON default, as the web stand-in reads them).
    Private Shared Function Received(oListener As HttpListener, iCount As Integer) As List(Of String)
        Dim lstRecords As New List(Of String)
        For i As Integer = 1 To iCount
            Dim oRequest = oListener.GetContextAsync()
            If Not oRequest.Wait(10000) Then Exit For
            lstRecords.Add(New StreamReader(oRequest.Result.Request.InputStream, System.Text.Encoding.UTF8).ReadToEnd())
            oRequest.Result.Response.StatusCode = 201
            oRequest.Result.Response.Close()
        Next
        Return lstRecords
    End Function

    <Fact>
    Public Sub TwoPublishesCloseTogether_EachPostsItsOwnTable()
        Using oListener As New HttpListener
            oListener.Prefixes.Add("http://127.0.0.1:8765/")
            oListener.Start()
            QuariRo.Publish.GeneralFunctions.StartPublish(Record("first"))
            QuariRo.Publish.GeneralFunctions.StartPublish(Record("second"))

            Dim lstRecords As List(Of String) = Received(oListener, 2)

            Assert.Equal(2, lstRecords.Count)
            Assert.Single(lstRecords, Function(s) s.Contains("""s1"":""first"""))
            Assert.Single(lstRecords, Function(s) s.Contains("""s1"":""second"""))
        End Using
    End Sub

    <Fact>
    Public Sub Publish_AccentedTextAndNoD1_ArePostedAsTheyAre()
        Using oListener As New HttpListener
            oListener.Prefixes.Add("http://127.0.0.1:8765/")
            oListener.Start()
            QuariRo.Publish.GeneralFunctions.StartPublish(Record("José Müller"))

            Dim lstRecords As List(Of String) = Received(oListener, 1)

            Assert.Single(lstRecords)
            Assert.Contains("""s1"":""José Müller""", lstRecords(0))
        End Using
    End Sub

End Class
