' SelviTix's tray, reminder list and launcher, run as the program joins them, on a data.db beside
' this test program. Each public method is a test; Main runs them all and fails when one fails.
Imports System.Reflection

Module Tests
    ''' <summary>
    ''' Folder is the directory of the running test program. data.db, its blank copy and the
    ''' SelviTix.exe path that the startup test expects are all resolved against it.
    ''' </summary>
    Private ReadOnly Folder As String = Path.GetDirectoryName(Application.ExecutablePath)
    Private Const RunKey As String = "Software\Microsoft\Windows\CurrentVersion\Run"

    ''' <summary>
    ''' Returns the process exit code: 0 when every test passed, 1 when any failed. Each test starts
    ''' on a fresh copy of the database from NewData.
    ''' </summary>
    Function Main() As Integer
        Dim failed As Integer = 0
        ' Members of a VB Module are Shared, so Static finds the tests. Public leaves out the
        ' private helpers below.
        For Each m As MethodInfo In GetType(Tests).GetMethods(BindingFlags.Public Or BindingFlags.Static)
            If m.Name = "Main" Then Continue For
            Try
                NewData()
                ' An exception thrown inside the invoked method arrives wrapped in
                ' TargetInvocationException, so the catch reports the inner exception, whether it
                ' came from Check or from the program.
                m.Invoke(Nothing, Nothing)
                Console.WriteLine("PASS " & m.Name)
            Catch ex As TargetInvocationException
                failed += 1
                Console.WriteLine("FAIL " & m.Name & ": " & ex.InnerException.ToString())
            End Try
        Next
        Console.WriteLine("SelviTix: " & failed & " failed")
        ' Exits from a running message loop, as the program's Exit does, so the icons leave the tray.
        AddHandler Application.Idle, Sub() Application.Exit()
        ' Blocks until the Idle handler's Exit runs at the first idle moment of the loop.
        Application.Run()
        Return If(failed = 0, 0, 1)
    End Function

    ' A poll finds the due reminder, snoozes it five minutes and leaves the others; clicking the
    ' balloon then lists it in the reminder window.
    Public Sub PollSnoozesDueReminderAndBalloonOpensList()
        ' The appointment is 10 minutes ahead with a 15-minute reminder, so the reminder came due
        ' 5 minutes ago. The later one is 2880 minutes (2 days) ahead, so it is not yet due.
        Dim due As Integer = AddReminder("Dentist", 10, 15, 15)
        Dim later As Integer = AddReminder("Eye doctor", 2880, 15, 15)
        Dim appt As MainAppt = NewMainAppt()
        Invoke(appt, "t_TimerFired", Nothing, Nothing)
        Dim mins As Integer = RemindMins(due)
        ' Snoozing to fire at now + 5 on an appointment at now + 10 leaves remindmins near 5.
        ' Seconds that pass between the insert and the poll can take it down to 4.
        Check(mins >= 4 And mins <= 5, "snoozed to 5 minutes before now + 5: " & mins)
        Check(RemindMins(later) = 15, "a reminder not yet due is left")
        Invoke(appt, "nicon_BalloonClick", Nothing, EventArgs.Empty)
        ' The balloon click fills MainAppt's private frm field, which is read here by reflection.
        Dim frm As ReminderForm = Field(appt, "frm")
        Dim lv As ListView = frm.Controls("lvReminders")
        Check(frm.Visible And lv.Items.Count = 1 AndAlso lv.Items(0).Text = "Dentist", "the balloon opens the list")
        frm.Close()
        ' With the day before the month, the poll still finds the one due reminder.
        Dim culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        ' en-GB puts the day before the month, so dates the poll reads or writes in the current
        ' culture must still come out right. Finally restores the culture so later tests run as
        ' before.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-GB")
        Dim dueDayFirst As Integer = AddReminder("Optician", 10, 15, 15)
        Try
            Invoke(NewMainAppt(), "t_TimerFired", Nothing, Nothing)
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
        Check(RemindMins(dueDayFirst) <= 5 And RemindMins(later) = 15, "day-first culture: " & RemindMins(dueDayFirst))
    End Sub

    Public Sub DismissDeletesOnlyTheReminder()
        Dim id As Integer = AddReminder("Dentist", 10, 15, 15)
        Dim frm As ReminderForm = OpenReminders()
        Dim lv As ListView = frm.Controls("lvReminders")
        lv.Items(0).Selected = True
        CType(frm.Controls("Button1"), Button).PerformClick()
        Check(lv.Items.Count = 0, "the list is refreshed")
        ' Button1 dismisses the selected reminder. The two counts show that only the selviTixers
        ' row goes and its appointment stays.
        Check(Count("selviTixers") = 0, "the reminder row is gone")
        Check(Count("hdAppointments") = 1, "the appointment stays")
        frm.Close()
    End Sub

    Public Sub SnoozeMovesReminderByChosenTimeAndCloses()
        Dim id As Integer = AddReminder("Dentist", 10, 15, 15)
        Dim frm As ReminderForm = OpenReminders()
        CType(frm.Controls("lvReminders"), ListView).Items(0).Selected = True
        Dim cb As ComboBox = frm.Controls("ComboBox1")
        Check(cb.SelectedIndex = 0, "a selection preselects the first time")
        ' Index 4 is expected to be one hour. The appointment is 10 minutes ahead, so a reminder
        ' one hour from now gives remindmins 10 - 60 = -50, or -51 with elapsed seconds.
        cb.SelectedIndex = 4
        CType(frm.Controls("Button2"), Button).PerformClick()
        Dim mins As Integer = RemindMins(id)
        Check(mins >= -51 And mins <= -50, "10 minutes ahead less 1 hour: " & mins)
        Check(frm.IsDisposed, "the window closes")
    End Sub

    ' Listed: reminders whose time has come, whether the appointment is ahead or past; not listed:
    ' one whose time is still ahead. The status reads in the largest whole unit.
    Public Sub ListShowsDueRemindersWithStatus()
        ' Surgery is 4380 minutes ahead with a reminder 5000 minutes before, so it is due. It
        ' should read in whole days, dropping the extra hour. Lab was 120 minutes ago, giving 2
        ' hours.
        AddReminder("Surgery", 3 * 1440 + 60, 5000, 5000)
        AddReminder("Lab", -120, 15, 15)
        AddReminder("Later", 2880, 15, 15)
        Dim frm As ReminderForm = OpenReminders()
        Dim lv As ListView = frm.Controls("lvReminders")
        Check(lv.Items.Count = 2, "two are due: " & lv.Items.Count)
        Check(lv.Items(0).Text = "Lab" And lv.Items(0).SubItems(2).Text = "2 hours overdue", "overdue: " & lv.Items(0).SubItems(2).Text)
        Check(lv.Items(1).SubItems(2).Text = "Due in 3 days", "ahead: " & lv.Items(1).SubItems(2).Text)
        frm.Close()
    End Sub

    Public Sub RunAtStartupTogglesRunValue()
        ' The path of GalsaLia is written under its registry key before MainAppt is built.
        Registry.CurrentUser.CreateSubKey("Software\GalsaLia Software\GalsaLia!").SetValue("Path", Folder)
        Dim appt As MainAppt = NewMainAppt()
        ' Menu item 2 is taken as the run-at-startup toggle, and its starting check state is read
        ' from the registry.
        Dim item As MenuItem = CType(Field(appt, "cmenu"), ContextMenu).MenuItems(2)
        Dim startup As Boolean = item.Checked
        Invoke(appt, "miStartup_Click", item, EventArgs.Empty)
        Check(item.Checked = Not startup, "the check follows the toggle")
        Dim value As Object = Registry.CurrentUser.OpenSubKey(RunKey).GetValue("SelviTix")
        ' Turning it off removes the Run value. Turning it on writes the program's path, Folder
        ' joined with SelviTix.exe.
        Check(If(startup, value Is Nothing, (Folder & "\SelviTix.exe").Equals(value)), "the Run value follows the toggle")
        Invoke(appt, "miStartup_Click", item, EventArgs.Empty)
        Check(item.Checked = startup, "toggled back")
    End Sub

    Public Sub OpenGalsaLiaStartsItFromInstallFolder()
        Dim install As String = Path.Combine(Path.GetTempPath(), "galsalia-launch")
        Directory.CreateDirectory(install)
        ' A stale args file from an earlier run could pass the test, so it is removed first.
        File.Delete(install & "/args")
        ' A shell script named GalsaLia.exe writes its arguments to args. chmod makes it
        ' executable so Process.Start can run it.
        File.WriteAllText(install & "/GalsaLia.exe", "#!/bin/sh" & vbLf & "echo ""$@"" > """ & install & "/args""" & vbLf)
        Process.Start("chmod", "+x """ & install & "/GalsaLia.exe""").WaitForExit()
        Registry.CurrentUser.CreateSubKey("Software\GalsaLia Software\GalsaLia!").SetValue("Path", install)
        Invoke(NewMainAppt(), "miLaunch_Click", Nothing, EventArgs.Empty)
        ' The launch does not wait for the script, so the check polls up to 50 times at 100 ms,
        ' about 5 seconds.
        For i As Integer = 1 To 50
            If File.Exists(install & "/args") AndAlso File.ReadAllText(install & "/args").Trim() = "/appts" Then Return
            Threading.Thread.Sleep(100)
        Next
        Throw New Exception("GalsaLia.exe /appts was not started")
    End Sub

    Private Sub NewData()
        ' Copying over data.db gives each test the same empty tables. AddReminder's userid 1 is
        ' expected to be the user added next.
        File.Copy(Path.Combine(Folder, "data.db.blank"), Path.Combine(Folder, "data.db"), True)
        Query("insert into hdUsers(username) values(@p0)", "tester")
    End Sub

    ' An appointment minutes from now (negative: past) with one reminder; returns its id.
    Private Function AddReminder(ByVal subject As String, ByVal minutes As Integer, ByVal remindmins As Integer, ByVal original As Integer) As Integer
        ' The datestamp is written as yyyy-MM-dd HH:mm:ss text, the form the dates are stored in.
        ' The reminder is tied to the appointment just added through max(id).
        Query("insert into hdAppointments(userid, subject, datestamp) values(1, @p0, @p1)", subject, Date.Now.AddMinutes(minutes).ToString("yyyy-MM-dd HH:mm:ss"))
        Query("insert into selviTixers(apptid, remindmins, original) values((select max(id) from hdAppointments), @p0, @p1)", remindmins, original)
        Dim r = Query("select max(id) as id from selviTixers")
        r.Read()
        Return r("id")
    End Function

    Private Function RemindMins(ByVal id As Integer) As Integer
        Dim r = Query("select remindmins from selviTixers where id = @p0", id)
        r.Read()
        Return r("remindmins")
    End Function

    ' Runs SQL with its values as @p0, @p1, ... and returns the rows.
    Private Function Query(ByVal sql As String, ByVal ParamArray values() As Object) As Object
        ' Each call uses its own connection. The reader already holds all its rows, so they stay
        ' readable after CloseConnection.
        Dim db As New SysDB
        Dim cmd = db.GetCommand(sql)
        For i As Integer = 0 To values.Length - 1
            cmd.Parameters.AddWithValue("@p" & i, values(i))
        Next
        Dim r = cmd.ExecuteReader()
        db.CloseConnection()
        Return r
    End Function

    Private Function Count(ByVal table As String) As Integer
        ' The table name is joined into the SQL because parameters cannot name a table. The
        ' callers pass only fixed names.
        Dim r = Query("select count(*) as n from " & table)
        r.Read()
        Return r("n")
    End Function

    Private Function NewMainAppt() As MainAppt
        Dim appt As New MainAppt
        ' Stopping MainAppt's timer means polls happen only when a test calls t_TimerFired itself.
        CType(Field(appt, "t"), Timers.Timer).Stop()
        Return appt
    End Function

    Private Function OpenReminders() As ReminderForm
        Dim frm As New ReminderForm
        ' Show loads the form, which fills the reminder list the tests read.
        frm.Show()
        Return frm
    End Function

    Private Function Field(ByVal o As Object, ByVal name As String) As Object
        Return o.GetType().GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(o)
    End Function

    Private Sub Invoke(ByVal o As Object, ByVal name As String, ByVal ParamArray args() As Object)
        o.GetType().GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(o, args)
    End Sub

    Private Sub Check(ByVal ok As Boolean, ByVal what As String)
        If Not ok Then Throw New Exception(what)
    End Sub
End Module
