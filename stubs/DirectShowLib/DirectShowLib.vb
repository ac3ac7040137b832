' Stand-in for DirectShowLib, Windows' DirectShow and a webcam, which this machine lacks; on Windows the
' real DirectShowLib takes its place. It holds only the members that Form1 calls.
' The camera: the environment variable STANDIN_CAMERA_IMAGE names a picture file. When it is set there is
' one video input device whose frames are that picture; when it is unset or empty there is none.
' The video renderer draws the current frame into its owner window's Paint.
Namespace DirectShowLib

    <ComImport(), Guid("56a86895-0ad4-11ce-b03a-0020af0ba770"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)> _
    Public Interface IBaseFilter
    End Interface

    Public Interface IGraphBuilder
        Function AddFilter(ByVal filter As IBaseFilter, ByVal name As String) As Integer
    End Interface

    Public Interface ICaptureGraphBuilder2
        Function SetFiltergraph(ByVal graph As IGraphBuilder) As Integer
        Function RenderStream(ByVal category As Guid, ByVal type As Guid, ByVal source As Object, ByVal compressor As IBaseFilter, ByVal renderer As IBaseFilter) As Integer
    End Interface

    Public Interface IMediaControl
        Function Run() As Integer
        Function Pause() As Integer
        Function StopWhenReady() As Integer
    End Interface

    Public Interface IVideoWindow
        Function put_Owner(ByVal hwnd As IntPtr) As Integer
        Function put_WindowStyle(ByVal style As WindowStyle) As Integer
        Function SetWindowPosition(ByVal left As Integer, ByVal top As Integer, ByVal width As Integer, ByVal height As Integer) As Integer
        Function put_Visible(ByVal mode As OABool) As Integer
        Function NotifyOwnerMessage(ByVal hwnd As IntPtr, ByVal msg As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As Integer
    End Interface

    Public Interface IMediaEventEx
        Function SetNotifyWindow(ByVal hwnd As IntPtr, ByVal msg As Integer, ByVal instance As IntPtr) As Integer
        Function GetEvent(ByRef code As EventCode, ByRef param1 As IntPtr, ByRef param2 As IntPtr, ByVal timeout As Integer) As Integer
        Function FreeEventParams(ByVal code As EventCode, ByVal param1 As IntPtr, ByVal param2 As IntPtr) As Integer
    End Interface

    Public Enum WindowStyle
        Child = &H40000000
        ClipChildren = &H2000000
    End Enum

    Public Enum OABool
        [False] = 0
        [True] = -1
    End Enum

    ' EC_COMPLETE; this graph queues no events.
    Public Enum EventCode
        Complete = 1
    End Enum

    Public NotInheritable Class PinCategory
        Public Shared ReadOnly Preview As New Guid("fb6c4282-0353-11d1-905f-0000c0cc16ba")
    End Class

    Public NotInheritable Class MediaType
        Public Shared ReadOnly Video As New Guid("73646976-0000-0010-8000-00aa00389b71")
    End Class

    Public NotInheritable Class FilterCategory
        Public Shared ReadOnly VideoInputDevice As New Guid("860bb310-5d01-11d0-bd3b-00a0c911ce86")
    End Class

    Public NotInheritable Class DsError
        ''' <summary>
        ''' The real DsError.GetErrorText asks DirectShow for a description of the code, but this
        ''' stub gives only "No error." for non-negative codes and the code in hex for failures.
        ''' </summary>
        Public Shared Function GetErrorText(ByVal hr As Integer) As String
            If hr >= 0 Then Return "No error."
            Return "Error 0x" & hr.ToString("X8")
        End Function

        Public Shared Sub ThrowExceptionForHR(ByVal hr As Integer)
            If hr < 0 Then Throw New COMException(GetErrorText(hr), hr)
        End Sub
    End Class

    ' The running object table is Windows'; nothing is registered here.
    Public Class DsROTEntry
        Implements IDisposable

        Public Sub New(ByVal graph As Object)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class DsDevice
        Public ReadOnly Mon As DeviceMoniker
        Friend ReadOnly Frame As Image

        Private Sub New(ByVal picture As String)
            Frame = Image.FromStream(New MemoryStream(File.ReadAllBytes(picture)))
            Mon = New DeviceMoniker(Me)
        End Sub

        Public Shared Function GetDevicesOfCat(ByVal category As Guid) As DsDevice()
            Dim picture As String = Environment.GetEnvironmentVariable("STANDIN_CAMERA_IMAGE")
            If category <> FilterCategory.VideoInputDevice OrElse String.IsNullOrEmpty(picture) Then Return New DsDevice() {}
            Return New DsDevice() {New DsDevice(picture)}
        End Function
    End Class

    Public Class DeviceMoniker
        Private ReadOnly Device As DsDevice

        Friend Sub New(ByVal device As DsDevice)
            Me.Device = device
        End Sub

        ' Gives the device's capture filter, a COM object as on Windows.
        Public Sub BindToObject(ByVal bindContext As Object, ByVal monikerToLeft As Object, ByRef iid As Guid, ByRef result As Object)
            Dim unknown As IntPtr = CaptureFilter.Create(Device)
            Try
                Dim filter As IntPtr
                Marshal.ThrowExceptionForHR(Marshal.QueryInterface(unknown, iid, filter))
                result = Marshal.GetObjectForIUnknown(filter)
                Marshal.Release(filter)
            Finally
                Marshal.Release(unknown)
            End Try
        End Sub
    End Class

    ' A device's capture filter: a native IUnknown whose QueryInterface, AddRef and Release run here, so
    ' that the runtime wraps it as a COM object as it does DirectShow's filters.
    Friend NotInheritable Class CaptureFilter
        <UnmanagedFunctionPointer(CallingConvention.StdCall)> _
        Private Delegate Function QueryInterfaceMethod(ByVal this As IntPtr, ByRef iid As Guid, ByRef result As IntPtr) As Integer
        <UnmanagedFunctionPointer(CallingConvention.StdCall)> _
        Private Delegate Function CountMethod(ByVal this As IntPtr) As Integer

        Private Shared ReadOnly QueryInterfaceEntry As QueryInterfaceMethod = AddressOf QueryInterface
        Private Shared ReadOnly AddRefEntry As CountMethod = AddressOf AddRef
        Private Shared ReadOnly ReleaseEntry As CountMethod = AddressOf Release
        Private Shared ReadOnly IUnknown As New Guid("00000000-0000-0000-c000-000000000046")
        Private Shared ReadOnly Devices As New Dictionary(Of IntPtr, DsDevice)
        Private Shared ReadOnly Counts As New Dictionary(Of IntPtr, Integer)
        Private Shared VTable As IntPtr

        Friend Shared Function Create(ByVal device As DsDevice) As IntPtr
            SyncLock Devices
                If VTable = IntPtr.Zero Then
                    VTable = Marshal.AllocHGlobal(3 * IntPtr.Size)
                    Marshal.WriteIntPtr(VTable, 0, Marshal.GetFunctionPointerForDelegate(QueryInterfaceEntry))
                    Marshal.WriteIntPtr(VTable, IntPtr.Size, Marshal.GetFunctionPointerForDelegate(AddRefEntry))
                    Marshal.WriteIntPtr(VTable, 2 * IntPtr.Size, Marshal.GetFunctionPointerForDelegate(ReleaseEntry))
                End If
                Dim unknown As IntPtr = Marshal.AllocHGlobal(IntPtr.Size)
                Marshal.WriteIntPtr(unknown, VTable)
                Devices(unknown) = device
                Counts(unknown) = 1
                Return unknown
            End SyncLock
        End Function

        Friend Shared Function DeviceOf(ByVal unknown As IntPtr) As DsDevice
            SyncLock Devices
                Return Devices(unknown)
            End SyncLock
        End Function

        Private Shared Function QueryInterface(ByVal this As IntPtr, ByRef iid As Guid, ByRef result As IntPtr) As Integer
            If iid <> IUnknown AndAlso iid <> GetType(IBaseFilter).GUID Then
                result = IntPtr.Zero
                Return &H80004002 ' E_NOINTERFACE
            End If
            AddRef(this)
            result = this
            Return 0
        End Function

        Private Shared Function AddRef(ByVal this As IntPtr) As Integer
            SyncLock Devices
                Counts(this) += 1
                Return Counts(this)
            End SyncLock
        End Function

        Private Shared Function Release(ByVal this As IntPtr) As Integer
            SyncLock Devices
                Counts(this) -= 1
                Dim count As Integer = Counts(this)
                If count = 0 Then
                    Counts.Remove(this)
                    Devices.Remove(this)
                    Marshal.FreeHGlobal(this)
                End If
                Return count
            End SyncLock
        End Function
    End Class

    Public Class CaptureGraphBuilder2
        Implements ICaptureGraphBuilder2

        Private Graph As FilterGraph

        ''' <summary>
        ''' Unlike the real builder, which accepts any IGraphBuilder, this stub accepts only its own
        ''' FilterGraph, and any other graph throws InvalidCastException.
        ''' </summary>
        Public Function SetFiltergraph(ByVal graph As IGraphBuilder) As Integer Implements ICaptureGraphBuilder2.SetFiltergraph
            Me.Graph = DirectCast(graph, FilterGraph)
            Return 0
        End Function

        ' Connects the source, a filter of the graph, to the graph's video renderer.
        Public Function RenderStream(ByVal category As Guid, ByVal type As Guid, ByVal source As Object, ByVal compressor As IBaseFilter, ByVal renderer As IBaseFilter) As Integer Implements ICaptureGraphBuilder2.RenderStream
            Dim unknown As IntPtr = Marshal.GetIUnknownForObject(source)
            Marshal.Release(unknown)
            If Not Graph.Filters.Contains(unknown) Then Return &H80070057 ' E_INVALIDARG
            Graph.Source = CaptureFilter.DeviceOf(unknown)
            Return 0
        End Function
    End Class

    ' The filter graph, its control, its event source and its video renderer's window in one object.
    Public Class FilterGraph
        Implements IGraphBuilder, IMediaControl, IVideoWindow, IMediaEventEx

        Private Enum FilterState
            Stopped
            Paused
            Running
        End Enum

        Friend ReadOnly Filters As New List(Of IntPtr)
        Friend Source As DsDevice
        Private State As FilterState = FilterState.Stopped
        Private OwnerControl As Control
        Private Shown As Boolean
        Private Position As Rectangle

        Public Function AddFilter(ByVal filter As IBaseFilter, ByVal name As String) As Integer Implements IGraphBuilder.AddFilter
            ' The graph holds its own reference to each filter.
            Filters.Add(Marshal.GetIUnknownForObject(filter))
            Return 0
        End Function

        Public Function Run() As Integer Implements IMediaControl.Run
            Return SetState(FilterState.Running)
        End Function

        Public Function Pause() As Integer Implements IMediaControl.Pause
            Return SetState(FilterState.Paused)
        End Function

        Public Function StopWhenReady() As Integer Implements IMediaControl.StopWhenReady
            Return SetState(FilterState.Stopped)
        End Function

        Private Function SetState(ByVal newState As FilterState) As Integer
            State = newState
            Redraw()
            Return 0
        End Function

        Public Function put_Owner(ByVal hwnd As IntPtr) As Integer Implements IVideoWindow.put_Owner
            If OwnerControl IsNot Nothing Then
                RemoveHandler OwnerControl.Paint, AddressOf PaintFrame
                Redraw()
            End If
            OwnerControl = Control.FromHandle(hwnd)
            If OwnerControl IsNot Nothing Then AddHandler OwnerControl.Paint, AddressOf PaintFrame
            Redraw()
            Return 0
        End Function

        ''' <summary>
        ''' The style is ignored here, while the real video window applies it to its window.
        ''' </summary>
        Public Function put_WindowStyle(ByVal style As WindowStyle) As Integer Implements IVideoWindow.put_WindowStyle
            Return 0
        End Function

        Public Function SetWindowPosition(ByVal left As Integer, ByVal top As Integer, ByVal width As Integer, ByVal height As Integer) As Integer Implements IVideoWindow.SetWindowPosition
            Position = New Rectangle(left, top, width, height)
            Redraw()
            Return 0
        End Function

        Public Function put_Visible(ByVal mode As OABool) As Integer Implements IVideoWindow.put_Visible
            Shown = (mode <> OABool.False)
            Redraw()
            Return 0
        End Function

        ''' <summary>
        ''' The message is dropped here, while the real renderer passes owner messages on to its
        ''' video window.
        ''' </summary>
        Public Function NotifyOwnerMessage(ByVal hwnd As IntPtr, ByVal msg As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As Integer Implements IVideoWindow.NotifyOwnerMessage
            Return 0
        End Function

        ' Like a renderer's own thread, the owner is repainted at once, not when its messages come next.
        Private Sub Redraw()
            If OwnerControl IsNot Nothing Then OwnerControl.Refresh()
        End Sub

        Private Sub PaintFrame(ByVal sender As Object, ByVal e As PaintEventArgs)
            If Shown AndAlso State <> FilterState.Stopped AndAlso Source IsNot Nothing Then e.Graphics.DrawImage(Source.Frame, Position)
        End Sub

        ''' <summary>
        ''' The window and message are ignored here, so the owner is never notified, while the real
        ''' graph posts the message to the window whenever an event is queued.
        ''' </summary>
        Public Function SetNotifyWindow(ByVal hwnd As IntPtr, ByVal msg As Integer, ByVal instance As IntPtr) As Integer Implements IMediaEventEx.SetNotifyWindow
            Return 0
        End Function

        Public Function GetEvent(ByRef code As EventCode, ByRef param1 As IntPtr, ByRef param2 As IntPtr, ByVal timeout As Integer) As Integer Implements IMediaEventEx.GetEvent
            Return &H80004004 ' E_ABORT: no event is queued
        End Function

        Public Function FreeEventParams(ByVal code As EventCode, ByVal param1 As IntPtr, ByVal param2 As IntPtr) As Integer Implements IMediaEventEx.FreeEventParams
            Return 0
        End Function
    End Class

End Namespace
