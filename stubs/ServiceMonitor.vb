' Stand-in for the maker's service monitor, which watches the Windows service control manager; that
' is not here (ServiceController throws under Mono). A service counts as Running while the lock file
' <temp folder>/<name>.lock that mono-service writes holds the id of a live process, else Stopped.
Imports System.ServiceProcess
Imports System.Threading

Namespace Utility

    Public Class ServiceMonitor
        Implements IDisposable

        Public Delegate Sub StatusChangedDelegate(ByVal serviceName As String, ByVal status As ServiceControllerStatus)

        ''' <summary>
        ''' Raised from the monitor's timer thread when the state changes, and after Refresh.
        ''' </summary>
        Public Event StatusChanged As StatusChangedDelegate

        Private ReadOnly mServiceName As String
        Private ReadOnly mTimer As Timer
        Private mState As ServiceControllerStatus = ServiceControllerStatus.Stopped
        Private mRefreshRequested As Boolean

        Private Sub New(ServiceName As String)
            mServiceName = ServiceName
            mState = ReadState()
            mTimer = New Timer(AddressOf Poll, Nothing, 1000, 1000)
        End Sub

        Public Shared Function CreateAndStartMonitor(ServiceName As String) As ServiceMonitor
            Return New ServiceMonitor(ServiceName)
        End Function

        Public ReadOnly Property State As ServiceControllerStatus
            Get
                Return mState
            End Get
        End Property

        ''' <summary>
        ''' Has the next look raise StatusChanged with the current state, changed or not.
        ''' </summary>
        Public Sub Refresh()
            mRefreshRequested = True
        End Sub

        Private Sub Poll(StateInfo As Object)
            Dim current As ServiceControllerStatus = ReadState()
            If current <> mState OrElse mRefreshRequested Then
                mRefreshRequested = False
                mState = current
                RaiseEvent StatusChanged(mServiceName, current)
            End If
        End Sub

        Private Function ReadState() As ServiceControllerStatus
            Try
                Dim pid As Integer
                If Integer.TryParse(File.ReadAllText(Path.Combine(Path.GetTempPath(), mServiceName & ".lock")).Trim(), pid) Then
                    Using p As Process = Process.GetProcessById(pid)
                        If Not p.HasExited Then Return ServiceControllerStatus.Running
                    End Using
                End If
            Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is ArgumentException
                ' No lock file, or no process with its id: Stopped.
            End Try
            Return ServiceControllerStatus.Stopped
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            mTimer.Dispose()
        End Sub
    End Class

End Namespace
