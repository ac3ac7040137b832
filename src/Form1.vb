Imports System.Runtime.InteropServices
Imports DirectShowLib

Public Class Form1



    Enum PlayState
        Stopped
        Paused
        Running
        Init
    End Enum

#Region "Member variables"
    ' Current state

    Private CurrentState As PlayState = PlayState.Stopped
    ''' <summary>
    ''' &H8000 is the start of the Windows WM_APP message range. SetNotifyWindow uses
    ''' WM_GRAPHNOTIFY as the graph's notification message.
    ''' </summary>
    Public WM_GRAPHNOTIFY As Integer = &H8000 + 1
    Private VideoWindow As IVideoWindow = Nothing
    Private MediaControl As IMediaControl = Nothing
    Private MediaEventEx As IMediaEventEx = Nothing
    Private GraphBuilder As IGraphBuilder = Nothing

    Private CaptureGraphBuilder As ICaptureGraphBuilder2 = Nothing

    Private rot As DsROTEntry = Nothing
    Private screenWidth As Integer = Screen.PrimaryScreen.Bounds.Width
    Private screenHeight As Integer = Screen.PrimaryScreen.Bounds.Height
    ''' <summary>
    ''' Primary screen aspect rounded to one decimal, e.g. 1920 / 1080 = 1.777 gives 1.8.
    ''' Form1_Resize compares the picture box against this value.
    ''' </summary>
    Private ratio As Double = Math.Round(screenWidth / screenHeight, 1)
#End Region

    Public Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim hr As Integer = 0
        Dim CaptureFilter As IBaseFilter = Nothing
        ' PictureBox2 is only made visible during GrabImage.
        PictureBox2.Visible = False
        Try
            GetInterfaces()


            ' Attach the filter graph to the capture graph
            hr = (CaptureGraphBuilder.SetFiltergraph(GraphBuilder))
            Debug.WriteLine("Attach the filter graph to the capture graph : " + DsError.GetErrorText(hr))
            DsError.ThrowExceptionForHR(hr)

            ' Use the system device enumerator and class enumerator to find a video capture  device (ie Web Camera)
            CaptureFilter = FindCaptureDevice()

            hr = GraphBuilder.AddFilter(CaptureFilter, "Video Capture")
            Debug.WriteLine("Add capture filter to our graph : " + DsError.GetErrorText(hr))
            DsError.ThrowExceptionForHR(hr)
            ' Render the preview pin on the video capture filter
            hr = (CaptureGraphBuilder.RenderStream(PinCategory.Preview, MediaType.Video, CaptureFilter, Nothing, Nothing))
            Debug.WriteLine("Render the preview pin on the video capture filter : " + DsError.GetErrorText(hr))
            DsError.ThrowExceptionForHR(hr)
            ' After AddFilter the graph holds its own reference to the filter, so this local
            ' reference can be released once the stream is rendered.
            Marshal.ReleaseComObject(CaptureFilter)
            '---------------------------------------
            SetupVideoWindow()

            ' Add our graph to the running object table, which will allow
            ' the GraphEdit application to "spy" on our graph
            rot = New DsROTEntry(GraphBuilder)

            ' Start previewing video data
            hr = MediaControl.Run()
            Debug.WriteLine("Start previewing video data : " + DsError.GetErrorText(hr))
            DsError.ThrowExceptionForHR(hr)

            ' Remember current state
            CurrentState = PlayState.Running
            Debug.WriteLine("The currentstate : " + (CurrentState).ToString)
        Catch ex As Exception
            ' Any failing step of the graph setup lands here, and the form stays open without
            ' video.
            MessageBox.Show("An unrecoverable error has occurred." + "With error : " + ex.ToString)
        End Try
        
    End Sub
    Public Sub Form1_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Shown
        Me.Left = 100
        Me.Top = Me.Left
        Me.Width = 400 + (Me.Width - Me.ClientSize.Width)
        ' Client height is 400 scaled by the screen proportion, e.g. 400 / 1920 * 1080 = 225, plus
        ' the border and caption height taken from the difference between Height and
        ' ClientSize.Height.
        Me.Height = (400 / screenWidth * screenHeight) + (Me.Height - Me.ClientSize.Height)
        ' Positions the video window and sets the title for the new size.
        Form1_Resize(sender, e)
        AuPremierPlanToolStripMenuItem.Checked = True
        ALarrièrePlanToolStripMenuItem.Checked = False
        AuPremierPlanToolStripMenuItem_Click(sender, e)
    End Sub
    Public Sub Form1_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Resize
        ' Width and Height are clamped to at least 256x144 only in the normal window state.
        If WindowState = FormWindowState.Normal Then ' Eviter les erreurs lors réduction icône.
            If Width < 256 Then Width = 256
            If Height < 144 Then Height = 144
        End If
        ' PictureBox1 fills the client area, so this is the window's current aspect. The title
        ' shows ratio minus this value, e.g. 1.8 - 1.8 gives "0.0" at 400x225, which the help text
        ' calls the proportion-keeping value.
        Dim pictureRatio As Double = Math.Round(PictureBox1.Width / PictureBox1.Height, 1)
        Me.Text = " WebCam" & "   " & Format(Math.Round((ratio - pictureRatio), 1), "0.0")
        ' VideoWindow is Nothing until GetInterfaces has run, so resizes before then only update
        ' the title.
        If VideoWindow Is Nothing = False Then VideoWindow.SetWindowPosition(0, 0, PictureBox1.Width, PictureBox1.Height)
    End Sub


    Public Sub xCaptureVideo()
        Dim hr As Integer = 0
        Dim CaptureFilter As IBaseFilter = Nothing
        Try
            GetInterfaces()


            ' Attach the filter graph to the capture graph
            hr = (CaptureGraphBuilder.SetFiltergraph(GraphBuilder))
            Debug.WriteLine("Attach the filter graph to the capture graph : " + DsError.GetErrorText(hr))
            DsError.ThrowExceptionForHR(hr)

            ' Use the system device enumerator and class enumerator to find a video capture  device (ie Web Camera)
            CaptureFilter = FindCaptureDevice()

            hr = GraphBuilder.AddFilter(CaptureFilter, "Video Capture")
            Debug.WriteLine("Add capture filter to our graph : " + DsError.GetErrorText(hr))
            DsError.ThrowExceptionForHR(hr)
            ' Render the preview pin on the video capture filter
            hr = (CaptureGraphBuilder.RenderStream(PinCategory.Preview, MediaType.Video, CaptureFilter, Nothing, Nothing))
            Debug.WriteLine("Render the preview pin on the video capture filter : " + DsError.GetErrorText(hr))
            DsError.ThrowExceptionForHR(hr)
            Marshal.ReleaseComObject(CaptureFilter)
            '---------------------------------------
            SetupVideoWindow()

            ' Add our graph to the running object table, which will allow
            ' the GraphEdit application to "spy" on our graph
            rot = New DsROTEntry(GraphBuilder)

            ' Start previewing video data
            hr = MediaControl.Run()
            Debug.WriteLine("Start previewing video data : " + DsError.GetErrorText(hr))
            DsError.ThrowExceptionForHR(hr)

            ' Remember current state
            CurrentState = PlayState.Running
            Debug.WriteLine("The currentstate : " + (CurrentState).ToString)
        Catch ex As Exception
            MessageBox.Show("An unrecoverable error has occurred." + "With error : " + ex.ToString)
        End Try

    End Sub


    ' Find the first video capture device (ie Web Camera) of the system device enumeration and
    ' bind its moniker to the device's capture filter.
    Public Function FindCaptureDevice() As IBaseFilter
        Dim source As Object = Nothing
        Dim iid As Guid = GetType(IBaseFilter).GUID
        Dim devices As DsDevice() = DsDevice.GetDevicesOfCat(FilterCategory.VideoInputDevice)
        If devices.Length = 0 Then
            Throw New ApplicationException("No video capture device was found.")
        End If
        devices(0).Mon.BindToObject(Nothing, Nothing, iid, source)
        Return DirectCast(source, IBaseFilter)
    End Function

    ' Make graph and obtain its interfaces.
    Public Sub GetInterfaces()
        Dim hr As Integer = 0
        ' Each call creates a new graph. MediaControl, VideoWindow and MediaEventEx below are all
        ' casts of this same FilterGraph object.
        GraphBuilder = DirectCast(New FilterGraph(), IGraphBuilder)
        CaptureGraphBuilder = DirectCast(New CaptureGraphBuilder2(), ICaptureGraphBuilder2)

        ' Obtain interfaces for media control and Video Window
        MediaControl = DirectCast(GraphBuilder, IMediaControl)
        VideoWindow = DirectCast(GraphBuilder, IVideoWindow)
        MediaEventEx = DirectCast(GraphBuilder, IMediaEventEx)

        ' Graph events are posted to the form's window handle with WM_GRAPHNOTIFY, for WndProc. This
        ' needs MediaEventEx, so it must follow the casts above.
        hr = MediaEventEx.SetNotifyWindow(Me.Handle, WM_GRAPHNOTIFY, IntPtr.Zero)
        DsError.ThrowExceptionForHR(hr)
        Debug.WriteLine("I started Sub Get interfaces , the result is : " + DsError.GetErrorText(hr))
    End Sub
    Public Sub SetupVideoWindow()
        Dim hr As Integer = 0

        ' The owner is set before the child style, position and visibility so the video is drawn
        ' inside PictureBox1 and not as a separate top-level window.
        hr = VideoWindow.put_Owner(Me.PictureBox1.Handle)
        DsError.ThrowExceptionForHR(hr)

        hr = VideoWindow.put_WindowStyle((WindowStyle.Child Or WindowStyle.ClipChildren))
        DsError.ThrowExceptionForHR(hr)

        ' Position video
        If VideoWindow Is Nothing = False Then VideoWindow.SetWindowPosition(0, 0, PictureBox1.Width, PictureBox1.Height)

        hr = VideoWindow.put_Visible(OABool.True)
        DsError.ThrowExceptionForHR(hr)
    End Sub

#Region "Handle Graph Events"
    ' -------------------------
    ' Respond to a graph event
    ' -------------------------

    '   Receives the message that is sent when an error occurs on our DirectShow graph
    '   Handles the windows messages of this form.
    '   If one of the messages matches the graph notification event,
    '   then call our HandleGraphEvent() method


    Protected Overrides Sub WndProc(ByRef m As Message)
        Select Case m.Msg
            Case Me.WM_GRAPHNOTIFY
                HandleGraphEvent()
        End Select
        ' Pass this message to the video window for notification of system changes
        If VideoWindow Is Nothing = False Then
            VideoWindow.NotifyOwnerMessage(m.HWnd, m.Msg, m.WParam, m.LParam)
        End If
        MyBase.WndProc(m)
    End Sub
    Public Sub HandleGraphEvent()
        'When form Window is sizing the MediaEventEx is Nothing
        If MediaEventEx Is Nothing Then Exit Sub
        Dim hr As Integer = 0
        Dim evCode As EventCode
        Dim evParam1 As IntPtr
        Dim evParam2 As IntPtr

        ' Process all queued events
        Do While MediaEventEx.GetEvent(evCode, evParam1, evParam2, 0) = 0
            ' Free memory associated with callback, since we're not using it
            hr = MediaEventEx.FreeEventParams(evCode, evParam1, evParam2)
            DsError.ThrowExceptionForHR(hr)
        Loop

    End Sub

#End Region

    Public Sub GrabImage()

        ' The previous photo is freed, so that a failed grab leaves no image to save.
        If PictureBox2.Image Is Nothing = False Then PictureBox2.Image.Dispose()
        PictureBox2.Image = Nothing
        Try
            PictureBox2.Visible = True
            ' CopyFromScreen copies whatever pixels are on screen over PictureBox1, so the window
            ' must be visible and uncovered. Pausing holds one frame still during the copy.
            MediaControl.Pause()

            Dim myimage As New Bitmap(PictureBox1.Width, PictureBox1.Height)
            Using gfx As Graphics = Graphics.FromImage(myimage)
                ' PictureBox1's top-left corner converted to screen coordinates. The bitmap has
                ' the same size as PictureBox1.
                gfx.CopyFromScreen(PictureBox1.PointToScreen(New Point(0, 0)).X, _
                                   PictureBox1.PointToScreen(New Point(0, 0)).Y, _
                                   0, 0, myimage.Size)
            End Using
            PictureBox2.Image = myimage
            MediaControl.Run()

            PictureBox2.Visible = False
        Catch ex As Exception
            MessageBox.Show("The photo could not be taken. With error : " + ex.Message)
        End Try

    End Sub

    Public Sub PhotographierToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles PhotographierToolStripMenuItem.Click
        Dim SaveFileDialog1 As New SaveFileDialog
        GrabImage()
        If PictureBox2.Image Is Nothing Then Exit Sub

        SaveFileDialog1.DefaultExt = "bmp"
        SaveFileDialog1.Filter = "Fichiers image (*.bmp)|*.bmp | All files (*.*)|*.*"
        SaveFileDialog1.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.MyPictures)

        If SaveFileDialog1.ShowDialog() = DialogResult.OK Then
            ' Always written as BMP, whatever extension or filter is chosen.
            PictureBox2.Image.Save(SaveFileDialog1.FileName, System.Drawing.Imaging.ImageFormat.Bmp)
        End If
    End Sub

    Public Sub AuPremierPlanToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles AuPremierPlanToolStripMenuItem.Click
        Me.TopMost = True
        AuPremierPlanToolStripMenuItem.Checked = True
        ALarrièrePlanToolStripMenuItem.Checked = False
    End Sub

    Public Sub ALarrièrePlanToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ALarrièrePlanToolStripMenuItem.Click
        Me.TopMost = False
        AuPremierPlanToolStripMenuItem.Checked = False
        ALarrièrePlanToolStripMenuItem.Checked = True
    End Sub

    Public Sub AideProportionsToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles AideProportionsToolStripMenuItem.Click
        Dim message As String
        message = "Aide pour conserver les proportions lors d'un redimensionnement de l'écran de la WebCam." + vbLf + vbLf
        ' Shows the primary screen resolution that the proportion check is based on.
        message = message & "Définition = " & screenWidth & " * " & screenHeight & " pixels" & vbLf & vbLf
        message = message + "Dans le bandeau après le titre, doit être affichée la valeur 0,0 pour conserver la proportion." + vbLf + vbLf
        message = message + "Si une valeur différente de 0,0 est affichée, corriger en modifiant la taille." + vbLf
        MsgBox(message, MsgBoxStyle.Information, "Aide proportions webcam")
    End Sub

    Public Sub Form1_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles MyBase.FormClosing
        ' When you are debugging you probably want to comment out the line "On Error Resume Next" or change it to
        ' "On Error GoTo 0" so that you can see where the real problem is.

        ' You must stop the media first!

        On Error Resume Next
        ' With On Error Resume Next every step below is still attempted, for example when loading
        ' failed and some interfaces are Nothing. The graph is stopped, unhooked from
        ' notifications and detached from PictureBox1 before any release.
        MediaControl.StopWhenReady()
        CurrentState = PlayState.Stopped

        ' Stop receiving events
        MediaEventEx.SetNotifyWindow(IntPtr.Zero, WM_GRAPHNOTIFY, IntPtr.Zero)

        'Hide Window
        VideoWindow.put_Visible(OABool.False)
        'Detach this Window from the main Form
        VideoWindow.put_Owner(IntPtr.Zero)

        'Unregister the filter graph from the running object table
        If rot Is Nothing = False Then
            ' Removes the graph from the running object table.
            rot.Dispose()
            rot = Nothing
        End If

        ' Release DirectShow interfaces

        If MediaControl Is Nothing = False Then
            ' MediaControl, MediaEventEx, VideoWindow and GraphBuilder all refer to the one
            ' FilterGraph object created in GetInterfaces.
            Marshal.ReleaseComObject(MediaControl)
            MediaControl = Nothing
        End If

        If MediaEventEx Is Nothing = False Then
            Marshal.ReleaseComObject(MediaEventEx)
            MediaEventEx = Nothing
        End If

        If VideoWindow Is Nothing = False Then
            Marshal.ReleaseComObject(VideoWindow)
            VideoWindow = Nothing
        End If

        If GraphBuilder Is Nothing = False Then
            Marshal.ReleaseComObject(GraphBuilder)
            GraphBuilder = Nothing
        End If


        If CaptureGraphBuilder Is Nothing = False Then
            Marshal.ReleaseComObject(CaptureGraphBuilder)
            CaptureGraphBuilder = Nothing
        End If

    End Sub

End Class
