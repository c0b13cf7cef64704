' Shows a live camera image inside a PictureBox by building a DirectShow filter graph for the
' camera whose DevicePath matches. StartPreview builds the graph, runs it, and keeps it in graph
' and mediaControl, which are one COM object seen through two interfaces. StopPreview stops that
' object and releases it.
Imports DirectShowLib
Imports System.Runtime.InteropServices

Public Class CapturePreview
    Implements DirectShowLib.ISampleGrabberCB
    Private graph As IFilterGraph2
    Private mediaControl As IMediaControl

    Public Sub StartPreview(devicePath As String, previewBox As PictureBox)
        Dim capBuilder As ICaptureGraphBuilder2 = Nothing
        Dim sourceFilter As IBaseFilter = Nothing
        Try
            graph = New FilterGraph()
            capBuilder = New CaptureGraphBuilder2()
            capBuilder.SetFiltergraph(graph)

            For Each device As DsDevice In DsDevice.GetDevicesOfCat(FilterCategory.VideoInputDevice)
                If device.DevicePath = devicePath Then
                    ' Binds the device moniker to its capture filter. The loop ends at the first
                    ' match, and sourceFilter stays Nothing when no device matches.
                    device.Mon.BindToObject(Nothing, Nothing, GetType(IBaseFilter).GUID, sourceFilter)
                    Exit For
                End If
            Next

            If sourceFilter Is Nothing Then
                Throw New Exception("カメラのソース取得に失敗しました")
            End If

            graph.AddFilter(sourceFilter, "Source")

            ' Because no intermediate or sink filter is given, the builder inserts a default video
            ' renderer and connects the source's preview pin to it.
            capBuilder.RenderStream(PinCategory.Preview, MediaType.Video, sourceFilter, Nothing, Nothing)


            ' The filter graph manager exposes the renderer's window. The video becomes a child of
            ' the PictureBox and takes the box's size as it is at this moment.
            Dim windowControl As IVideoWindow = CType(graph, IVideoWindow)
            windowControl.put_Owner(previewBox.Handle)
            windowControl.put_WindowStyle(WindowStyle.Child Or WindowStyle.ClipChildren)
            windowControl.SetWindowPosition(0, 0, previewBox.Width, previewBox.Height)

            mediaControl = CType(graph, IMediaControl)
            mediaControl.Run()

        Catch ex As Exception
            ' Failures, including the no-matching-device case above, are shown here and are not
            ' rethrown to the caller.
            MessageBox.Show("プレビュー失敗: " & ex.Message)
        Finally
            ' The graph keeps its own reference to the source filter, so only the graph stays held
            ' until StopPreview.
            If sourceFilter IsNot Nothing Then Marshal.ReleaseComObject(sourceFilter)
            If capBuilder IsNot Nothing Then Marshal.ReleaseComObject(capBuilder)
        End Try
    End Sub

    Public Sub StopPreview()
        If mediaControl IsNot Nothing Then
            ' Streaming is stopped before the graph's COM reference is released.
            mediaControl.Stop()
        End If
        If graph IsNot Nothing Then
            Marshal.ReleaseComObject(graph)
            ' Clearing the field lets a later call skip the release.
            graph = Nothing
        End If
    End Sub

    Public Function SampleCB(SampleTime As Double, pSample As IMediaSample) As Integer Implements ISampleGrabberCB.SampleCB

    End Function


    Public Function BufferCB(SampleTime As Double, pBuffer As IntPtr, BufferLen As Integer) As Integer Implements ISampleGrabberCB.BufferCB

    End Function
End Class
