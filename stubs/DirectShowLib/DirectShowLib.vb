' Stand-in for DirectShow (Windows' camera and video layer, not on these machines) as the
' DirectShowLib wrapper shows it: only the members that HuntAutoFocusn calls. The cameras come from
' the text file that the environment variable DIRECTSHOW_CAMERAS names (none without it), one a line:
'   name|device path|focus value|focus mode (Auto or Manual)|backlight minimum|maximum|value
' A camera whose focus or backlight fields are empty lacks that control. The video renderer is a
' plain stand-in: a child window of the owner that shows the camera's name.

Public Class FilterCategory
    Public Shared ReadOnly VideoInputDevice As New Guid("8d2a7c6b-0b50-4fb5-9020-437a033b32d0")
End Class

Public Class PinCategory
    Public Shared ReadOnly Preview As New Guid("98b8f1f0-ea43-45e3-8f19-e2d3f5e11fc0")
End Class

Public Class MediaType
    Public Shared ReadOnly Video As New Guid("d205c6a1-e4cd-472b-a1e9-46eb1c24b4d0")
End Class

Public Enum CameraControlProperty
    Focus
End Enum

Public Enum CameraControlFlags
    Auto = 1
    Manual = 2
End Enum

Public Enum VideoProcAmpProperty
    BacklightCompensation
End Enum

Public Enum VideoProcAmpFlags
    Auto = 1
    Manual = 2
End Enum

Public Enum WindowStyle
    Child = &H40000000
    ClipChildren = &H2000000
End Enum

<ComImport, Guid("89ba8c44-ad3d-4061-93e8-fdc35c413381"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
Public Interface IBaseFilter
End Interface

<ComImport, Guid("24c30491-85c6-4558-952b-10c776588a1f"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
Public Interface IGraphBuilder
End Interface

<ComImport, Guid("722224c4-3ebc-4b38-a74e-77e379b5b1a4"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
Public Interface IFilterGraph2
    <PreserveSig> Function AddFilter(pFilter As IBaseFilter, pName As String) As Integer
    <PreserveSig> Function RemoveFilter(pFilter As IBaseFilter) As Integer
End Interface

<ComImport, Guid("d909fff6-33da-4b2b-876e-ac9b5c63f620"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
Public Interface ICaptureGraphBuilder2
    <PreserveSig> Function SetFiltergraph(pfg As IGraphBuilder) As Integer
    <PreserveSig> Function RenderStream(ByRef pCategory As Guid, ByRef pType As Guid, pSource As IBaseFilter, pfCompressor As IBaseFilter, pfRenderer As IBaseFilter) As Integer
End Interface

<ComImport, Guid("6eab1d78-9462-4c1f-9fb3-c97299a0192c"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
Public Interface IMediaControl
    <PreserveSig> Function Run() As Integer
    <PreserveSig> Function [Stop]() As Integer
End Interface

<ComImport, Guid("6d03fe82-d3c3-483a-9979-16b69bfa3379"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
Public Interface IVideoWindow
    <PreserveSig> Function put_Owner(hwnd As IntPtr) As Integer
    <PreserveSig> Function put_WindowStyle(style As WindowStyle) As Integer
    <PreserveSig> Function SetWindowPosition(left As Integer, top As Integer, width As Integer, height As Integer) As Integer
End Interface

<ComImport, Guid("359d93fe-938f-42cb-bb21-0973cc6f88a8"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
Public Interface IAMCameraControl
    <PreserveSig> Function [Get](prop As CameraControlProperty, ByRef lValue As Integer, ByRef flags As CameraControlFlags) As Integer
    <PreserveSig> Function [Set](prop As CameraControlProperty, lValue As Integer, flags As CameraControlFlags) As Integer
End Interface

<ComImport, Guid("9bb68920-17b9-4027-89c8-fdc295ed59a4"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
Public Interface IAMVideoProcAmp
    <PreserveSig> Function GetRange(prop As VideoProcAmpProperty, ByRef pMin As Integer, ByRef pMax As Integer, ByRef pSteppingDelta As Integer, ByRef pDefault As Integer, ByRef pCapsFlags As VideoProcAmpFlags) As Integer
    <PreserveSig> Function [Get](prop As VideoProcAmpProperty, ByRef lValue As Integer, ByRef flags As VideoProcAmpFlags) As Integer
    <PreserveSig> Function [Set](prop As VideoProcAmpProperty, lValue As Integer, flags As VideoProcAmpFlags) As Integer
End Interface

Public Interface IMediaSample
End Interface

Public Interface ISampleGrabberCB
    Function SampleCB(SampleTime As Double, pSample As IMediaSample) As Integer
    Function BufferCB(SampleTime As Double, pBuffer As IntPtr, BufferLen As Integer) As Integer
End Interface

''' <summary>The COM object that DirectShow hands out; the classes below are what it wraps.</summary>
<ComImport, Guid("560408de-fc21-4431-b874-ddd959f7f1b2")>
Public Class DsComObject
End Class

Public Class FilterGraph
    Inherits DsComObject
    Shared Sub New()
        ExtensibleClassFactory.RegisterObjectCreationCallback(Function(aggregator) Marshal.GetIUnknownForObject(New FilterGraphImpl()))
    End Sub
End Class

Public Class CaptureGraphBuilder2
    Inherits DsComObject
    Shared Sub New()
        ExtensibleClassFactory.RegisterObjectCreationCallback(Function(aggregator) Marshal.GetIUnknownForObject(New CaptureGraphBuilder2Impl()))
    End Sub
End Class

Public Class DsDevice
    ' One entry a device path, so that what Set changes lasts for the rest of the process.
    Private Shared ReadOnly known As New Dictionary(Of String, DsDevice)
    Public ReadOnly Property Name As String
    Public ReadOnly Property DevicePath As String
    Public ReadOnly Property Mon As DeviceMoniker
    Friend Focus, Backlight As CameraSetting
    Friend BacklightMin, BacklightMax, BacklightDefault As Integer

    Private Sub New(f As String())
        Name = f(0)
        DevicePath = f(1)
        Mon = New DeviceMoniker(Me)
        If f(2) <> "" Then Focus = New CameraSetting With {.Value = CInt(f(2)), .Flags = [Enum].Parse(GetType(CameraControlFlags), f(3))}
        If f(4) <> "" Then
            BacklightMin = CInt(f(4))
            BacklightMax = CInt(f(5))
            BacklightDefault = CInt(f(6))
            Backlight = New CameraSetting With {.Value = BacklightDefault, .Flags = VideoProcAmpFlags.Manual}
        End If
    End Sub

    Public Shared Function GetDevicesOfCat(category As Guid) As DsDevice()
        Dim file = Environment.GetEnvironmentVariable("DIRECTSHOW_CAMERAS")
        If category <> FilterCategory.VideoInputDevice OrElse String.IsNullOrEmpty(file) Then Return New DsDevice() {}
        Dim devices As New List(Of DsDevice)
        For Each line In IO.File.ReadAllLines(file)
            If line.Trim() = "" OrElse line.StartsWith("#") Then Continue For
            Dim f = line.Split("|"c)
            If Not known.ContainsKey(f(1)) Then known(f(1)) = New DsDevice(f)
            devices.Add(known(f(1)))
        Next
        Return devices.ToArray()
    End Function
End Class

Public Class DeviceMoniker
    Private ReadOnly device As DsDevice

    Friend Sub New(device As DsDevice)
        Me.device = device
    End Sub

    ''' <summary>Hands back the camera's filter as a COM object, whatever riid asks for.</summary>
    Public Sub BindToObject(pbc As Object, pmkToLeft As Object, ByRef riidResult As Guid, ByRef ppvResult As Object)
        ppvResult = Marshal.GetTypedObjectForIUnknown(Marshal.GetIUnknownForObject(New CameraFilter(device)), GetType(DsComObject))
    End Sub
End Class

Friend Module HResult
    Public Const E_FAIL As Integer = &H80004005
    Public Const E_PROP_ID_UNSUPPORTED As Integer = &H80070490
End Module

''' <summary>A camera's capture filter: its focus and backlight compensation controls.</summary>
Friend Class CameraFilter
    Implements IBaseFilter, IAMCameraControl, IAMVideoProcAmp
    Friend ReadOnly Device As DsDevice

    Friend Sub New(device As DsDevice)
        Me.Device = device
    End Sub

    Private Function Read(setting As CameraSetting, ByRef value As Integer, ByRef flags As Integer) As Integer
        If setting Is Nothing Then Return E_PROP_ID_UNSUPPORTED
        value = setting.Value
        flags = setting.Flags
        Return 0
    End Function

    Private Function Write(setting As CameraSetting, prop As Object, value As Integer, flags As Object) As Integer
        If setting Is Nothing Then Return E_PROP_ID_UNSUPPORTED
        setting.Value = value
        setting.Flags = flags
        ' The real library writes nothing to the console; this stub logs every accepted change to
        ' standard error, as "name: property = value (flags)", so a run shows what the program
        ' set.
        Console.Error.WriteLine("{0}: {1} = {2} ({3})", Device.Name, prop, value, flags)
        Return 0
    End Function

    Public Function GetFocus(prop As CameraControlProperty, ByRef lValue As Integer, ByRef flags As CameraControlFlags) As Integer Implements IAMCameraControl.Get
        Return Read(Device.Focus, lValue, flags)
    End Function

    Public Function SetFocus(prop As CameraControlProperty, lValue As Integer, flags As CameraControlFlags) As Integer Implements IAMCameraControl.Set
        Return Write(Device.Focus, prop, lValue, flags)
    End Function

    Public Function GetRange(prop As VideoProcAmpProperty, ByRef pMin As Integer, ByRef pMax As Integer, ByRef pSteppingDelta As Integer, ByRef pDefault As Integer, ByRef pCapsFlags As VideoProcAmpFlags) As Integer Implements IAMVideoProcAmp.GetRange
        If Device.Backlight Is Nothing Then Return E_PROP_ID_UNSUPPORTED
        pMin = Device.BacklightMin
        pMax = Device.BacklightMax
        ' The real DirectShowLib call passes on the step and capability flags that the camera
        ' driver reports, but this stub always gives a step of 1 and Manual as the only mode,
        ' whatever the camera's configured range.
        pSteppingDelta = 1
        pDefault = Device.BacklightDefault
        pCapsFlags = VideoProcAmpFlags.Manual
        Return 0
    End Function

    Public Function GetBacklight(prop As VideoProcAmpProperty, ByRef lValue As Integer, ByRef flags As VideoProcAmpFlags) As Integer Implements IAMVideoProcAmp.Get
        Return Read(Device.Backlight, lValue, flags)
    End Function

    Public Function SetBacklight(prop As VideoProcAmpProperty, lValue As Integer, flags As VideoProcAmpFlags) As Integer Implements IAMVideoProcAmp.Set
        Return Write(Device.Backlight, prop, lValue, flags)
    End Function
End Class

''' <summary>One control of a camera: its value and mode. A camera that lacks the control has none.</summary>
Friend Class CameraSetting
    Friend Value, Flags As Integer
End Class

''' <summary>What New FilterGraph() wraps: the filters added to it and a stand-in video renderer.</summary>
Friend Class FilterGraphImpl
    Implements IFilterGraph2, IGraphBuilder, IMediaControl, IVideoWindow
    Friend ReadOnly Filters As New List(Of IBaseFilter)
    Friend Rendered As CameraFilter
    Private owner As IntPtr
    Private position As Rectangle
    Private window As Label

    Public Function AddFilter(pFilter As IBaseFilter, pName As String) As Integer Implements IFilterGraph2.AddFilter
        Filters.Add(pFilter)
        Return 0
    End Function

    Public Function RemoveFilter(pFilter As IBaseFilter) As Integer Implements IFilterGraph2.RemoveFilter
        Return If(Filters.Remove(pFilter), 0, E_FAIL)
    End Function

    Public Function put_Owner(hwnd As IntPtr) As Integer Implements IVideoWindow.put_Owner
        owner = hwnd
        Return 0
    End Function

    ' The stand-in's window is always a child of its owner.
    Public Function put_WindowStyle(style As WindowStyle) As Integer Implements IVideoWindow.put_WindowStyle
        Return 0
    End Function

    Public Function SetWindowPosition(left As Integer, top As Integer, width As Integer, height As Integer) As Integer Implements IVideoWindow.SetWindowPosition
        position = New Rectangle(left, top, width, height)
        Return 0
    End Function

    ''' <summary>
    ''' In DirectShow, Run starts the graph streaming video into the renderer's window; this stub
    ''' streams nothing and, the first time Run finds a rendered camera and an owner window, adds a
    ''' black label with the camera's name at the last position given. Later calls add no second
    ''' label until Stop has removed it.
    ''' </summary>
    Public Function Run() As Integer Implements IMediaControl.Run
        If Rendered IsNot Nothing AndAlso owner <> IntPtr.Zero AndAlso window Is Nothing Then
            window = New Label() With {.Text = Rendered.Device.Name, .Bounds = position, .BackColor = Color.Black, .ForeColor = Color.White, .TextAlign = ContentAlignment.MiddleCenter}
            Control.FromHandle(owner).Controls.Add(window)
        End If
        Return 0
    End Function

    Public Function [Stop]() As Integer Implements IMediaControl.Stop
        If window IsNot Nothing Then window.Dispose() : window = Nothing
        Return 0
    End Function
End Class

''' <summary>What New CaptureGraphBuilder2() wraps: it renders a camera's stream in its graph.</summary>
Friend Class CaptureGraphBuilder2Impl
    Implements ICaptureGraphBuilder2
    Private graph As FilterGraphImpl

    Public Function SetFiltergraph(pfg As IGraphBuilder) As Integer Implements ICaptureGraphBuilder2.SetFiltergraph
        graph = DirectCast(pfg, FilterGraphImpl)
        Return 0
    End Function

    Public Function RenderStream(ByRef pCategory As Guid, ByRef pType As Guid, pSource As IBaseFilter, pfCompressor As IBaseFilter, pfRenderer As IBaseFilter) As Integer Implements ICaptureGraphBuilder2.RenderStream
        ' The real RenderStream uses the pin category, media type, compressor and renderer to
        ' build the chain of filters; this stub ignores all four and only records the source
        ' filter, which must already have been added to the graph.
        If graph Is Nothing OrElse Not graph.Filters.Contains(pSource) Then Return E_FAIL
        graph.Rendered = DirectCast(pSource, CameraFilter)
        Return 0
    End Function
End Class
