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

End Class
