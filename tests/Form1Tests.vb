' Drives the real Form1, with the stand-in camera of stubs/DirectShowLib showing a picture that the tests
' make: red on the left half, blue on the right. They run on the 1280 x 720 screen of the README's command.
Public Class Form1Tests
    Implements IDisposable

    Private Window As Form1

    ''' <summary>
    ''' xUnit builds a new instance for each test, so the picture is written again and the variable
    ''' is set again before each test's Form1 asks for devices, even after a test has cleared it.
    ''' </summary>
    Public Sub New()
        Dim picture As New Bitmap(64, 36)
        Using gfx As Graphics = Graphics.FromImage(picture)
            gfx.Clear(Color.Red)
            ' The red and blue halves let AssertShowsCameraPicture tell the camera frame apart
            ' from an empty or flipped PictureBox1.
            gfx.FillRectangle(Brushes.Blue, 32, 0, 32, 36)
        End Using
        Dim file As String = IO.Path.Combine(IO.Path.GetTempPath(), "webcam-tests-camera.png")
        picture.Save(file, Imaging.ImageFormat.Png)
        Environment.SetEnvironmentVariable("STANDIN_CAMERA_IMAGE", file)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Window.Close()
        Window.Dispose()
    End Sub

    ''' <summary>
    ''' DoEvents lets the shown form handle its pending messages, including paints, before the test
    ''' reads pixels or layout.
    ''' </summary>
    Private Sub ShowWindow()
        Window = New Form1()
        Window.Show()
        Application.DoEvents()
    End Sub

    Private Function PictureShown() As Bitmap
        ' DrawToBitmap renders the control's current painting, which with this stub includes the
        ' frame that FilterGraph.PaintFrame draws on Paint.
        Dim image As New Bitmap(Window.PictureBox1.Width, Window.PictureBox1.Height)
        Window.PictureBox1.DrawToBitmap(image, New Rectangle(Point.Empty, image.Size))
        Return image
    End Function

    Private Shared Sub AssertShowsCameraPicture(ByVal image As Bitmap)
        ' Each half is sampled at its centre so that scaling does not matter: for a 400 x 225 box,
        ' (100, 112) must be red and (300, 112) blue.
        Assert.Equal(Color.Red.ToArgb(), image.GetPixel(image.Width \ 4, image.Height \ 2).ToArgb())
        Assert.Equal(Color.Blue.ToArgb(), image.GetPixel(image.Width * 3 \ 4, image.Height \ 2).ToArgb())
    End Sub

    <Fact>
    Public Sub Start_ShowsTheCameraPicture()
        ShowWindow()
        AssertShowsCameraPicture(PictureShown())
    End Sub

    <Fact>
    Public Sub FindCaptureDevice_WithoutCamera_Throws()
        ' Setting the variable to Nothing removes it, so GetDevicesOfCat returns an empty array.
        Environment.SetEnvironmentVariable("STANDIN_CAMERA_IMAGE", Nothing)
        Window = New Form1()
        Dim ex As ApplicationException = Assert.Throws(Of ApplicationException)(Function() Window.FindCaptureDevice())
        Assert.Contains("No video capture device", ex.Message)
    End Sub

    <Fact>
    Public Sub FirstShow_PlacesTheWindowOnTop()
        ShowWindow()
        Assert.Equal(New Point(100, 100), Window.Location)
        Assert.Equal(New Size(400, 225), Window.ClientSize)
        Assert.True(Window.TopMost)
        Assert.Equal(" WebCam   " & Format(0.0, "0.0"), Window.Text)
    End Sub

    <Fact>
    Public Sub Resize_RetitlesScalesThePictureAndClampsTheSize()
        ShowWindow()
        Window.ClientSize = New Size(400, 400)
        Assert.Equal(" WebCam   " & Format(0.8, "0.0"), Window.Text)
        AssertShowsCameraPicture(PictureShown())

        ' The requested size is smaller than the window allows, and the test expects Form1 to
        ' raise it to 256 x 144.
        Window.Size = New Size(100, 50)
        Assert.Equal(New Size(256, 144), Window.Size)
    End Sub

    <Fact>
    Public Sub Photographier_GrabImageCopiesThePicture()
        ShowWindow()
        ' GrabImage is called directly rather than through a menu, and the copy is expected to
        ' have PictureBox1's size while PictureBox2 stays hidden.
        Window.GrabImage()
        Dim image As Bitmap = DirectCast(Window.PictureBox2.Image, Bitmap)
        Assert.Equal(Window.PictureBox1.Size, image.Size)
        AssertShowsCameraPicture(image)
        Assert.False(Window.PictureBox2.Visible)
    End Sub

    <Fact>
    Public Sub PremierPlanAndArrierePlan_SetTopMostAndTheCheckMarks()
        ShowWindow()
        Window.ALarrièrePlanToolStripMenuItem.PerformClick()
        Assert.False(Window.TopMost)
        Assert.False(Window.AuPremierPlanToolStripMenuItem.Checked)
        Assert.True(Window.ALarrièrePlanToolStripMenuItem.Checked)

        Window.AuPremierPlanToolStripMenuItem.PerformClick()
        Assert.True(Window.TopMost)
        Assert.True(Window.AuPremierPlanToolStripMenuItem.Checked)
        Assert.False(Window.ALarrièrePlanToolStripMenuItem.Checked)
    End Sub

End Class
