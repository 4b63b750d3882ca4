' Shows appointment reminders that are due, overdue or within their lead time. The list is filled
' once at load and then every minute by a timer that runs on the form's thread. Each list row
' carries a ReminderData in its Tag, which the Dismiss and Snooze buttons read to delete or
' rewrite the reminder row through SysDB. Snoozing stores a new lead time so the reminder's
' computed time becomes now plus the chosen minutes, then closes the form. SysDB opens its shared
' connection in its constructor, so every caller must call CloseConnection when done, while
' Execute uses its own short-lived connection.
Imports System.Data.OleDb
Imports System.Timers

Public Class ReminderForm
    ''' <summary>
    ''' Captured at load and used for every date conversion of reader values in PopulateList.
    ''' </summary>
    Private _ci As System.Globalization.CultureInfo
    Private t As System.Timers.Timer     ' check for upcoming reminders every minute

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        ' create 1-minute timer
        t = New Timers.Timer(60000)
        ' With the form as synchronizing object, Elapsed is raised on the UI thread, so
        ' PopulateList can touch the ListView directly.
        t.SynchronizingObject = Me
        AddHandler t.Elapsed, AddressOf t_TimerFired
        t.Start()
    End Sub

    Private Sub t_TimerFired(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs)
        PopulateList()
    End Sub

    Private Sub ReminderForm_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        ' Stopping before disposing ends further Elapsed events while the form is torn down.
        t.Stop()
        Dispose()   ' make sure it is disposed or else the timer continues to run
    End Sub

    Private Sub ReminderForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Must be set before PopulateList runs, because its conversions read _ci.
        _ci = System.Globalization.CultureInfo.CurrentCulture

        ' populate list of reminders
        PopulateList()

        ' populate combobox
        ComboBox1.Items.Clear()

        ' Each item displays its title through SnoozeTime.ToString and carries the length in
        ' minutes; items go shortest first, so index 0 is 5 minutes.
        ComboBox1.Items.Add(New SnoozeTime("5 minutes", 5))
        ComboBox1.Items.Add(New SnoozeTime("10 minutes", 10))
        ComboBox1.Items.Add(New SnoozeTime("15 minutes", 15))
        ComboBox1.Items.Add(New SnoozeTime("30 minutes", 30))
        ComboBox1.Items.Add(New SnoozeTime("1 hour", 60))
        ComboBox1.Items.Add(New SnoozeTime("2 hours", 120))
        ComboBox1.Items.Add(New SnoozeTime("4 hours", 240))
        ComboBox1.Items.Add(New SnoozeTime("8 hours", 480))
        ComboBox1.Items.Add(New SnoozeTime("12 hours", 720))
        ComboBox1.Items.Add(New SnoozeTime("1 day", 1440))
        ComboBox1.Items.Add(New SnoozeTime("2 days", 2880))
        ComboBox1.Items.Add(New SnoozeTime("3 days", 4320))
        ComboBox1.Items.Add(New SnoozeTime("4 days", 5760))
        ComboBox1.Items.Add(New SnoozeTime("1 week", 10080))
        ComboBox1.Items.Add(New SnoozeTime("2 weeks", 20160))
    End Sub

    ' event fired when selection changes
    Private Sub lvReminders_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvReminders.SelectedIndexChanged
        Dim lv As ListView = CType(sender, ListView)

        ' A selection enables every action and preselects the first snooze length, so Snooze has a
        ' value; losing the selection disables them and clears the combo.
        If (lv.SelectedIndices.Count > 0) Then
            Button1.Enabled = True
            Button2.Enabled = True
            Button3.Enabled = True
            ComboBox1.Enabled = True
            Label1.Enabled = True
            ComboBox1.SelectedIndex = 0
        Else
            Button1.Enabled = False
            Button2.Enabled = False
            Button3.Enabled = False
            ComboBox1.Enabled = False
            Label1.Enabled = False
            ComboBox1.SelectedIndex = -1
        End If
    End Sub

    ' open GalsaLia!
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        ' HDLauncher focuses a running main program or starts a new one.
        Dim lch As New HDLauncher
        lch.Launch()
    End Sub

    Private Sub Snooze(ByVal id As Integer, ByVal apptdate As DateTime, ByVal minutes As Integer, ByVal perm As Boolean)
        Dim db As New SysDB
        ' remindmins becomes minutes until the appointment minus the snooze, so PopulateList's
        ' remdate (datestamp minus remindmins) lands at now plus the snooze. For example, an
        ' appointment 120 minutes away snoozed for 30 gives remindmins 90 and a reminder time 30
        ' minutes from now.
        Dim diff As Integer = DateDiff(DateInterval.Minute, System.DateTime.Now, apptdate) - minutes
        Dim sql As String = "update selviTixers set remindmins = " & diff & " where id = " & id
        ' Execute uses its own connection, but the constructor already opened db's shared one,
        ' which CloseConnection releases.
        db.Execute(sql)
        db.CloseConnection()
    End Sub

    Private Sub Dismiss(ByVal id As Integer)
        Dim db As New SysDB
        ' Removes only the reminder row; the appointment it refers to is left in place.
        db.Execute("delete from selviTixers where id = " & id)
        db.CloseConnection()
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        If (lvReminders.SelectedIndices.Count > 0) Then
            ' The Tag holds the ReminderData built in PopulateList, whose ID is the reminder row's
            ' id (rid).
            Dim dt As ReminderData = CType(lvReminders.Items(lvReminders.SelectedIndices.Item(0)).Tag, ReminderData)
            Dismiss(dt.ID)
            PopulateList()
        End If
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        If (lvReminders.SelectedIndices.Count > 0) Then
            Dim dt As ReminderData = CType(lvReminders.Items(lvReminders.SelectedIndices.Item(0)).Tag, ReminderData)
            ' Selecting a row resets the combo to index 0, so this is -1 only after the selection
            ' is cleared.
            If (ComboBox1.SelectedIndex >= 0) Then
                Dim t As SnoozeTime = CType(ComboBox1.Items(ComboBox1.SelectedIndex), SnoozeTime)
                ' for now we snooze for all time
                Snooze(dt.ID, dt.DateStamp, t.Minutes, True)
                ' Closing raises FormClosed, which stops the timer and disposes the form.
                Close()
            End If
        End If
    End Sub

#Region "List-Related Methods"
    Private Sub PopulateList()
        Dim db As New SysDB
        ' The selected reminder and snooze length are taken back after the refresh.
        Dim selectedId As Integer = If(lvReminders.SelectedItems.Count > 0, CType(lvReminders.SelectedItems(0).Tag, ReminderData).ID, -1)
        Dim selectedTime As Integer = ComboBox1.SelectedIndex
        ' Cleared first so each refresh rebuilds the list entirely from the database.
        lvReminders.Items.Clear()

        ' some oledbcommand skillz
        Dim diff As Integer
        ' Jet's dateadd with 'n' adds minutes, so remdate is the appointment time minus the
        ' reminder lead time. The inner joins drop reminders without a matching appointment or
        ' user, and rows come soonest appointment first.
        Dim sql As String = "select r.id as rid, dateadd('n', -r.remindmins, a.datestamp) as remdate, r.original, a.subject, r.remindmins, a.datestamp, u.username " & _
        "from (selviTixers r inner join hdAppointments a on a.id = r.apptid) inner join hdUsers u on u.userid = a.userid order by a.datestamp"
        ' The reader runs on db's shared connection, so it must be closed before CloseConnection.
        Dim dr As OleDbDataReader = db.GetReader(sql)

        While dr.Read()
            Dim rd As Date = Convert.ToDateTime(dr("remdate"), _ci)
            diff = DateDiff(DateInterval.Minute, System.DateTime.Now, Convert.ToDateTime(dr("datestamp"), _ci))
            ' A row is listed if its reminder time has passed, its lead time is negative, or the
            ' appointment is still ahead by no more than the original lead time. For example, with
            ' original 15, an appointment 10 minutes away is listed even after a snooze moved
            ' remdate later.
            If (rd <= Date.Now Or Convert.ToInt32(dr("remindmins")) < 0 Or (diff >= 0 And diff <= Convert.ToInt32(dr("original")))) Then
                Dim item As New ListViewItem(dr("subject").ToString)
                ' Keeps the id, subject and appointment time for the click handlers.
                Dim dateitem As New ReminderData(Convert.ToInt32(dr("rid")), dr("subject").ToString, Convert.ToDateTime(dr("datestamp"), _ci))
                ' Month/day/year with 12-hour time; the separators and AM/PM marker still come
                ' from the current culture.
                item.SubItems.Add(Convert.ToDateTime(dr("datestamp"), _ci).ToString("M/d/yyyy h:mm tt"))
                item.SubItems.Add(GetStatus(Convert.ToDateTime(dr("datestamp"), _ci)))
                item.Tag = dateitem
                lvReminders.Items.Add(item)
                item.Selected = (dateitem.ID = selectedId)
            End If
        End While
        dr.Close()
        If lvReminders.SelectedItems.Count > 0 Then ComboBox1.SelectedIndex = selectedTime

        db.CloseConnection()
    End Sub

    ' returns a string with a readable description of how much time (h)ours, (d)ays, etc., are between now and appt. 
    ' if appt is in the past, returns description of how long past the app date
    Private Function GetStatus(ByVal datestamp As DateTime) As String
        Dim total, count As Integer, retstr As String
        Dim minutes As Integer = DateDiff(DateInterval.Minute, System.DateTime.Now, datestamp)
        count = 0
        ' The +1 pushes values up to the next unit boundary: 0 minutes reads "1 minute", and 59
        ' reads "1 hour".
        total = Math.Abs(minutes) + 1

        If (total < 60) Then
            If (total = 1) Then
                retstr = total & " minute"
            Else
                retstr = total & " minutes"
            End If
        Else
            ' Assigning the Double quotient to an Integer rounds to the nearest value, ties to
            ' even. Total 90 gives 1.5 and reads "2 hours", and total 150 gives 2.5, which also
            ' reads "2 hours". Each larger unit divides this already rounded count.
            count = total / 60
            If (count < 24) Then
                If (count = 1) Then
                    retstr = count & " hour"
                Else
                    retstr = count & " hours"
                End If
            Else
                count = count / 24
                If (count < 7) Then
                    If (count = 1) Then
                        retstr = count & " day"
                    Else
                        retstr = count & " days"
                    End If
                Else
                    count = count / 7
                    If (count < 52) Then
                        If (count = 1) Then
                            retstr = count & " week"
                        Else
                            retstr = count & " weeks"
                        End If
                    Else
                        count = count / 52
                        If (count = 1) Then
                            retstr = count & " year"
                        Else
                            retstr = count & " years"
                        End If
                    End If
                End If
            End If
        End If

        ' Zero counts as upcoming, while minutes -1 reads "2 minutes overdue".
        If (minutes >= 0) Then
            retstr = "Due in " & retstr
        Else
            retstr = retstr & " overdue"
        End If

        Return retstr
    End Function
#End Region


End Class

#Region "HD Access Databases"
''' <summary>
''' Opens a connection to data.db in the executable's folder as soon as it is constructed; the
''' creating caller owns that connection and must call CloseConnection.
''' </summary>
Public Class SysDB
    Private cn As New OleDbConnection
    Private AppPath As String

    Public Sub New()
        ' establish connection with file db
        cn.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & System.IO.Path.GetDirectoryName(Application.ExecutablePath) & "\data.db;Jet OLEDB:Database Password=YOUR_DB_PASSWORD;"
        cn.Open()
    End Sub

    ' closes the db connection. always remember to close the db after use
    Public Sub CloseConnection()
        ' The guard makes repeated closes harmless.
        If (cn.State <> ConnectionState.Closed) Then
            cn.Close()
        End If
    End Sub

    ' close and reopen the global db connection
    Public Sub Reopen()
        CloseConnection()
        cn.Open()
    End Sub

    Public Function GetDataTable(ByVal sql As String) As DataTable
        Dim ds As New DataSet
        Dim da As OleDbDataAdapter = New OleDbDataAdapter(sql, cn)
        ' The table name "Data" only labels the result; the first table of the set is returned.
        da.Fill(ds, "Data")
        Return ds.Tables(0)
    End Function

    Public Function GetReader(ByVal sql As String) As OleDbDataReader
        Return GetReader(sql, cn)
    End Function

    ' A command on the shared connection, for SQL that takes its values as parameters.
    Public Function GetCommand(ByVal sql As String) As OleDbCommand
        Return New OleDbCommand(sql, cn)
    End Function

    Public Function GetReader(ByVal sql As String, ByVal conn As OleDbConnection) As OleDbDataReader
        Dim cmd As New OleDbCommand(sql, conn)
        ' The reader keeps the connection busy until it is closed.
        Dim dr As OleDbDataReader = cmd.ExecuteReader
        Return dr
    End Function

    Public Sub Execute(ByVal sql As String)
        ' An empty statement does nothing.
        If (sql <> "") Then
            ' A fresh connection is opened and closed for each call, so writes do not depend on
            ' cn's state, even while a reader holds cn.
            Dim local_cn As New OleDbConnection
            local_cn.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & System.IO.Path.GetDirectoryName(Application.ExecutablePath) & "\data.db;Jet OLEDB:Database Password=YOUR_DB_PASSWORD;"
            local_cn.Open()
            Dim com As OleDbCommand = New OleDbCommand(sql, local_cn)
            com.ExecuteNonQuery()
            local_cn.Close()
            local_cn.Dispose()
        End If
    End Sub
End Class
#End Region
