' The tray icon of MainAppt, on the Windows Forms NotifyIcon, with the members that MainAppt
' calls. ShowBalloon may be called from a timer's thread; it reaches the icon on the thread that
' made it through a hidden control of that thread.
Public Class NotifyIconEx
    Public Enum NotifyInfoFlags
        Info = ToolTipIcon.Info
    End Enum

    Private WithEvents nicon As New NotifyIcon
    Private ui As New Control

    Public Event DoubleClick As EventHandler
    Public Event BalloonClick As EventHandler

    Public Sub New()
        ' Creates the control's handle, which Invoke needs.
        Dim h As IntPtr = ui.Handle
        ' Taken out of the tray before the program's windows go, which Mono needs for a clean exit.
        AddHandler Application.ApplicationExit, Sub() nicon.Visible = False
    End Sub

    Public Property Icon() As Icon
        Get
            Return nicon.Icon
        End Get
        Set(ByVal value As Icon)
            nicon.Icon = value
        End Set
    End Property

    Public Property ContextMenu() As ContextMenu
        Get
            Return nicon.ContextMenu
        End Get
        Set(ByVal value As ContextMenu)
            nicon.ContextMenu = value
        End Set
    End Property

    Public Property Text() As String
        Get
            Return nicon.Text
        End Get
        Set(ByVal value As String)
            nicon.Text = value
        End Set
    End Property

    Public Property Visible() As Boolean
        Get
            Return nicon.Visible
        End Get
        Set(ByVal value As Boolean)
            nicon.Visible = value
        End Set
    End Property

    Public Sub ShowBalloon(ByVal title As String, ByVal text As String, ByVal type As NotifyInfoFlags, ByVal timeout As Integer)
        If ui.InvokeRequired Then
            ui.Invoke(New Action(Of String, String, NotifyInfoFlags, Integer)(AddressOf ShowBalloon), title, text, type, timeout)
        Else
            nicon.ShowBalloonTip(timeout, title, text, CType(type, ToolTipIcon))
        End If
    End Sub

    Private Sub nicon_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles nicon.DoubleClick
        RaiseEvent DoubleClick(Me, e)
    End Sub

    Private Sub nicon_BalloonTipClicked(ByVal sender As Object, ByVal e As EventArgs) Handles nicon.BalloonTipClicked
        RaiseEvent BalloonClick(Me, e)
    End Sub
End Class
