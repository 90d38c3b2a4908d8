' Shows a live webcam preview inside PictureBox8 through Video for Windows capture calls and takes
' still snapshots from it. On load the form lists the installed capture drivers and then opens a
' preview. The handle in hHwnd is shared by every method, and 0 means no window is open. A
' snapshot asks the capture window to copy its frame to the clipboard, reads it back as a Bitmap,
' shows it and writes a BMP file. Stop, form close and each reopen all release the window through
' ClosePreviewWindow.
Imports System.Drawing.Imaging
Imports System.Windows.Forms.Clipboard
Imports System.Windows.Forms.Control
Imports System.Drawing

Public Class Form1

    '调用AVICAP32.DLL动态链接库对摄像头(USB)进行捕获初始化和驱动
    Declare Function SendMessage Lib "user32" Alias "SendMessageA" _
        (ByVal hwnd As Integer, ByVal wMsg As Integer, _
        ByVal wParam As Integer, ByVal lParam As Integer) As Integer
    Declare Function SetWindowPos Lib "user32" Alias "SetWindowPos" _
        (ByVal hwnd As Integer, ByVal hWndInsertAfter As Integer, _
        ByVal x As Integer, ByVal y As Integer, _
        ByVal cx As Integer, ByVal cy As Integer, _
        ByVal wFlags As Integer) As Integer
    Declare Function DestroyWindow Lib "user32" (ByVal hwnd As Integer) As Boolean
    Declare Function capCreateCaptureWindowA Lib "avicap32.dll" _
        (ByVal lpszWindowName As String, ByVal dwStyle As Integer, _
        ByVal x As Integer, ByVal y As Integer, _
        ByVal nWidth As Integer, ByVal nHeight As Short, _
        ByVal hWndParent As Integer, ByVal nID As Integer) As Integer
    Declare Function capGetDriverDescriptionA Lib "avicap32.dll" _
        (ByVal wDriver As Short, ByVal lpszName As String, _
        ByVal cbName As Integer, ByVal lpszVer As String, _
        ByVal cbVer As Integer) As Boolean

    ''' <summary>
    ''' Capture messages are offsets from &amp;H400, so the driver connect message is &amp;H400 + 10
    ''' = &amp;H40A.
    ''' </summary>
    Const WM_CAP As Short = &H400S
    Const WM_CAP_DRIVER_CONNECT = WM_CAP + 10
    Const WM_CAP_DRIVER_DISCONNECT = WM_CAP + 11
    Const WM_CAP_EDIT_COPY = WM_CAP + 30
    Const WM_CAP_SET_PREVIEW = WM_CAP + 50
    Const WM_CAP_SET_PREVIEWRATE = WM_CAP + 52
    Const WM_CAP_SET_SCALE = WM_CAP + 53
    Const WS_CHILD As Integer = &H40000000
    Const WS_VISIBLE As Integer = &H10000000
    ''' <summary>
    ''' SWP_NOMOVE Or SWP_NOZORDER is 2 Or 4 = 6, so SetWindowPos keeps position and z-order and
    ''' applies only the new size; HWND_BOTTOM is therefore ignored.
    ''' </summary>
    Const SWP_NOMOVE As Short = &H2S
    Const SWP_NOSIZE = 1S
    Const SWP_NOZORDER = &H4S
    Const HWND_BOTTOM = 1S

    Private iDevice As Integer = 0 ' Current device ID
    ''' <summary>
    ''' Zero means no preview window; ClosePreviewWindow tests it and resets it to zero.
    ''' </summary>
    Private hHwnd As Integer ' Handle to preview window

    Private Sub LoadDeviceList()

        '通过调用capGetDriverDescriptionA API获取摄像头设备
        Dim strName As String = Space(100)  '定义设备存储变量，最长100个
        ' Both buffers are pre-sized to 100 characters to match the cbName and cbVer lengths
        ' passed to the API.
        Dim strVer As String = Space(100)   '定义设备相关信息的存储变量,特别的版本号,同时给定的
        Dim bReturn As Boolean
        Dim i As Integer = 0

        ' Driver indices are tried from 0 upward, and the first index that fails ends the loop;
        ' each success adds its trimmed name.
        Do
            bReturn = capGetDriverDescriptionA(i, strName, 100, strVer, 100)
            If bReturn Then lstDevices.Items.Add(strName.Trim)
            i = i + 1
        Loop Until Not (bReturn)
    End Sub
    Private Sub OpenPreviewWindow()



        '摄像头的显示会显示在PictureBox上，就像播放AVI一样，可拍照并进行保存成图片bmp文件
        '调用capCreateCaptureEx API 打开第一个摄像头（即插即用），并显示它的视频
        ' A preview that a snapshot left open is closed first, so that only one window stays connected.
        ClosePreviewWindow()
        ' The window is a visible child of PictureBox8, so it draws inside it; its 640x480 size is
        ' replaced by the picture box size once connected.
        hHwnd = capCreateCaptureWindowA(iDevice, WS_VISIBLE Or WS_CHILD, 0, 0, _
                    640, 480, PictureBox8.Handle.ToInt32, 0)

        ' On a successful connect, scaling is on and the preview rate is 66 ms, about 1000 / 66 ≈
        ' 15 frames per second.
        If SendMessage(hHwnd, WM_CAP_DRIVER_CONNECT, iDevice, 0) Then

            ' 使用驱动器0

            ' Set the preview scale
            SendMessage(hHwnd, WM_CAP_SET_SCALE, True, 0)

            ' Set the preview rate (ms)
            SendMessage(hHwnd, WM_CAP_SET_PREVIEWRATE, 66, 0)

            ' Start previewing the image
            SendMessage(hHwnd, WM_CAP_SET_PREVIEW, True, 0)

            ' Resize window to fit in picturebox
            SetWindowPos(hHwnd, HWND_BOTTOM, 0, 0, _
                PictureBox8.Width, PictureBox8.Height, _
                SWP_NOMOVE Or SWP_NOZORDER)

            ' 启用相关的按钮
            btnSave.Enabled = True
            btnStop.Enabled = True
            btnStart.Enabled = False

        Else

            ' 无法连接到设备

            ' 关闭window
            DestroyWindow(hHwnd)

            ' 禁用 "Copy" button.
            btnSave.Enabled = False


        End If

    End Sub
    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click

        Dim rImage As Image

        ' 复制图像到剪切板
        '并获取到图像
        SendMessage(hHwnd, WM_CAP_EDIT_COPY, 0, 0)

        '把图像拷贝到PictureBox中显示出来
        Dim iData As IDataObject
        ' Reads whatever the copy message left on the clipboard; if it holds no bitmap, nothing
        ' below runs.
        iData = GetDataObject()

        ' 检查剪切板中的数据是否是bitmap类型的?
        If (iData.GetDataPresent(GetType(System.Drawing.Bitmap))) Then

            ' 把剪切板中的图像复制到PictureBox上
            rImage = CType(iData.GetData(GetType(System.Drawing.Bitmap)), _
                Image)
            PictureBox8.Image = rImage

            ' The preview window stays open here; pressing Start reopens it, and OpenPreviewWindow
            ' closes the old window first.
            btnStop.Enabled = False
            ' The frame is then saved in the startup folder as a BMP named by joining year, month,
            ' day, hour, minute and second as unpadded numbers.
            btnStart.Enabled = True
            '当捕捉到一张用于识别的图像的时候，自动保存下来，然后直接使用

            '保存图片在程序启动目录下

            rImage.Save(IO.Path.Combine(System.Windows.Forms.Application.StartupPath, Year(Now) & Month(Now) & Day(Now) & Hour(Now) & Minute(Now) & Second(Now) & ".bmp"), System.Drawing.Imaging.ImageFormat.Bmp)
            MsgBox("拍照成功！")
        End If

    End Sub

    Private Sub ClosePreviewWindow()
        ' The guard lets open, stop and form close all call this safely whether or not a window
        ' exists.
        If hHwnd = 0 Then Exit Sub ' no preview window is open

        '断开到摄像头设备的连接

        SendMessage(hHwnd, WM_CAP_DRIVER_DISCONNECT, iDevice, 0)

        '关闭预览窗口
        DestroyWindow(hHwnd)
        ' Resetting the handle makes later calls skip the disconnect.
        hHwnd = 0

    End Sub

    ''' <summary>
    ''' Devices are listed first, then the preview opens on device iDevice.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        LoadDeviceList()         '列出安装的摄像头设备名称
        OpenPreviewWindow()      '打开摄像头设备
    End Sub

    Private Sub Form1_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ClosePreviewWindow()
    End Sub

    Private Sub btnStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStart.Click
        OpenPreviewWindow()
    End Sub

    ''' <summary>
    ''' Save is disabled because with no window there is no frame to copy.
    ''' </summary>
    Private Sub btnStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStop.Click
        ClosePreviewWindow()
        btnSave.Enabled = False
        btnStop.Enabled = False
        btnStart.Enabled = True
    End Sub

    ''' <summary>
    ''' Writes the snapshot shown in PictureBox8 as BMP whatever extension is chosen; with no image,
    ''' nothing is written.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        If sfdImage.ShowDialog = Windows.Forms.DialogResult.OK Then
            If PictureBox8.Image IsNot Nothing Then PictureBox8.Image.Save(sfdImage.FileName, ImageFormat.Bmp)
        End If


    End Sub
    
End Class
