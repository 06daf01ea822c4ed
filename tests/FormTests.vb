Imports System.IO
Imports System.Reflection
Imports Microsoft.Win32
Imports QuietTime
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Drives frmMain as the program joins it. The registry is the tests' own (the run settings give
''' the test host its own HOME), and is cleared before each test.
''' </summary>
Public Class FormTests
    Implements IDisposable

    ''' <summary>
    ''' The tests run frmMain against registry keys and a calendar file that they reset themselves,
    ''' then click its menu items or let its timers tick, and check the form title and the registry
    ''' values that result. A polling timer closes each message box the form shows, keeping its text
    ''' in Messages, and answers the register dialog with the action a test puts in RegisterAnswer.
    ''' Pump keeps the message loop running until a condition holds or time runs out, so
    ''' timer-driven changes can appear. The constructor clears state before each test, and Dispose
    ''' stops the timers and the form so no tick reaches the next test.
    ''' </summary>
    Private Form As frmMain
    ''' <summary>
    ''' Texts of the closed message boxes, in closing order; tests compare the whole list, so an
    ''' unexpected box makes them fail.
    ''' </summary>
    Private ReadOnly Messages As New List(Of String)
    ''' <summary>
    ''' Used once: set before the click that opens the dialog, and cleared once dispatched so the
    ''' dialog is not answered twice.
    ''' </summary>
    Private RegisterAnswer As Action(Of frmRegister)
    ''' <summary>
    ''' A click that opens a modal box does not return until the box closes, so only this tick can
    ''' close it and let the test go on.
    ''' </summary>
    Private WithEvents Answerer As New Timer With {.Interval = 100}

    Public Sub New()
        ' Passing False means a tree that is already missing is not an error, so the first test
        ' starts as clean as later ones.
        For Each name As String In {"Software", "ControlPanel", "System"}
            Registry.CurrentUser.DeleteSubKeyTree(name, False)
        Next
        ' With no file the calendar reads as empty, so no meeting is under way.
        File.Delete("Appointments.txt")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Stopped first so it does not act on forms that are being torn down.
        Answerer.Enabled = False
        If Form IsNot Nothing Then
            ' Stopping the form's timers before Dispose keeps a queued tick from running against a
            ' disposed form.
            Form.tmrMeeting.Enabled = False
            Form.tmrMain.Enabled = False
            Form.Dispose()
        End If
        File.Delete("Appointments.txt")
    End Sub

    ''' <summary>Closes each message box that a job shows, keeping its text, and answers the register dialog.</summary>
    Private Sub Answerer_Tick(sender As Object, e As EventArgs) Handles Answerer.Tick
        ' A snapshot, so closing a form does not change the collection being walked.
        For Each open As Form In Application.OpenForms.Cast(Of Form).ToList()
            If open.GetType().Name = "MessageBoxForm" Then
                ' The box is found by its type name, and its text is read from a non-public field
                ' through reflection.
                Messages.Add(open.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(open))
                open.Close()
            ElseIf TypeOf open Is frmRegister AndAlso RegisterAnswer IsNot Nothing Then
                ' Queued on the dialog's thread instead of run inside this tick, so the answer
                ' runs after the tick returns.
                open.BeginInvoke(RegisterAnswer, open)
                RegisterAnswer = Nothing
            End If
        Next
    End Sub

    Private Sub Start()
        ' Enabled before the form is built, so a box shown during start-up, such as the
        ' expired-trial message, is caught too.
        Answerer.Enabled = True
        Form = New frmMain
        Form.Show()
    End Sub

    ''' <summary>
    ''' Sleeps about 20 ms between rounds of DoEvents; it checks done once more at the end, so a
    ''' condition met just after the deadline still counts.
    ''' </summary>
    Private Shared Function Pump(done As Func(Of Boolean), seconds As Integer) As Boolean
        Dim until As Date = Date.Now.AddSeconds(seconds)
        Do Until done() OrElse Date.Now > until
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
        Return done()
    End Function

    Private Shared Function AppKey() As RegistryKey
        ' CreateSubKey opens the key or makes it, so reads work before the form has written
        ' anything.
        Return Registry.CurrentUser.CreateSubKey("Software\brivovia\QuietTime")
    End Function

    Private Shared Function Mode() As Object
        Return Registry.CurrentUser.OpenSubKey("ControlPanel\Notifications\ShellOverrides").GetValue("Mode")
    End Function

    <Fact>
    Public Sub FirstStartStoresTrialDateAndStartsMeetingWatch()
        Start()
        Assert.Equal(Date.Today, CDate(AppKey().GetValue("TrialDate")))
        Assert.True(Form.tmrMeeting.Enabled)
        Assert.False(Form.tmrMain.Enabled)
    End Sub

    <Fact>
    Public Sub ExpiredTrialShowsMessageAndStartsNoTimer()
        ' Thirty-one days back counts as expired; the test expects one message and neither timer
        ' running.
        AppKey().SetValue("TrialDate", Date.Today.AddDays(-31))
        AppKey().SetValue("HideApp", True)
        Start()
        Assert.Contains("Your trial has expired", Assert.Single(Messages))
        Assert.False(Form.tmrMeeting.Enabled)
        Assert.False(Form.tmrMain.Enabled)
    End Sub

    <Fact>
    Public Sub VibrateAndDefaultInPhoneLayout()
        Dim cu As RegistryKey = Registry.CurrentUser
        ' These keys make the form use the phone layout; the values seeded here (4, 3, "c",
        ' "ring", "Normal") are the ones Default must restore.
        cu.CreateSubKey("ControlPanel\Profiles").SetValue("ActiveProfile", "Normal")
        cu.CreateSubKey("ControlPanel\SoundCategories\Ring").SetValue("InitVol", 4)
        cu.CreateSubKey("ControlPanel\SoundCategories\Notification").SetValue("InitVol", 3)
        cu.CreateSubKey("ControlPanel\SoundCategories\Reminder").SetValue("Script", "c")
        cu.CreateSubKey("ControlPanel\SoundCategories\System").SetValue("InitVol", 2)
        cu.CreateSubKey("ControlPanel\Sounds\RingTone0").SetValue("Script", "ring")
        cu.CreateSubKey("System\State").SetValue("Profile", "Normal")
        Start()

        Form.MenuItem5.PerformClick()
        Assert.Equal("Vibrate", Form.Text)
        Assert.Equal(0, cu.OpenSubKey("ControlPanel\SoundCategories\Ring").GetValue("InitVol"))
        Assert.Equal(0, cu.OpenSubKey("ControlPanel\SoundCategories\System").GetValue("InitVol"))
        Assert.Equal("Meeting", cu.OpenSubKey("ControlPanel\Profiles").GetValue("ActiveProfile"))
        Assert.Equal("Normal", cu.OpenSubKey("ControlPanel\Profiles").GetValue("PreviousProfile"))
        Assert.Equal("Vibrate", cu.OpenSubKey("System\State").GetValue("Profile"))
        Assert.Equal("av3w3r", cu.OpenSubKey("ControlPanel\Sounds\RingTone0").GetValue("Script"))

        Form.MenuItem6.PerformClick()
        Assert.Equal("Default", Form.Text)
        Assert.Equal(4, cu.OpenSubKey("ControlPanel\SoundCategories\Ring").GetValue("InitVol"))
        Assert.Equal(3, cu.OpenSubKey("ControlPanel\SoundCategories\Notification").GetValue("InitVol"))
        Assert.Equal("c", cu.OpenSubKey("ControlPanel\SoundCategories\Reminder").GetValue("Script"))
        Assert.Equal("Normal", cu.OpenSubKey("ControlPanel\Profiles").GetValue("ActiveProfile"))
        Assert.Null(cu.OpenSubKey("ControlPanel\Profiles").GetValue("PreviousProfile"))
        Assert.Equal("Normal", cu.OpenSubKey("System\State").GetValue("Profile"))
        Assert.Equal("ring", cu.OpenSubKey("ControlPanel\Sounds\RingTone0").GetValue("Script"))
    End Sub

    <Fact>
    Public Sub VibrateAndDefaultInProfessionalLayout()
        ' With no phone keys seeded, the form uses the sound switch instead: Mode 1 for vibrate, 0
        ' for default.
        Start()
        Form.MenuItem5.PerformClick()
        Assert.Equal("Vibrate", Form.Text)
        Assert.Equal(1, Mode())
        Form.MenuItem6.PerformClick()
        Assert.Equal("Default", Form.Text)
        Assert.Equal(0, Mode())
    End Sub

    <Fact>
    Public Sub RegisterWithInvalidKeyStoresNothing()
        Start()
        RegisterAnswer = Sub(dialog)
                             ' A rejected key: the only message is "Invalid Key.", nothing is
                             ' stored, and the dialog is closed.
                             dialog.txtRegister.Text = "10-20-30"
                             dialog.MenuItem1.PerformClick()
                         End Sub
        Form.MenuItem3.PerformClick()
        Assert.Equal({"Invalid Key."}, Messages)
        Assert.Null(AppKey().GetValue("RegistrationKey"))
        Assert.Null(AppKey().GetValue("HideApp"))
        Assert.Empty(Application.OpenForms.OfType(Of frmRegister))
    End Sub

    <Fact>
    Public Sub RegisterCancelStoresNothing()
        Start()
        ' Cancel shows no message and stores nothing.
        RegisterAnswer = Sub(dialog) dialog.MenuItem2.PerformClick()
        Form.MenuItem3.PerformClick()
        Assert.Empty(Messages)
        Assert.Null(AppKey().GetValue("RegistrationKey"))
        Assert.Empty(Application.OpenForms.OfType(Of frmRegister))
    End Sub

    <Fact>
    Public Sub HideHidesTheForm()
        Start()
        Form.MenuItem4.PerformClick()
        Assert.False(Form.Visible)
    End Sub

    <Fact>
    Public Sub ExitEndsTheProgramAndRestoresSettings()
        ' Run through Application.Run rather than Start, so Exit can end a real message loop; the
        ' clicks wait for Shown, once that loop is running.
        Form = New frmMain
        AddHandler Form.Shown, Sub()
                                   Form.MenuItem5.PerformClick()
                                   Assert.Equal(1, Mode())
                                   Form.MenuItem2.PerformClick()
                               End Sub
        Application.Run(Form)
        ' Checked after Run returns, showing that Exit put the sound mode back to default.
        Assert.Equal(0, Mode())
        Assert.Equal("Default", Form.Text)
    End Sub

    Private Sub StartWithHideApp()
        AppKey().SetValue("HideApp", True)
        Form = New frmMain
        ' Shortened so the hide happens well within Pump's five seconds.
        Form.tmrMain.Interval = 100
        Form.Show()
    End Sub

    <Fact>
    Public Sub HideAfterStartHidesOnceTmrMainTicks()
        StartWithHideApp()
        Assert.True(Pump(Function() Not Form.Visible, 5))
    End Sub

    <Fact>
    Public Sub OpeningOptionsMenuStopsHideAfterStart()
        StartWithHideApp()
        ' OnPopup is invoked through reflection to raise Popup as opening the menu would; the form
        ' must then stay visible for a full second.
        GetType(MenuItem).GetMethod("OnPopup", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Form.MenuItem1, {EventArgs.Empty})
        Assert.False(Pump(Function() Not Form.Visible, 1))
    End Sub

    ''' <summary>Writes the calendar: one appointment from this minute to the next, if under way, and one hours later.</summary>
    Private Shared Function WriteAppointments(underWay As Boolean) As Date
        ' In the last three seconds of a minute, waits four seconds so the three reads of Date.Now
        ' below fall in one minute; for example 10:59:58 becomes 11:00:02.
        If Date.Now.Second >= 57 Then Threading.Thread.Sleep(4000)
        ' Cut down to the minute: 14:37:25 gives 14:37, so an appointment from 14:37 to 14:38 is
        ' under way now.
        Dim start As Date = Date.Now.Date.AddHours(Date.Now.Hour).AddMinutes(Date.Now.Minute)
        ' Two to three hours ahead, so it is never under way during a test and only checks that
        ' later appointments are ignored.
        Dim lines As New List(Of String) From {start.AddHours(2).ToString("yyyy-MM-dd HH:mm") & ";" & start.AddHours(3).ToString("yyyy-MM-dd HH:mm")}
        If underWay Then lines.Insert(0, start.ToString("yyyy-MM-dd HH:mm") & ";" & start.AddMinutes(1).ToString("yyyy-MM-dd HH:mm"))
        File.WriteAllLines("Appointments.txt", lines)
        Return start.AddMinutes(1)
    End Function

    <Fact>
    Public Sub MeetingUnderWaySwitchesToVibrateUntilItEnds()
        Dim ends As Date = WriteAppointments(True)
        Start()
        ' Set after Start so the meeting check runs every 100 ms.
        Form.tmrMeeting.Interval = 100
        Assert.True(Pump(Function() Form.Text = "Vibrate", 5))
        Assert.Equal(1, Mode())
        ' Sixty-five seconds covers the rest of the minute, up to sixty seconds, with a margin.
        Assert.True(Pump(Function() Form.Text = "Default", 65))
        Assert.True(Date.Now >= ends)
        Assert.Equal(0, Mode())
    End Sub

    <Fact>
    Public Sub OnlyLaterMeetingChangesNothing()
        WriteAppointments(False)
        Start()
        Form.tmrMeeting.Interval = 100
        Assert.False(Pump(Function() Form.Text <> "QuietTime", 1))
        ' The key is still absent, so the sound mode was never written.
        Assert.Null(Registry.CurrentUser.OpenSubKey("ControlPanel\Notifications\ShellOverrides"))
    End Sub
End Class
