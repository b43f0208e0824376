' Detects motion from a video capture device by scaling each grabbed frame to 128×96 and comparing
' it byte by byte against a stored background frame. Frames come from the Video for Windows
' capture API: a capture window grabs a frame and copies it to the clipboard, and the form reads
' the bitmap back from there. picCapture holds the current frame, Picture2 the background and
' Pictureout the difference mask, where changed pixels become red and others black. Start runs a
' polling loop on the UI thread until Stop clears Restart. When the secondary forms are shown, the
' raw frame and a dot-grid view of the mask are drawn on them.
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices


Public Class Form1
    Const WS_CHILD As Long = &H40000000
    Const WS_VISIBLE As Long = &H10000000
    Const WM_USER As Long = &H400
    ''' <summary>
    ''' Capture messages are offsets from WM_USER as defined by the avicap32 capture window API;
    ''' only connect, disconnect, grab frame and edit copy are actually sent below.
    ''' </summary>
    Const WM_CAP_START As Long = WM_USER
    Const WM_CAP_DRIVER_CONNECT As Long = WM_CAP_START + 10
    Const WM_CAP_DRIVER_DISCONNECT As Long = WM_CAP_START + 11
    Const WM_CAP_SET_PREVIEW As Long = WM_CAP_START + 50
    Const WM_CAP_SET_PREVIEWRATE As Long = WM_CAP_START + 52
    Const WM_CAP_DLG_VIDEOFORMAT As Long = WM_CAP_START + 41
    Const WM_CAP_FILE_SAVEDIB As Long = WM_CAP_START + 25
    Const WM_CAP_SEQUENCE As Long = WM_CAP_START + 62
    Const WM_CAP_FILE_SAVEAS As Long = WM_CAP_START + 23
    Const WM_CAP_DLG_VIDEOCOMPRESSION As Long = WM_CAP_START + 46
    Const WM_CAP_DLG_VIDEOSOURCE As Long = WM_CAP_START + 42
    Const WM_CAP_EDIT_COPY As Long = WM_CAP_START + 30
    Const WM_CAP_GRAB_FRAME As Long = WM_CAP_START + 60
    Const WM_CLOSE As Long = &H10
    Const Head As String = "Video Surveillance"
    Dim data As IDataObject
    Dim bmap As Bitmap
    Dim dw As Integer = 128
    Dim dh As Integer = 96
    ''' <summary>
    ''' Scratch bitmap that every frame is scaled into; picture boxes receive clones of it, so each
    ''' box holds its own bitmap rather than this shared one.
    ''' </summary>
    Dim bmapcap As Bitmap = New Bitmap(dw, dh)
    Dim iDevice As Integer = 0
    Dim hHwnd As Integer
    Dim BMP1 As Bitmap
    Dim BMP2 As Bitmap
    Dim BMP3 As Bitmap
    Dim color1 As Color
    Dim color2 As Color
    Dim DifRed As Long
    Dim DifGreen As Long
    Dim DifBlue As Long
    ''' <summary>
    ''' Per-channel difference limit on a 0–255 scale, derived from the percentage chosen in
    ''' ToolStripComboBox1.
    ''' </summary>
    Dim Thres As Long
    Dim Pixelcount As Long
    Dim X As Integer
    Dim Y As Integer
    Dim K As Integer
    ''' <summary>
    ''' Fixed 100-character buffers handed to capGetDriverDescriptionA, whose size matches the 100
    ''' passed as cbName and cbVer.
    ''' </summary>
    Dim strName As String = Space(100)
    Dim strVer As String = Space(100)
    Dim Restart As Boolean
    ''' <summary>
    ''' Set to 1 by Start and to 2 after the first frame, so comparison starts only once a second
    ''' frame exists.
    ''' </summary>
    Dim Startnow As Integer
    Dim lastsend As Date
    Dim trd As Threading.Thread
    Dim msg As String
    Dim i As Integer
    Dim pix As Integer
    Dim SnapShotFile As String
    Public Declare Function SendMessage Lib "user32" Alias _
        "SendMessageA" (ByVal hwnd As Integer, ByVal wMsg As Integer, _
        ByVal wParam As Integer, ByVal lParam As Integer) As Integer
    Public Declare Function capCreateCaptureWindowA Lib _
        "avicap32.dll" (ByVal lpszWindowName As String, ByVal _
        dwStyle As Integer, ByVal x As Integer, ByVal y As _
        Integer, ByVal nWidth As Integer, ByVal nHeight As Short, _
        ByVal hWndParent As Integer, ByVal nID As Integer) As Integer
    Public Declare Function capGetDriverDescriptionA Lib _
        "avicap32.dll" (ByVal wDriver As Short, _
        ByVal lpszName As String, ByVal cbName As Integer, _
        ByVal lpszVer As String, ByVal cbVer As Integer) As Boolean
    Private Const BYTE_255 As Byte = 255
    Public RowSizeBytes1 As Integer
    Public PixBytes1() As Byte ' holds the pixel data 
    Public RowSizeBytes2 As Integer
    Public PixBytes2() As Byte ' holds the pixel data
    Public RowSizeBytes3 As Integer
    Public PixBytes3() As Byte ' holds the pixel data 

    Dim BitmapData1 As BitmapData
    Dim BitmapData2 As BitmapData
    Dim BitmapData3 As BitmapData


    ''' <summary>
    ''' Asks for driver descriptions at index 0, 1, 2… until the call returns False, adding each
    ''' name to the camera menu. strName keeps the last name found, or stays all spaces if none was
    ''' found, which VideoSur_Load checks.
    ''' </summary>
    Private Sub LoadDeviceList()
        X = 0
        Dim found As Boolean
        Do
            found = capGetDriverDescriptionA(X, strName, 100, _
                strVer, 100)
            If found Then
                mnu_camera.DropDownItems.Add(strName)
            End If
            X += 1
        Loop While found
    End Sub

    ''' <summary>
    ''' Builds the difference mask from Picture2 (background) and picCapture (current frame) into
    ''' Pictureout. All three bitmaps are locked with BMP1's rectangle, so they must share its size,
    ''' which Grabsingleframe and the size handlers keep in step.
    ''' </summary>
    Private Sub CompareImage2()
        'setup the first bitmap data - this is our comparison bitmap 
        BMP1 = Picture2.Image
        BMP2 = picCapture.Image
        BMP3 = Pictureout.Image

        Dim rect1 As New Rectangle(0, 0, BMP1.Width, BMP1.Height)
        BitmapData1 = BMP1.LockBits(rect1, ImageLockMode.ReadWrite, PixelFormat.Format24bppRgb)
        BitmapData2 = BMP2.LockBits(rect1, ImageLockMode.ReadWrite, PixelFormat.Format24bppRgb)
        BitmapData3 = BMP3.LockBits(rect1, ImageLockMode.ReadWrite, PixelFormat.Format24bppRgb)

        ' get the row size which will be the stride of the bitmap 
        RowSizeBytes1 = BitmapData1.Stride
        RowSizeBytes2 = BitmapData2.Stride
        RowSizeBytes3 = BitmapData3.Stride

        ' find the total number pixel 
        Pixelcount = BitmapData1.Width * BitmapData1.Height

        ' find the total number of bytes 
        Dim TotalBytes As Integer = BitmapData1.Stride * BitmapData1.Height

        ' resize the pixel bytearray 
        ReDim PixBytes1(TotalBytes)
        ReDim PixBytes2(TotalBytes)
        ReDim PixBytes3(TotalBytes)

        ' copy all the pixel data to PixBytes 
        Marshal.Copy(BitmapData1.Scan0, PixBytes1, 0, TotalBytes)
        Marshal.Copy(BitmapData2.Scan0, PixBytes2, 0, TotalBytes)
        Marshal.Copy(BitmapData3.Scan0, PixBytes3, 0, TotalBytes)

        pix = 0

        ' Walks the buffer one 3-byte pixel at a time; since rows have no padding at this width,
        ' the flat byte index lines up with pixels.
        For Y = 0 To TotalBytes - 3 Step 3


            ' get the color differences between the three bytes of a pixel
            DifRed = Math.Abs(CLng(PixBytes1(Y)) - CLng(PixBytes2(Y)))
            DifGreen = Math.Abs(CLng(PixBytes1(Y + 1)) - CLng(PixBytes2(Y + 1)))
            DifBlue = Math.Abs(CLng(PixBytes1(Y + 2)) - CLng(PixBytes2(Y + 2)))

            ' if the color difference exceeds the threshold then mark the pixel red, otherwise black 
            If DifRed > Thres Or DifGreen > Thres Or DifBlue > Thres Then
                PixBytes3(Y) = 0
                PixBytes3(Y + 1) = 0
                ' In the 24bpp layout the third byte of each pixel is red, so writing 255 there
                ' alone gives pure red.
                PixBytes3(Y + 2) = BYTE_255
            Else
                PixBytes3(Y) = 0
                PixBytes3(Y + 1) = 0
                PixBytes3(Y + 2) = 0
            End If

            ' the y value jumped to the next pixel due to the For Next
            ' added step 3 steps.
        Next

        ' Only the mask buffer is written back; the other two buffers were read only, so their
        ' bitmaps are unlocked unchanged.
        Marshal.Copy(PixBytes3, 0, BitmapData3.Scan0, TotalBytes)

        BMP1.UnlockBits(BitmapData1)
        BMP2.UnlockBits(BitmapData2)
        BMP3.UnlockBits(BitmapData3)
        Pictureout.Image = BMP3
        PictureBox1.Image = Pictureout.Image
        If Form3.Visible = True Then

            ' code to compute number of position to display 
            Dim bmap As New Bitmap(Form3.PictureBox1.Width, Form3.PictureBox1.Height, _
             PixelFormat.Format32bppArgb)

            Dim b2 As New SolidBrush(Color.Red)
            Dim b As New SolidBrush(Color.Gray)
            Dim g As Graphics = Graphics.FromImage(bmap)


            Dim wt As Integer
            Dim ht As Integer
            Dim x1 As Integer
            Dim y1 As Integer

            ' Circle diameter is two thirds of a cell. For a 640×480 box: 640 / 128 / 3 × 2 ≈
            ' 3.33, stored as 3, and the same for height, with the larger of the two used for both
            ' so the dots stay round.
            wt = Form3.PictureBox1.Width / dw / 3 * 2
            ht = Form3.PictureBox1.Height / dh / 3 * 2
            If wt > ht Then
                ht = wt
            Else
                wt = ht
            End If

            For j As Integer = 1 To dh
                For i As Integer = 1 To dw

                    ' paint cell 
                    x1 = (Form3.PictureBox1.Width / dw) * (i - 1)
                    y1 = (Form3.PictureBox1.Height / dh) * (j - 1)

                    ' check to see layer 3 is on that cell if yes then color it circle
                    Dim numb As Integer = (j - 1) * (dw * 3) + (i - 1) * 3
                    If PixBytes3(numb + 2) = BYTE_255 Then
                        g.FillEllipse(b2, x1, y1, wt, ht)
                    Else
                        g.FillEllipse(b, x1, y1, wt, ht)
                    End If
                Next
            Next

            ' Disposes the previous dot-grid bitmap before replacing it, since a new one is
            ' created on each call.
            If Form3.PictureBox1.Image IsNot Nothing Then Form3.PictureBox1.Image.Dispose()
            Form3.PictureBox1.Image = bmap
            g.Dispose()
            b2.Dispose()
            b.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Seeds all three picture boxes with clones of the same first frame so CompareImage2 later
    ''' finds three equal-sized bitmaps to lock.
    ''' </summary>
    Private Sub Grabsingleframe()
        SendMessage(hHwnd, WM_CAP_GRAB_FRAME, 0, 0)

        'put into the clipboard
        SendMessage(hHwnd, WM_CAP_EDIT_COPY, 0, 0)

        data = Clipboard.GetDataObject()
        If data.GetDataPresent(GetType(System.Drawing.Bitmap)) Then
            bmap = data.GetData(GetType(System.Drawing.Bitmap))
            Dim g As Graphics = Graphics.FromImage(bmapcap)
            g.DrawImage(bmap, 0, 0, dw, dh)
            picCapture.Image = bmapcap.Clone
            Picture2.Image = picCapture.Image.Clone
            Pictureout.Image = picCapture.Image.Clone
        End If
    End Sub
    ''' <summary>
    ''' Runs inside the Start click handler and keeps going while Restart is True;
    ''' Application.DoEvents lets the Stop click run and clear Restart between frames.
    ''' </summary>
    Private Sub GrabFrame()
        Do While Restart
            Application.DoEvents()
            'put frame into the clipboard
            SendMessage(hHwnd, WM_CAP_GRAB_FRAME, 0, 0)

            'put into the clipboard
            SendMessage(hHwnd, WM_CAP_EDIT_COPY, 0, 0)

            data = Clipboard.GetDataObject()
            If data.GetDataPresent(GetType(System.Drawing.Bitmap)) Then
                bmap = data.GetData(GetType(System.Drawing.Bitmap))
                If Form2.Visible = True Then
                    ' The full-size clipboard frame goes to Form2 unscaled; only the copy drawn
                    ' into bmapcap is reduced to dw × dh.
                    Form2.PictureBox1.Image = bmap 'copy to the actual picturebox
                End If
                Dim g As Graphics = Graphics.FromImage(bmapcap)
                g.DrawImage(bmap, 0, 0, dw, dh)
                g.Dispose()
                picCapture.Image = bmapcap.Clone
                ' The first pass only moves Startnow from 1 to 2; every later frame is compared
                ' against the background.
                If Startnow > 1 Then
                    CompareImage2()
                Else
                    Startnow = 2
                End If
            End If
        Loop
    End Sub
    Private Sub OpenPreviewWindow()
        hHwnd = capCreateCaptureWindowA(iDevice, 0, 0, 0, 0, 0, 0, 0)
        ' A nonzero reply means the driver connected; only then is an initial frame grabbed to
        ' fill the picture boxes.
        If SendMessage(hHwnd, WM_CAP_DRIVER_CONNECT, iDevice, 0) Then
            SendMessage(hHwnd, WM_CAP_DRIVER_CONNECT, 0, 0)
            Grabsingleframe()
            Restart = False
        Else
            MsgBox("Error Connecting to the specific device", MsgBoxStyle.Information, Head)
        End If
    End Sub

    Private Sub ClosePreviewWindow()
        SendMessage(hHwnd, WM_CAP_DRIVER_DISCONNECT, iDevice, 0)
    End Sub

    ''' <summary>
    ''' While Start is disabled the capture loop is running, so closing is refused until Stop has
    ''' been used.
    ''' </summary>
    Private Sub VideoSur_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If StartToolStripMenuItem.Enabled = False Then
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' Fills the threshold list with 1 to 100, sizes the three image boxes to dw × dh, and exits
    ''' the application when no capture driver reports a name.
    ''' </summary>
    Private Sub VideoSur_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        For i = 1 To 100
            ToolStripComboBox1.Items.Add(i)
        Next
        picCapture.Width = dw
        picCapture.Height = dh
        Picture2.Width = dw
        Picture2.Height = dh
        Pictureout.Width = dw
        Pictureout.Height = dh

        ' Index 14 selects the value 15, so Thres = 15 × 2.55 = 38.25, which becomes 38 when
        ' stored in the Long.
        ToolStripComboBox1.SelectedIndex = 14
        Thres = Int(ToolStripComboBox1.Text) * 2.55

        Picture2.Visible = True
        Pictureout.Visible = True

        StartToolStripMenuItem.Enabled = True
        StopToolStripMenuItem.Enabled = False

        LoadDeviceList()

        If strName.Trim = "" Then
            MsgBox("No Proper Camera Found", MsgBoxStyle.Information, Head)
            End
        Else
            iDevice = 0
            OpenPreviewWindow()
        End If
    End Sub

    ''' <summary>
    ''' Keeps the background and mask boxes the same size as the capture box.
    ''' </summary>
    Private Sub picCapture_SizeChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picCapture.SizeChanged
        Picture2.Width = picCapture.Width
        Picture2.Height = picCapture.Height
        Pictureout.Width = picCapture.Width
        Pictureout.Height = picCapture.Height

    End Sub

    Private Sub StartToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StartToolStripMenuItem.Click
        If SendMessage(hHwnd, WM_CAP_DRIVER_CONNECT, iDevice, 0) = 0 Then
            MsgBox("Error in capture")
            Exit Sub
        End If
        StartToolStripMenuItem.Enabled = False
        StopToolStripMenuItem.Enabled = True
        ' Restart and Startnow must be set before GrabFrame, which does not return until Stop
        ' clears Restart.
        Restart = True
        Startnow = 1
        GrabFrame()
    End Sub

    Private Sub StopToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StopToolStripMenuItem.Click
        Try
            SendMessage(hHwnd, WM_CAP_DRIVER_DISCONNECT, iDevice, 0)
        Catch ex As Exception

        End Try
        Restart = False
        StartToolStripMenuItem.Enabled = True
        StopToolStripMenuItem.Enabled = False
    End Sub

    Private Sub ToolStripComboBox1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripComboBox1.SelectedIndexChanged
        ' Turns the chosen percentage into a 0–255 difference, e.g. 100 gives 255 and 1 gives
        ' 2.55, stored as 3.
        Thres = Int(ToolStripComboBox1.Text) * 2.55
    End Sub

    Private Sub SetBackgroundToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SetBackgroundToolStripMenuItem.Click
        ' Makes the current frame the new background, so later comparisons measure change from
        ' this moment.
        Picture2.Image = picCapture.Image.Clone
    End Sub

    ''' <summary>
    ''' Double-clicking the mask toggles both secondary windows together, using Form2's visibility
    ''' as the state.
    ''' </summary>
    Private Sub Pictureout_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Pictureout.DoubleClick
        If Form2.Visible = True Then
            Form2.Close()
            Form3.Close()
        Else
            Form2.Show()
            Form3.Show()
        End If
    End Sub

    Private Sub Picture2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Picture2.Click

    End Sub

    Private Sub Pictureout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Pictureout.Click

    End Sub

    ''' <summary>
    ''' Runs one comparison on two still images from disk: the first becomes the current frame and
    ''' the second the background, each scaled through bmapcap to dw × dh.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim bmap As Bitmap = Image.FromFile("C:/1.jpg")

        Dim g As Graphics = Graphics.FromImage(bmapcap)
        g.DrawImage(bmap, 0, 0, dw, dh)
        g.Dispose()
        bmap.Dispose()
        picCapture.Image = bmapcap.Clone

        bmap = Image.FromFile("C:/2.jpg")
        g = Graphics.FromImage(bmapcap)
        g.DrawImage(bmap, 0, 0, dw, dh)
        g.Dispose()
        bmap.Dispose()
        Picture2.Image = bmapcap.Clone

        PictureBox1.Image = Picture2.Image.Clone
        Pictureout.Image = Picture2.Image.Clone
        CompareImage2()

    End Sub
End Class
