' Shows the first connected camera's properties in a property grid and keeps that view current as
' cameras are added or removed. On load it takes Camera's type description from an embedded XML
' resource, then, if the SDK initialized, picks a camera and subscribes to the SDK's camera
' events. InitializeCamera is the one path that chooses the camera, toggles the status label and
' rebinds the grid; load, add, remove and refresh all go through it.
Imports System.ComponentModel.Design, System.ComponentModel
Imports System.Windows.Forms
Imports System.Reflection
Imports System.Diagnostics
Imports EDSAL

Public Class Form1

  Private Sub Form1_Load(ByVal sender As Object, ByVal e As System.EventArgs) _
  Handles MyBase.Load
    Trace.TraceInformation("EOSInfo Main.Load")
    Trace.Indent()
    Trace.TraceInformation("Version {0}", Application.ProductVersion)
    Trace.Unindent()

    Me.MinimumSize = New Size(Me.ButtonPanel.Width + Me.RefreshButton.Width + 2 * Me.RefreshButton.Left, 2 * Me.ButtonPanel.Height)

    Me.PropertyGrid1.PropertySort = PropertySort.NoSort

    ' The provider must be registered before InitializeCamera hands the grid a Camera.
    Dim s As System.IO.Stream = Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream("EOSInfo.CameraTypeDescriptor.xml")
    Dim descriptor As New Xml.XmlDocument
    descriptor.Load(s)
    s.Close()

    TypeDescriptor.AddProvider(New XmlTypeDescriptionProvider(Of EDSAL.Camera)(descriptor.DocumentElement), GetType(Camera))

    If SDK.Initialized Then
      Trace.TraceInformation("EDSAL SDK object initialized")
      Trace.Indent()
      Trace.TraceInformation("EDSAL version {0}  EDSDK Version {1}", EDSAL.SDK.Version, EDSAL.SDK.EDSDKVersion)
      Trace.Unindent()

      InitializeCamera()

      SDK.SyncInvoke = Me
      AddHandler SDK.CameraAdded, AddressOf Me.CameraAddedHandler
      AddHandler SDK.CameraRemoved, AddressOf Me.CameraRemovedHandler
    Else
      ' On failure no handlers are attached, so the grid stays empty for the session.
      ExceptionManager.ShowError(SDK.InitializationException)
    End If
  End Sub

  Private Sub CloseButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CloseButton.Click
    Me.Close()
  End Sub

  ''' <summary>
  ''' WithEvents moves the ShutterCounterChanged subscription to whichever camera InitializeCamera
  ''' assigns, and drops it when set to Nothing.
  ''' </summary>
  Protected WithEvents _Camera As Camera

  Protected Sub InitializeCamera()
    ' Only the first camera is shown; with none, the grid is cleared and the status label covers
    ' it.
    If SDK.Cameras.Count > 0 Then
      _Camera = SDK.Cameras(0)
      StatusLabel.SendToBack()
    Else
      _Camera = Nothing
      StatusLabel.BringToFront()
    End If

    PropertyGrid1.SelectedObject = _Camera
  End Sub

  ''' <summary>
  ''' Both handlers ignore their event args and rebuild from SDK.Cameras.
  ''' </summary>
  Protected Sub CameraAddedHandler( _
  ByVal sender As Object, ByVal e As EDSAL.CameraAddedEventArgs)
    InitializeCamera()
  End Sub

  Protected Sub CameraRemovedHandler( _
  ByVal sender As Object, ByVal e As EDSAL.CameraAddedEventArgs)
    InitializeCamera()
  End Sub

  Private Sub AboutButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AboutButton.Click
    Using dlg As New AboutBox1
      dlg.ShowDialog()
    End Using
  End Sub

  Private Sub RefreshButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RefreshButton.Click
    InitializeCamera()
    ' Mono's grid neither re-reads nor repaints when given the camera it already shows.
    PropertyGrid1.Refresh()
  End Sub

  Private Sub _Camera_ShutterCounterChanged() Handles _Camera.ShutterCounterChanged
    ' Makes the grid re-read the camera so the changed counter shows.
    PropertyGrid1.Refresh()
  End Sub
End Class
