''' <summary>
''' One test for each task of the program, each through Form1 as the program's start opens it, with
''' the stand-in camera of stubs/ reading frames that the test draws.
''' </summary>
Public Class Form1Tests
    ' Where a square of Scene stands in the 160 x 120 frame: its middle falls on pixel (32, 48) of
    ' the 128 x 96 boxes for Still and on (96, 48) for Moved. (4, 4) is always background.
    Const Still As Integer = 20
    Const Moved As Integer = 100
    Const Head As String = "Video Surveillance"
    ''' <summary>
    ''' Colours are compared through ToArgb because Color equality also weighs the colour's name, so
    ''' a known Red would not equal a built one.
    ''' </summary>
    Dim Red As Integer = Color.FromArgb(255, 0, 0).ToArgb
    Dim Black As Integer = Color.FromArgb(0, 0, 0).ToArgb

    ''' <summary>
    ''' Draws a 160 x 120 frame: gray 128 background and a 40 x 40 square at x = left, y = 40, with
    ''' blue as given. Scaled by 0.8 to 128 x 96, left 20 spans x 16 to 48, so its middle is 32.
    ''' Left 100 spans x 80 to 112, so its middle is 96. The caller owns the returned bitmap.
    ''' </summary>
    Private Shared Function Scene(ByVal left As Integer, Optional ByVal blue As Integer = 255) As Bitmap
        Dim frame As New Bitmap(160, 120)
        Dim g As Graphics = Graphics.FromImage(frame)
        g.Clear(Color.FromArgb(128, 128, 128))
        g.FillRectangle(New SolidBrush(Color.FromArgb(128, 128, blue)), left, 40, 40, 40)
        g.Dispose()
        Return frame
    End Function

    Private Shared Function NewFolder() As String
        ' A random name gives each test its own folder, so frames saved by different tests never
        ' mix.
        Dim folder As String = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())
        IO.Directory.CreateDirectory(folder)
        Return folder
    End Function

    ' Saves the frames for the stand-in camera and opens Form1 as My.Application does, after
    ' the default instances of an earlier test are let go.
    Private Shared Function Open(ByVal ParamArray frames() As Bitmap) As Form1
        Dim folder As String = NewFolder()
        For n As Integer = 0 To frames.Length - 1
            ' Frames are numbered 0, 1, … in the order passed, which is the order the camera reads
            ' them.
            frames(n).Save(IO.Path.Combine(folder, n & ".png"), Imaging.ImageFormat.Png)
        Next
        ' Open() with no frames still sets this variable, but to an empty folder, which is the
        ' case the no-connect test relies on.
        Environment.SetEnvironmentVariable("PIXELDANCE_CAMERA", folder)
        ' Disposing the default instances makes the next use of each name build a fresh form, so
        ' no state carries over from an earlier test.
        Form1.Dispose()
        Form2.Dispose()
        Form3.Dispose()
        Form1.Show()
        Return Form1
    End Function

    ' The capture loop returns only on Stop: a timer does what is asked during it, then clicks Stop.
    Private Shared Sub Watch(ByVal form As Form1, Optional ByVal during As Action = Nothing)
        Dim stopper As New Timer
        stopper.Interval = 700
        AddHandler stopper.Tick, Sub()
                                     ' Stopping first keeps the tick from firing again while
                                     ' during() or the Stop click is still running.
                                     stopper.Stop()
                                     If during IsNot Nothing Then during()
                                     form.StopToolStripMenuItem.PerformClick()
                                 End Sub
        stopper.Start()
        ' This call blocks until the Stop click, so the Tick handler can only act from inside the
        ' capture loop.
        form.StartToolStripMenuItem.PerformClick()
        stopper.Dispose()
    End Sub

    Private Shared Function Pixel(ByVal box As PictureBox, ByVal x As Integer, ByVal y As Integer) As Color
        Return CType(box.Image, Bitmap).GetPixel(x, y)
    End Function

    Private Shared Sub DoubleClick(ByVal box As PictureBox)
        ' OnDoubleClick is protected, so it is reached by reflection to raise the box's
        ' DoubleClick handlers without a mouse.
        GetType(Control).GetMethod("OnDoubleClick", Reflection.BindingFlags.NonPublic Or _
            Reflection.BindingFlags.Instance).Invoke(box, New Object() {EventArgs.Empty})
    End Sub

    <Fact()> _
    Public Sub Start_ShowsTheFirstFrameInTheThreeSmallBoxes()
        Dim form As Form1 = Open(Scene(Still), Scene(Moved))

        ' These check the state right after opening: the threshold list holds 100 items with "15"
        ' chosen, and the camera menu lists exactly the one folder camera.
        Assert.Equal("Pixel Dance", form.Text)
        Assert.Equal(100, form.ToolStripComboBox1.Items.Count)
        Assert.Equal("15", form.ToolStripComboBox1.Text)
        Assert.Equal(1, form.mnu_camera.DropDownItems.Count)
        ' All three boxes show frame 0 only, so the square is at 32 and the area at 96 is still
        ' background.
        For Each box As PictureBox In New PictureBox() {form.Picture2, form.picCapture, form.Pictureout}
            Assert.Equal(New Size(128, 96), box.Image.Size)
            Assert.Equal(Color.FromArgb(128, 128, 255).ToArgb, Pixel(box, 32, 48).ToArgb)
            Assert.Equal(Color.FromArgb(128, 128, 128).ToArgb, Pixel(box, 96, 48).ToArgb)
        Next
    End Sub

    <Fact()> _
    Public Sub NoCamera_SaysSoAndEnds()
        ' The program ends itself here, so it runs in a process of its own; xdotool answers its
        ' message box.
        Dim start As New ProcessStartInfo("mono", IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, _
            "../../../../src/bin/Debug/net48/Pixeldance.exe"))
        start.UseShellExecute = False
        ' With the variable removed, the child process finds no camera at all, unlike the empty
        ' folder used below.
        start.EnvironmentVariables.Remove("PIXELDANCE_CAMERA")
        Dim program As Process = Process.Start(start)
        ' --sync makes xdotool wait until a window titled Head exists, then Return presses the
        ' message box's default button.
        Dim answer As Process = Process.Start("xdotool", "search --sync --name """ & Head & """ key --window %1 Return")
        Try
            Assert.True(answer.WaitForExit(30000))
            Assert.True(program.WaitForExit(30000))
            Assert.Equal(0, program.ExitCode)
        Finally
            ' Kills whatever is still running after a failed or timed-out assertion, so no stray
            ' process outlives the test.
            If Not program.HasExited Then program.Kill()
            If Not answer.HasExited Then answer.Kill()
        End Try
    End Sub

    <Fact()> _
    Public Sub CameraWillNotConnect_SaysSoAndStays()
        Dim seen As Boolean
        Dim closer As New Timer
        closer.Interval = 300
        ' Every 300 ms this looks for the message window by its title. Exit For is needed because
        ' closing a form changes Application.OpenForms while it is being enumerated.
        AddHandler closer.Tick, Sub()
                                    For Each shown As Form In Application.OpenForms
                                        If shown.Text = Head Then
                                            seen = True
                                            shown.Close()
                                            Exit For
                                        End If
                                    Next
                                End Sub
        closer.Start()
        ' No frames are passed, so the camera folder is empty.
        Dim form As Form1 = Open()
        closer.Dispose()

        Assert.True(seen)
        Assert.True(form.Visible)
        ' No frame was ever read, so the capture box never got an image.
        Assert.Null(form.picCapture.Image)
    End Sub

    <Fact()> _
    Public Sub Watch_MarksWhatMovedRed()
        Dim form As Form1 = Open(Scene(Still), Scene(Moved))
        Watch(form)

        ' The capture box holds the last frame, Moved, so the square now sits at 96.
        Assert.Equal(Color.FromArgb(128, 128, 255).ToArgb, Pixel(form.picCapture, 96, 48).ToArgb)
        Assert.Equal(Red, Pixel(form.Pictureout, 96, 48).ToArgb)
        ' Both the square's old place and its new place differ between the frames, so both are
        ' marked red. Unchanged background stays black.
        Assert.Equal(Red, Pixel(form.Pictureout, 32, 48).ToArgb)
        Assert.Equal(Black, Pixel(form.Pictureout, 4, 4).ToArgb)
        ' The second box shares the very same Image object rather than a copy.
        Assert.Same(form.Pictureout.Image, form.PictureBox1.Image)
    End Sub

    <Fact()> _
    Public Sub Stop_EndsTheLoopAndEnablesStart()
        Dim form As Form1 = Open(Scene(Still))
        Watch(form)

        Assert.True(form.StartToolStripMenuItem.Enabled)
        Assert.False(form.StopToolStripMenuItem.Enabled)
    End Sub

    <Fact()> _
    Public Sub Threshold_HigherValueMarksFewerPixels()
        ' The square's blue differs by 50: over 15 x 2.55, not over 20 x 2.55.
        Dim form As Form1 = Open(Scene(Still), Scene(Still, 205))
        Watch(form)
        Assert.Equal(Red, Pixel(form.Pictureout, 32, 48).ToArgb)

        ' Index 19 selects the 20 that the comment above works through.
        form.ToolStripComboBox1.SelectedIndex = 19
        Watch(form)
        Assert.Equal(Black, Pixel(form.Pictureout, 32, 48).ToArgb)
    End Sub

    <Fact()> _
    Public Sub SetBackground_StillSceneShowsBlack()
        Dim form As Form1 = Open(Scene(Still), Scene(Moved))
        Watch(form)
        ' After the current frame becomes the background, the next watch finds nothing different
        ' at either square position.
        form.SetBackgroundToolStripMenuItem.PerformClick()
        Watch(form)

        Assert.Equal(Black, Pixel(form.Pictureout, 96, 48).ToArgb)
        Assert.Equal(Black, Pixel(form.Pictureout, 32, 48).ToArgb)
    End Sub

    <Fact()> _
    Public Sub DoubleClick_OpensAndClosesLiveAndDotViews()
        Dim form As Form1 = Open(Scene(Still), Scene(Moved))
        DoubleClick(form.Pictureout)
        Assert.True(Form2.Visible)
        Assert.True(Form3.Visible)
        Watch(form)

        Assert.Equal(New Size(160, 120), Form2.PictureBox1.Image.Size)
        Dim dots As PictureBox = Form3.PictureBox1
        ' Scales the 128 x 96 point (96, 48) to the dot box's size, one pixel further in; a 256 x
        ' 192 box would be read at (193, 97).
        Assert.Equal(Color.Red.ToArgb, Pixel(dots, CInt(dots.Width / 128 * 96) + 1, CInt(dots.Height / 96 * 48) + 1).ToArgb)
        Assert.Equal(Color.Gray.ToArgb, Pixel(dots, CInt(dots.Width / 128 * 4) + 1, CInt(dots.Height / 96 * 4) + 1).ToArgb)

        DoubleClick(form.Pictureout)
        Assert.False(Form2.Visible)
        Assert.False(Form3.Visible)
    End Sub

    <Fact()> _
    Public Sub Closing_RefusedWhileWatching()
        Dim form As Form1 = Open(Scene(Still))
        Dim refused As Boolean
        Watch(form, Sub()
                        form.Close()
                        ' The form is refused if it is still undisposed right after Close during
                        ' the loop.
                        refused = Not form.IsDisposed
                    End Sub)
        ' After Stop has ended the loop, the same Close goes through and disposes the shown form.
        form.Close()

        Assert.True(refused)
        Assert.True(form.IsDisposed)
    End Sub

    <Fact()> _
    Public Sub Button1_ComparesTwoStillImages()
        Dim form As Form1 = Open(Scene(Still))
        Dim folder As String = NewFolder()
        ' A folder literally named "C:" lets the relative path C:/1.jpg resolve, from this current
        ' directory, on a system where C: is an ordinary name.
        IO.Directory.CreateDirectory(IO.Path.Combine(folder, "C:"))
        Scene(Still).Save(IO.Path.Combine(folder, "C:/1.jpg"), Imaging.ImageFormat.Jpeg)
        Scene(Moved).Save(IO.Path.Combine(folder, "C:/2.jpg"), Imaging.ImageFormat.Jpeg)
        Dim started As String = Environment.CurrentDirectory
        Environment.CurrentDirectory = folder
        form.Button1.PerformClick()
        ' Puts the current directory back so later tests resolve relative paths as before.
        Environment.CurrentDirectory = started

        ' JPEG is lossy, so the blue is only required to stay above 200 rather than equal 255.
        Assert.True(Pixel(form.picCapture, 32, 48).B > 200)
        Assert.True(Pixel(form.Picture2, 96, 48).B > 200)
        Assert.Equal(Red, Pixel(form.Pictureout, 32, 48).ToArgb)
        Assert.Equal(Red, Pixel(form.Pictureout, 96, 48).ToArgb)
        Assert.Equal(Black, Pixel(form.Pictureout, 4, 4).ToArgb)
    End Sub
End Class
