Imports System.Threading

Public Class RFIDTagManager
    Private Const timerInterval = 60000

    ''' <summary>
    ''' The codes UpsertTag returns.
    ''' </summary>
    Public Enum TagType As Integer
        NewPalette = 0
        OldTag = 1
        NewTag = 2
    End Enum

    Public Sub New(TagTimeout_ms As Integer)
        Me.TagTimeout_ms = TagTimeout_ms
        m_TagLocations = New SortedDictionary(Of String, TagRecord)()
        m_DeleteList = New List(Of String)()
        ' A due time of 0 runs MatureTags at once and then every 60 s on another thread, so it
        ' shares m_sync with UpsertTag.
        m_timer = New Timer(AddressOf MatureTags, Nothing, 0, timerInterval)
    End Sub

    Public Property TagTimeout_ms As Integer

    Private m_TagLocations As SortedDictionary(Of String, TagRecord)

    Private m_DeleteList As List(Of String)

    Private m_timer As Timer

    Private Sub MatureTags(ByVal StateInfo As Object)
        SyncLock m_sync
            ' A dictionary cannot be changed while it is being enumerated, so expired ids are
            ' collected first and removed in a second pass.
            For Each tag In m_TagLocations
                If tag.Value.IsExpired(TagTimeout_ms) Then
                    m_DeleteList.Add(tag.Value.TagId)
                End If
            Next

            For Each tagid In m_DeleteList
                m_TagLocations.Remove(tagid)
            Next

            m_DeleteList.Clear()
        End SyncLock
    End Sub

    ''' <summary>
    ''' Returns NewTag for a new tag and OldTag for one still inside the timeout. It returns
    ''' NewPalette for an expired tag and removes it, so the next call adds it again as new.
    ''' </summary>
    Public Function UpsertTag(TagId As String) As Integer
        SyncLock m_sync
            If m_TagLocations.ContainsKey(TagId) Then
                If m_TagLocations(TagId).IsExpired(TagTimeout_ms) Then
                    m_TagLocations.Remove(TagId)
                    Return TagType.NewPalette
                Else
                    Return TagType.OldTag
                End If
            Else
                m_TagLocations.Add(TagId, New TagRecord(TagId))
                Return TagType.NewTag
            End If
        End SyncLock
    End Function

    ''' <summary>
    ''' Field initializers run before the constructor body, so this lock object exists before the
    ''' timer can fire.
    ''' </summary>
    Private m_sync As New Object
End Class
