' Subscribes to WMI volume-change and computer-shutdown events in root\CIMV2 and re-raises each
' one as a parameterless event. The constructor starts both watchers and Close stops them. Both
' swallow exceptions, so if creating a watcher fails, later watchers are never started and no
' error reaches the caller.
Imports System.Management

Namespace SolroLin
Public Class WMIEvent
  Private WithEvents mewVolumeChange As ManagementEventWatcher
  Public Event VolumeChange()
  Private WithEvents mewSytemShutdown As ManagementEventWatcher
  Public Event SytemShutdown()
  Public Sub New()
    Try
      mewVolumeChange = New ManagementEventWatcher("\root\CIMV2", "SELECT * FROM Win32_VolumeChangeEvent")
      mewVolumeChange.Start()
      mewSytemShutdown = New ManagementEventWatcher("\root\CIMV2", "SELECT * FROM Win32_ComputerShutdownEvent")
      mewSytemShutdown.Start()
    Catch ex As Exception

    End Try
  End Sub

  Public Sub Close()
    Try
      mewVolumeChange.Stop()
      mewSytemShutdown.Stop()
    Catch ex As Exception

    End Try
  End Sub

  ''' <summary>
  ''' The WMI event arguments are discarded, so subscribers learn only that some volume changed.
  ''' </summary>
  Private Sub mewVolumeChange_EventArrived(ByVal sender As Object, ByVal e As System.Management.EventArrivedEventArgs) Handles mewVolumeChange.EventArrived
    RaiseEvent VolumeChange()
  End Sub

  Private Sub mewSytemShutdown_EventArrived(ByVal sender As Object, ByVal e As System.Management.EventArrivedEventArgs) Handles mewSytemShutdown.EventArrived
    RaiseEvent SytemShutdown()
  End Sub
End Class
End Namespace
