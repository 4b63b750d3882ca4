' Holds one listed reminder: the reminder row's id, the appointment subject and the appointment
' time. PopulateList stores it in a ListViewItem's Tag; Dismiss reads ID, and Snooze reads ID and
' DateStamp.
Public Class ReminderData
    Private m_ID As Integer
    Private m_Subject As String
    Private m_Date As Date

    Public Sub New(ByVal id As Integer, ByVal subject As String, ByVal datestamp As Date)
        m_ID = id
        m_Subject = subject
        m_Date = datestamp
    End Sub

    Public Property ID() As Integer
        Get
            Return m_ID
        End Get
        Set(ByVal value As Integer)
            m_ID = value
        End Set
    End Property
    Public Property Subject() As String
        Get
            Return m_Subject
        End Get
        Set(ByVal value As String)
            m_Subject = value
        End Set
    End Property
    Public Property DateStamp() As Date
        Get
            Return m_Date
        End Get
        Set(ByVal value As Date)
            m_Date = value
        End Set
    End Property
End Class
