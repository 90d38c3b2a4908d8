' Runs Form1 against the stand-in camera in stubs/, whose devices are the picture files in CAMERA_FRAMES.
Public Class Form1Tests

    Private Shared Function Camera(ParamArray pictures As Bitmap()) As String()
        Dim files As New List(Of String)
        For Each picture In pictures
            Dim file = Path.Combine(Path.GetTempPath(), "camera" & files.Count & "-" & Guid.NewGuid().ToString("N") & ".png")
            picture.Save(file, Imaging.ImageFormat.Png)
            files.Add(file)
        Next
        Environment.SetEnvironmentVariable("CAMERA_FRAMES", String.Join(":", files))
        Return files.ToArray()
    End Function

    Private Shared Function Shown() As Form1
        Dim form As New Form1
        form.Show()
        Return form
    End Function

    <Fact>
    Public Sub StartListsEachDeviceAndStartsThePreview()
        Dim files = Camera(New Bitmap(4, 3), New Bitmap(2, 2))
        Using form = Shown()
            Assert.Equal({Path.GetFileName(files(0)), Path.GetFileName(files(1))}, form.lstDevices.Items.Cast(Of String)())
            Assert.False(form.btnStart.Enabled)
            Assert.True(form.btnStop.Enabled)
            Assert.True(form.btnSave.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub WithNoDeviceTheConnectFailsAndSaveIsDisabled()
        Camera()
        Using form = Shown()
            Assert.Empty(form.lstDevices.Items)
            Assert.False(form.btnSave.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub StopClosesThePreviewAndStartOpensItAgain()
        Camera(New Bitmap(4, 3))
        Using form = Shown()
            Dim previewWindow = CInt(GetType(Form1).GetField("hHwnd", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(form))
            form.btnStop.PerformClick()
            Assert.False(Form1.DestroyWindow(previewWindow)) ' already destroyed by btnStop
            Assert.True(form.btnStart.Enabled)
            Assert.False(form.btnStop.Enabled)
            Assert.False(form.btnSave.Enabled)
            form.btnStart.PerformClick()
            Assert.False(form.btnStart.Enabled)
            Assert.True(form.btnStop.Enabled)
            Assert.True(form.btnSave.Enabled)
        End Using
    End Sub

End Class
