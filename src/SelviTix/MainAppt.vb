Imports System.Reflection
Imports Microsoft.Win32

Public Class MainAppt
    Dim _ci As Globalization.CultureInfo
    WithEvents nicon As NotifyIconEx
    Dim cmenu As New ContextMenu
    Dim t As Timers.Timer
    Dim remshow As Boolean = False
    Dim frm As ReminderForm
    Dim wkpath As String = "" 'get from  registry

    <STAThread()> _
    Public Shared Sub Main()
        ' The tray icon lives until Exit ends the message loop.
        Dim appt As New MainAppt
        Application.Run()
    End Sub

    Sub New()
        ' will create a context menu
        ' for our tray icon.
        AddHandler cmenu.Popup, AddressOf cmenu_Popup

        _ci = Globalization.CultureInfo.CurrentCulture

        ' Open the main program
        cmenu.MenuItems.Add("Open GalsaLia!", _
            New EventHandler(AddressOf miLaunch_Click))

        ' Display the reminders
        cmenu.MenuItems.Add("Show Reminders", _
            New EventHandler(AddressOf miReminders_Click))

        cmenu.MenuItems.Add("Run at startup", _
           New EventHandler(AddressOf miStartup_Click))

        '' A separator
        cmenu.MenuItems.Add("-")

        '' Exit
        cmenu.MenuItems.Add("E&xit", _
            New EventHandler(AddressOf miExit_Click))

        ' This polls every 5000 ms. Elapsed runs on a thread-pool thread, not the UI thread.
        t = New Timers.Timer(5000)
        AddHandler t.Elapsed, AddressOf t_TimerFired
        t.Start()

        ' Initialize the icon processor
        ' with an icon, menu and tool tip
        nicon = New NotifyIconEx
        nicon.Icon = My.Resources.Calendar
        nicon.ContextMenu = cmenu
        nicon.Text = "GalsaLia!™ Appointments"
        nicon.Visible = True

        Dim regkey As RegistryKey
        ' Both keys are made on a first start, so the reads below and the menu find them.
        regkey = Registry.CurrentUser.CreateSubKey("Software\GalsaLia Software\GalsaLia!")
        ' The default is used when the Path value is missing.
        wkpath = regkey.GetValue("Path", "C:\Program Files\GalsaLia")
        regkey.Close()

        cmenu.MenuItems.Item(0).DefaultItem = True

        regkey = Registry.CurrentUser.CreateSubKey("Software\Microsoft\Windows\CurrentVersion\Run")
        Dim s As String = regkey.GetValue("SelviTix", "")
        regkey.Close()
        If s <> "" Then
            ' Index 2 is "Run at startup" because of the order of the Add calls. It is checked
            ' only when the Run key holds an SelviTix value.
            cmenu.MenuItems.Item(2).Checked = True
        Else
            cmenu.MenuItems.Item(2).Checked = False
        End If
    End Sub

    Private Function GetEmbeddedResourceStream( _
        ByVal ResourceName As String) As System.IO.Stream

        Dim Asm As [Assembly] = Assembly.GetExecutingAssembly
        Return Asm.GetManifestResourceStream(ResourceName)
    End Function

    Private Function GetEmbImage(ByVal filename As String) As Image
        Return Image.FromStream(GetEmbeddedResourceStream("GalsaLiaAppts." & filename))
    End Function

    Private Sub nicon_DblClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles nicon.DoubleClick
        'launch galsalia
        Dim hdlauncher As New HDLauncher
        hdlauncher.Launch()
    End Sub

    Private Sub miStartup_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim s As MenuItem = sender

        Dim regkey As RegistryKey
        regkey = Registry.CurrentUser.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\Run", True)
        If s.Checked Then

            regkey.DeleteValue("SelviTix")
            s.Checked = False
        Else
            regkey.SetValue("SelviTix", wkpath & "\SelviTix.exe")
            s.Checked = True
        End If
        regkey.Close()

    End Sub

    Private Sub nicon_BalloonClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles nicon.BalloonClick
        ShowReminders()
    End Sub

    Private Sub cmenu_Popup(ByVal sender As Object, ByVal e As System.EventArgs)
        'Popping show start up window
        Dim s As MenuItem
        ' This is re-read on every popup, so the checkmark follows changes made outside this menu.
        s = cmenu.MenuItems.Item(2)

        Dim regkey As RegistryKey
        regkey = Registry.CurrentUser.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\Run")

        Dim tmp As String = regkey.GetValue("SelviTix", "")
        If tmp = "" Then
            s.Checked = False
        Else
            s.Checked = True
        End If
        regkey.Close()

    End Sub

    Private Sub miExit_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Bye!
        t.Stop()
        ' The timer is stopped and disposed first, so no Elapsed fires during shutdown.
        t.Dispose()
        Application.Exit()
    End Sub

    Private Sub miLaunch_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        'launch galsalia
        Dim hdlauncher As New HDLauncher
        hdlauncher.Launch()

    End Sub

    Private Sub t_TimerFired(ByVal sender As System.Object, ByVal e As System.Timers.ElapsedEventArgs)

        'do a look up
        Dim db As New SysDB
        Dim ndx As Integer = 0
        ' Picks reminders whose time (appointment minus remindmins minutes) is now or earlier. 'n'
        ' is the minute interval, and Date.Now goes in as a parameter, whatever the date format.
        Dim sSQL As String = "select r.id as rid, dateadd('n', -r.remindmins, a.datestamp) as remdate, r.original, " _
                            & "r.remindmins, a.datestamp, u.username, a.subject from (selviTixers r inner join hdAppointments a " _
                            & "on a.id = r.apptid) inner join hdUsers u on u.userid = a.userid " _
                            & "where dateadd('n', -r.remindmins, a.datestamp) <= @now"
        Dim cmd = db.GetCommand(sSQL)
        cmd.Parameters.AddWithValue("@now", Date.Now)
        Dim dr = cmd.ExecuteReader
        ' This stops the 5-second timer while rows are snoozed, so another Elapsed on the thread
        ' pool does not start a second pass over the same rows.
        t.Stop()
        'write out the results
        Dim appdate As Date
        While dr.Read
            ' This parses with the culture captured in the constructor.
            appdate = Convert.ToDateTime(dr.Item("remdate"), _ci)
            ' A negative remindmins comes from Snooze when the appointment time had already gone
            ' by.
            If appdate <= Date.Now Or (Convert.ToInt32(dr.Item("remindmins")) < 0) Then
                'add to list box
                Snooze(Convert.ToInt32(dr.Item("rid")), Convert.ToDateTime(dr.Item("datestamp"), _ci), 5, db)
                ndx += 1
            End If
        End While

        'restart
        t.Start()
        dr.Close()
        db.CloseConnection()

        'show
        If ndx = 1 Then
            nicon.ShowBalloon("GalsaLia!™ Reminder", "There is 1 appointment reminder." & vbCrLf _
                        & vbCrLf & "Click here to display your reminder.", NotifyIconEx.NotifyInfoFlags.Info, 7000)
        ElseIf ndx > 1 Then
            nicon.ShowBalloon("GalsaLia!™ Reminder", "There are " & ndx & " appointments reminders." & vbCrLf _
                        & vbCrLf & "Click here to display your reminders.", NotifyIconEx.NotifyInfoFlags.Info, 7000)
        End If

    End Sub

    Private Sub Snooze(ByVal id As Integer, ByVal apptdate As Date, ByVal minutes As Integer, ByRef db As SysDB)
        ' The new remindmins puts the next reminder "minutes" from now. With the appointment at
        ' 10:00, now 9:50 and 5 minutes, m = 10 - 5 = 5, so the reminder moves to 9:55. If the
        ' appointment is past, m goes negative: at 10:10 the result is -15, which gives 10:15.
        Dim m As Integer = CInt(DateDiff(DateInterval.Minute, Date.Now, apptdate) - minutes)
        Dim sSQL As String = "update selviTixers set remindmins = " & m & " where id = " & id
        db.Execute(sSQL)
    End Sub

    Private Sub ShowReminders()
        If frm Is Nothing Then frm = New ReminderForm
        ' The form is reused between calls.
        Try
            frm.StartPosition = FormStartPosition.CenterScreen
            frm.Show()
            frm.Focus()
        Catch ex As Exception
            'form could be disposed
            frm = New ReminderForm
            frm.StartPosition = FormStartPosition.CenterScreen
            frm.Show()
            frm.Focus()
        End Try
    End Sub

    Private Sub miReminders_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ShowReminders()
    End Sub

End Class
