''' <summary>
''' Holds one tag's id with the UTC times it was first and last seen; Update or the LastSeen setter
''' moves the last-seen time, which alone decides expiry.
''' </summary>
Public Class TagRecord
    Public Sub New(TagId As String)
        m_TagId = TagId
        m_FirstSeen = DateTime.UtcNow
        m_LastSeen = DateTime.UtcNow
    End Sub

    Public Sub Update()
        m_LastSeen = DateTime.UtcNow
    End Sub

    Public Function IsExpired(Timeout_ms As Integer) As Boolean
        ' The test is strictly greater, so with a 60000 ms timeout a tag last seen exactly 60000
        ' ms ago is still live.
        Return (DateTime.UtcNow - m_LastSeen).TotalMilliseconds > Timeout_ms
    End Function

    Public ReadOnly Property FirstSeen As DateTime
        Get
            Return m_FirstSeen
        End Get
    End Property
    Private m_FirstSeen As DateTime

    Public Property LastSeen As DateTime
        Get
            Return m_LastSeen
        End Get
        Set(value As DateTime)
            m_LastSeen = value
        End Set
    End Property
    Private m_LastSeen As DateTime

    Public ReadOnly Property TagId As String
        Get
            Return m_TagId
        End Get
    End Property
    Private m_TagId As String
End Class
