' Pairs a display title with a snooze length in minutes. ToString returns the title, which is what
' the ComboBox shows, and the Snooze button reads Minutes from the selected item.
Public Class SnoozeTime
    Private m_Title As String
    Private m_Minutes As Integer

    Public Sub New(ByVal title As String, ByVal minutes As Integer)
        m_Title = title
        m_Minutes = minutes
    End Sub

    Public Overrides Function ToString() As String
        Return m_Title
    End Function

    Public Property Minutes() As Integer
        Get
            Return m_Minutes
        End Get
        Set(ByVal Value As Integer)
            m_Minutes = Value
        End Set
    End Property
    Public Property Title() As String
        Get
            Return m_Title
        End Get
        Set(ByVal Value As String)
            m_Title = Value
        End Set
    End Property
End Class
