' Runs Form1 against the stand-in camera in stubs/, whose devices are the picture files in CAMERA_FRAMES.
Public Class Form1Tests

    ''' <summary>
    ''' Writes each picture as a PNG in the temp folder, named with its position and a fresh GUID so
    ''' the names stay in order and never clash between runs, then joins the paths with ":" into
    ''' CAMERA_FRAMES. Every test calls this before Shown, so the form starts with exactly these
    ''' devices.
    ''' </summary>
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

    ' Runs click while a timer presses the default button of each message box or dialog that it opens;
    ' returns how many it answered.
    Private Shared Function Answering(click As Action) As Integer
        Dim answered = 0
        ' The timer ticks on the UI thread, so it fires while a modal box pumps messages and can
        ' press that box's default button. Each tick presses every open form that has one.
        Using timer As New Timer With {.Interval = 100}
            AddHandler timer.Tick, Sub()
                                       ' ToArray copies the list first, because pressing a button
                                       ' closes its form and changes Application.OpenForms during
                                       ' the loop.
                                       For Each open In Application.OpenForms.OfType(Of Form)().Where(Function(f) f.AcceptButton IsNot Nothing).ToArray()
                                           open.AcceptButton.PerformClick()
                                           answered += 1
                                       Next
                                   End Sub
            timer.Start()
            click()
        End Using
        ' The count is read after Using has disposed the timer, so no ticks can add to it once
        ' click has returned.
        Return answered
    End Function

    ' Clicks btnSave, answering its message, and returns the .bmp that it saved in the program's folder.
    Private Shared Function Snapshot(form As Form1) As String
        ' The saved file is found by comparing the .bmp listings taken before and after the click.
        ' Single fails unless exactly one new file appeared; for example, a.bmp before and a.bmp,
        ' b.bmp after gives b.bmp.
        Dim before = Directory.GetFiles(Application.StartupPath, "*.bmp")
        Assert.Equal(1, Answering(AddressOf form.btnSave.PerformClick))
        Return Directory.GetFiles(Application.StartupPath, "*.bmp").Except(before).Single()
    End Function

    Private Shared Function Pattern() As Bitmap
        Dim picture As New Bitmap(3, 2)
        For i = 0 To 5
            ' Pixel i goes to column i Mod 3 and row i \ 3, with distinct channels; for example, i
            ' = 4 is (1, 1) with red 160, green 95, blue 28. Every channel stays within 0 to 255
            ' because i tops out at 5.
            picture.SetPixel(i Mod 3, i \ 3, Color.FromArgb(255, 40 * i, 255 - 40 * i, 7 * i))
        Next
        Return picture
    End Function

    Private Shared Sub AssertSamePixels(expected As Bitmap, actual As Image)
        Dim bitmap = CType(actual, Bitmap)
        Assert.Equal(expected.Size, bitmap.Size)
        For i = 0 To expected.Width * expected.Height - 1
            ' Exact ToArgb equality holds only if every save and load on the way is lossless.
            Assert.Equal(expected.GetPixel(i Mod expected.Width, i \ expected.Width).ToArgb(), bitmap.GetPixel(i Mod expected.Width, i \ expected.Width).ToArgb())
        Next
    End Sub

    ' While the preview runs btnStart is disabled and btnStop and btnSave are enabled; when it stops, the other way round.
    Private Shared Sub AssertPreviewing(form As Form1, previewing As Boolean)
        Assert.Equal(Not previewing, form.btnStart.Enabled)
        Assert.Equal(previewing, form.btnStop.Enabled)
        Assert.Equal(previewing, form.btnSave.Enabled)
    End Sub

    Private Shared Function PreviewWindowHandle(form As Form1) As Integer
        ' Reads the private field hHwnd by reflection, since the form does not expose it.
        Return CInt(GetType(Form1).GetField("hHwnd", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(form))
    End Function

    <Fact>
    Public Sub StartListsEachDeviceAndStartsThePreview()
        Dim files = Camera(New Bitmap(4, 3), New Bitmap(2, 2))
        Using form = Shown()
            Assert.Equal({Path.GetFileName(files(0)), Path.GetFileName(files(1))}, form.lstDevices.Items.Cast(Of String)())
            AssertPreviewing(form, True)
        End Using
    End Sub

    <Fact>
    Public Sub WithNoDeviceTheConnectFailsAndSaveIsDisabled()
        ' With no pictures the device list is empty.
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
            ' The handle is captured before btnStop so the test can check afterwards that this
            ' window is gone.
            Dim previewWindow = PreviewWindowHandle(form)
            form.btnStop.PerformClick()
            Assert.False(Form1.DestroyWindow(previewWindow)) ' already destroyed by btnStop
            AssertPreviewing(form, False)
            form.btnStart.PerformClick()
            AssertPreviewing(form, True)
        End Using
    End Sub

    <Fact>
    Public Sub SnapshotShowsThePictureAndSavesItInTheProgramsFolder()
        Dim picture = Pattern()
        Camera(picture)
        Using form = Shown()
            ' After the snapshot the buttons show the preview as stopped, yet the old window
            ' handle is still live until btnStart runs.
            Dim saved = Snapshot(form)
            Using file As New Bitmap(saved)
                AssertSamePixels(picture, file)
            End Using
            IO.File.Delete(saved)
            AssertSamePixels(picture, form.PictureBox8.Image)
            Assert.True(form.btnStart.Enabled)
            Assert.False(form.btnStop.Enabled)
            Dim previewWindow = PreviewWindowHandle(form)
            form.btnStart.PerformClick()
            Assert.False(Form1.DestroyWindow(previewWindow)) ' btnStart closed the preview that the snapshot left open
        End Using
    End Sub

    <Fact>
    Public Sub Button1SavesTheSnapshotUnderTheChosenNameAndNothingBeforeOne()
        Dim picture = Pattern()
        Camera(picture)
        ' A folder of its own: Mono's save dialog can deadlock while it makes thumbnails of other pictures.
        Dim chosen = Path.Combine(Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))).FullName, "chosen.bmp")
        Using form = Shown()
            form.sfdImage.FileName = chosen
            ' Before any snapshot, Button1 answers with one box and writes nothing to the chosen
            ' path.
            Assert.Equal(1, Answering(AddressOf form.Button1.PerformClick))
            Assert.False(IO.File.Exists(chosen))
            ' The program folder's .bmp is deleted so later Snapshot diffs see only their own
            ' file.
            IO.File.Delete(Snapshot(form))
            ' Now the save dialog, preset to the chosen path, is the one box answered, and the
            ' picture lands there.
            Assert.Equal(1, Answering(AddressOf form.Button1.PerformClick))
            Using file As New Bitmap(chosen)
                AssertSamePixels(picture, file)
            End Using
            IO.File.Delete(chosen)
        End Using
    End Sub

End Class
