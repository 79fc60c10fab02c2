' Stand-in for the maker's RenleTro threading classes, which cannot be had.
Imports System.Threading

Namespace Threading

    ''' <summary>
    ''' Runs ThreadMain on a thread of its own until the stop signal is set.
    ''' </summary>
    Public MustInherit Class ThreadManager
        Private mThread As Thread
        Private ReadOnly mShutDownEvent As New ManualResetEvent(False)

        Public MustOverride ReadOnly Property Name As String

        Protected MustOverride Sub ThreadMain()

        ''' <summary>
        ''' The stop signal: set by Stop and Shutdown, watched by ThreadMain.
        ''' </summary>
        Protected ReadOnly Property ShutDownEvent As WaitHandle
            Get
                Return mShutDownEvent
            End Get
        End Property

        Public Sub Start()
            mShutDownEvent.Reset()
            mThread = New Thread(AddressOf ThreadMain) With {.Name = Name, .IsBackground = True}
            mThread.Start()
        End Sub

        ''' <summary>
        ''' Sets the stop signal and waits up to Timeout_s seconds for ThreadMain to return.
        ''' </summary>
        Public Function [Stop](Timeout_s As Integer) As Boolean
            mShutDownEvent.Set()
            Return mThread Is Nothing OrElse mThread.Join(Timeout_s * 1000)
        End Function

        ''' <summary>
        ''' Stops another manager; with Wait, returns once its thread has ended.
        ''' </summary>
        Protected Shared Sub Shutdown(Wait As Boolean, Manager As ThreadManager)
            If Manager Is Nothing Then Return
            Manager.mShutDownEvent.Set()
            If Wait AndAlso Manager.mThread IsNot Nothing Then Manager.mThread.Join()
        End Sub
    End Class

    ''' <summary>
    ''' A thread-safe FIFO whose EventHandle is set while items wait.
    ''' </summary>
    Public Class BlockingQueue(Of T)
        Private ReadOnly mQueue As New Queue(Of T)
        Private ReadOnly mEventHandle As New ManualResetEvent(False)

        Public ReadOnly Property EventHandle As WaitHandle
            Get
                Return mEventHandle
            End Get
        End Property

        Public ReadOnly Property Empty As Boolean
            Get
                SyncLock mQueue
                    Return mQueue.Count = 0
                End SyncLock
            End Get
        End Property

        Public Sub Push(Item As T)
            SyncLock mQueue
                mQueue.Enqueue(Item)
                mEventHandle.Set()
            End SyncLock
        End Sub

        ''' <summary>
        ''' Takes the oldest item, waiting for one while the queue is empty.
        ''' </summary>
        Public Function Pop() As T
            Do
                mEventHandle.WaitOne()
                SyncLock mQueue
                    If mQueue.Count > 0 Then
                        Dim item As T = mQueue.Dequeue()
                        If mQueue.Count = 0 Then mEventHandle.Reset()
                        Return item
                    End If
                End SyncLock
            Loop
        End Function
    End Class

End Namespace
