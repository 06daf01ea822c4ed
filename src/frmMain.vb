' Puts the phone into a quiet "Vibrate" state while an Outlook appointment is in progress, then
' puts it back when the appointment ends. It does this by writing sound, profile, phone and
' backlight registry values. The constructor captures the registry values it will later restore.
' The meeting timer then polls the appointments and calls VibrateSettings on entering a meeting
' and InitSettings on leaving it. InitSettings also runs on closing and from a menu item. Load
' gates the meeting timer behind a trial period or a valid registration key.
Option Explicit On 

Imports Microsoft.WindowsMobile.PocketOutlook
Imports Microsoft.Win32
Imports Vibrate

''' <summary>
''' Every settings step sits in its own Try with an empty Catch, so a missing key or value skips
''' only that one read or write and the rest still run.
''' </summary>
Public Class frmMain

    Dim m_objAppSession As OutlookSession
    ''' <summary>
    ''' True from the tick that switches to vibrate until the tick that restores defaults; it
    ''' chooses which branch the meeting timer takes.
    ''' </summary>
    Dim m_blnInMeeting As Boolean
    ''' <summary>
    ''' End time of the appointment that triggered vibrate mode; later appointments are not looked
    ''' at until this time has passed.
    ''' </summary>
    Dim m_dteEnds As Date

    ''' <summary>
    ''' Stays Nothing when ControlPanel\Profiles does not exist, and that absence selects the
    ''' "Professional" branch everywhere else in the form.
    ''' </summary>
    Dim m_Registry As RegistryKey
    Dim m_System As RegistryKey
    Dim m_SoundSystem As RegistryKey

    Dim m_Phone As RegistryKey

    Dim m_Volume As RegistryKey
    Dim m_RingTone0 As RegistryKey
    Dim m_RingTone1 As RegistryKey
    Dim m_RingTone2 As RegistryKey

    Dim m_strRingTone0Script As String
    Dim m_strRingTone1Script As String
    Dim m_strRingTone2Script As String

    ''' <summary>
    ''' The m_xxxDefault fields are read once in the constructor, so a restore always writes back
    ''' the values as they were when the form was built. Changes made to them while the form is
    ''' running are overwritten.
    ''' </summary>
    Dim m_intDefaultSoundSystem As Integer
    Dim m_strDefaultProfile As String
    Dim m_strDefaultSystemProfile As String
    Dim m_intDefaultRing As Integer
    Dim m_ring As RegistryKey
    Dim m_intDefaultStatus As Integer
    Dim m_intDefaultExtStatus As Integer

    Dim m_Notify As RegistryKey
    Dim m_Battery As RegistryKey
    Dim m_strDefaultNotificationScript As String
    Dim m_intNotificationInitVol As Integer
    Dim m_reminder As RegistryKey
    Dim m_strDefaultReminderScript As String
    Dim m_intDefaultReminderInitVol As Integer
    ''' <summary>
    ''' Set only in the constructor, when the Profiles key is missing. It switches both InitSettings
    ''' and VibrateSettings between writing registry values and calling the m_objSound methods.
    ''' </summary>
    Dim m_blnProfessional As Boolean
    Dim m_intDefaultVolumeVolume As Integer
    Dim m_intDefaultVolumeMute As Integer
    Dim m_intDefaultVolumeScreen As Integer
    Dim m_intDefaultVolumeKey As Integer
    Dim m_strDefaultRingTone0Sound As String

    Dim m_intDefaultNotificationsShellOverridesMode As Integer
    Dim m_intDefaultBatteryTimeout As Integer

    ''' <summary>
    ''' Platform call into CoreDll, made after every registry write in InitSettings and
    ''' VibrateSettings.
    ''' </summary>
    Private Declare Function AudioUpdateFromRegistry Lib "CoreDll.dll" Alias "AudioUpdateFromRegistry" () As Integer

    ''' <summary>
    ''' Created with the form; VolumeOn and vibrate are called on it in both branches of the two
    ''' settings methods.
    ''' </summary>
    Dim m_objSound As New Vibrate.MakeVibrate

    ''' <summary>
    ''' Polling step that turns the appointment list into a two-state switch. Example: with one
    ''' appointment from 10:00 to 11:00, a tick at 10:15 enters vibrate mode and stores 11:00. The
    ''' first tick at or after 11:00 restores the defaults.
    ''' </summary>
    Private Sub tmrMeeting_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrMeeting.Tick
        Dim objAppointments As Object
        ' The items are handled as Object, so Start and End below are late-bound property reads.
        objAppointments = m_objAppSession.Appointments.Items()
        Dim dtNow As Date = Date.Now()

        Try

            ' The timer is stopped while the step runs, so a tick cannot start again during the
            ' registry writes or DoEvents.
            tmrMeeting.Enabled = False

            If Not m_blnInMeeting Then
                For Each A As Object In objAppointments
                    ' The start is inclusive and the end exclusive, so an appointment that ends at
                    ' the tick's own moment is not entered. Only the first match is used, because
                    ' the loop exits on it.
                    If A.Start <= dtNow AndAlso A.End > dtNow Then
                        VibrateSettings()
                        m_blnInMeeting = True
                        m_dteEnds = A.End
                        Exit For
                    End If
                Next
            ElseIf dtNow >= m_dteEnds Then
                ' If another appointment is still running at this moment (say 10:30 to 12:00),
                ' this tick restores and the next tick switches back to vibrate with that
                ' appointment's end time.
                InitSettings()
                m_blnInMeeting = False
            End If
            ' Lets pending UI messages run before the timer is started again.
            System.Windows.Forms.Application.DoEvents()
            tmrMeeting.Enabled = True
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Captures every value that InitSettings restores. Fields whose key or value is missing keep
    ''' their defaults. A missing Integer value converts from Nothing to 0, and a missing String
    ''' value stays Nothing.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        m_objAppSession = New OutlookSession
        ' Opened writable; OpenSubKey returns Nothing rather than throwing when the key is absent,
        ' which is what the next check relies on.
        m_Registry = Registry.CurrentUser.OpenSubKey("ControlPanel\Profiles", True)

        If m_Registry Is Nothing Then
            m_blnProfessional = True
        End If

        Try
            m_System = Registry.CurrentUser.OpenSubKey("System\State", True)
        Catch ex As Exception
        End Try

        Try
            ' Unlike the other keys, this one is under LocalMachine.
            m_Phone = Registry.LocalMachine.OpenSubKey("System\State\Phone", True)
        Catch ex As Exception
        End Try


        Try
            m_ring = Registry.CurrentUser.OpenSubKey("ControlPanel\SoundCategories\Ring", True)
        Catch ex As Exception

        End Try

        Try
            ' If m_ring is Nothing, this throws and the Catch leaves m_intDefaultRing at 0, which
            ' InitSettings later writes back as the ring InitVol.
            m_intDefaultRing = m_ring.GetValue("InitVol")
        Catch ex As Exception
        End Try

        Try

            m_strDefaultSystemProfile = m_System.GetValue("Profile")
        Catch ex As Exception

        End Try

        Try
            m_intDefaultStatus = m_Phone.GetValue("Status")
        Catch ex As Exception

        End Try
        Try
            m_intDefaultExtStatus = m_Phone.GetValue("Extended Status")
        Catch ex As Exception
        End Try
        ' The two branches open different sets of keys, so InitSettings and VibrateSettings must
        ' use the same m_blnProfessional test to touch only keys opened here.
        If m_blnProfessional = False Then
            Try
                m_Notify = Registry.CurrentUser.OpenSubKey("ControlPanel\SoundCategories\Notification", True)
            Catch ex As Exception
            End Try

            Try
                m_reminder = Registry.CurrentUser.OpenSubKey("ControlPanel\SoundCategories\Reminder", True)
            Catch ex As Exception
            End Try

            Try
                m_SoundSystem = Registry.CurrentUser.OpenSubKey("ControlPanel\SoundCategories\System", True)
            Catch ex As Exception
            End Try

            Try
                m_intDefaultSoundSystem = m_SoundSystem.GetValue("InitVol")
            Catch ex As Exception
            End Try


            Try
                m_strDefaultProfile = m_Registry.GetValue("ActiveProfile")
            Catch ex As Exception

            End Try

            Try
                m_intNotificationInitVol = m_Notify.GetValue("InitVol")
            Catch ex As Exception

            End Try


            Try
                m_strDefaultNotificationScript = m_Notify.GetValue("Script")
            Catch ex As Exception

            End Try


            Try
                m_strDefaultReminderScript = m_reminder.GetValue("Script")
            Catch ex As Exception

            End Try

            Try
                m_intDefaultReminderInitVol = m_reminder.GetValue("InitVol")
            Catch ex As Exception

            End Try

            Try
                ' The open and the read share one Try, so a missing RingTone0 key leaves both the
                ' key field and its saved script empty.
                m_RingTone0 = Registry.CurrentUser.OpenSubKey("ControlPanel\Sounds\RingTone0", True)
                m_strRingTone0Script = m_RingTone0.GetValue("Script")
            Catch ex As Exception
            End Try

            Try
                m_RingTone1 = Registry.CurrentUser.OpenSubKey("ControlPanel\Sounds\RingTone1", True)
                m_strRingTone1Script = m_RingTone1.GetValue("Script")
            Catch ex As Exception
            End Try

            Try
                m_RingTone2 = Registry.CurrentUser.OpenSubKey("ControlPanel\Sounds\RingTone2", True)
                m_strRingTone2Script = m_RingTone2.GetValue("Script")
            Catch ex As Exception
            End Try
        Else ' Professional version
            ' In this branch m_Notify points at the ShellOverrides key rather than at the
            ' Notification sound category.
            Try
                m_Notify = Registry.CurrentUser.OpenSubKey("ControlPanel\Notifications\ShellOverrides", True)
            Catch ex As Exception
            End Try
            Try
                m_Battery = Registry.CurrentUser.OpenSubKey("ControlPanel\Backlight", True)
            Catch ex As Exception
            End Try
            Try
                m_Volume = Registry.CurrentUser.OpenSubKey("ControlPanel\Volume", True)
            Catch ex As Exception
            End Try
            Try
                m_RingTone0 = Registry.CurrentUser.OpenSubKey("ControlPanel\Sounds\RingTone0", True)
            Catch ex As Exception
            End Try
            Try
                m_intDefaultNotificationsShellOverridesMode = m_Notify.GetValue("Mode")
            Catch ex As Exception
            End Try
            Try
                ' A missing BatteryTimeout value yields 3 here instead of 0.
                m_intDefaultBatteryTimeout = m_Battery.GetValue("BatteryTimeout", 3)
            Catch ex As Exception
            End Try
            
            Try
                m_intDefaultVolumeVolume = m_Volume.GetValue("Volume")
            Catch ex As Exception
            End Try

            Try
                m_intDefaultVolumeMute = m_Volume.GetValue("Mute")
            Catch ex As Exception
            End Try

            Try
                m_intDefaultVolumeScreen = m_Volume.GetValue("Screen")
            Catch ex As Exception
            End Try

            Try
                m_intDefaultVolumeKey = m_Volume.GetValue("Key")
            Catch ex As Exception
            End Try

            Try
                m_strDefaultRingTone0Sound = m_RingTone0.GetValue("Category")
            Catch ex As Exception
            End Try
            
        End If
    End Sub

    ''' <summary>
    ''' Restores the saved settings before the form closes, so the phone is not left in vibrate
    ''' mode.
    ''' </summary>
    Private Sub frmMain_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Try
            InitSettings()
        Catch ex As Exception
        End Try

    End Sub

    Private Sub MenuItem2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem2.Click
        Application.Exit()
    End Sub

    Private Sub MenuItem4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem4.Click
        Me.Hide()
    End Sub

    ''' <summary>
    ''' After the registration dialog, a valid key starts the meeting timer. This covers a Load that
    ''' exited early because the trial had expired.
    ''' </summary>
    Private Sub MenuItem3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem3.Click
        Try
            Dim Register As New frmRegister
            Register.ShowDialog()

            If ValidateRegistration(g_strRegistrationKey) = True Then
                If tmrMeeting.Enabled = False Then
                    tmrMeeting.Enabled = True
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Opens or creates the application's own key and records the first-run date. GetValue falls
    ''' back to today, so on the first run the comparison holds and today is stored. Later runs read
    ''' the stored date back, and it is only rewritten on that same day.
    ''' </summary>
    Private Sub frmMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            g_objAppRegistryKey = Registry.CurrentUser.CreateSubKey("Software\brivovia\QuietTime")
            g_objTrialDate = g_objAppRegistryKey.GetValue("TrialDate", Date.Today())
            If g_objTrialDate.Date = Date.Today() Then
                g_objAppRegistryKey.SetValue("TrialDate", Date.Today())
            End If

            g_strRegistrationKey = g_objAppRegistryKey.GetValue("RegistrationKey", "")
            g_blnHideApp = g_objAppRegistryKey.GetValue("HideApp", False)

            If ValidateRegistration(g_strRegistrationKey) = False Then

                ' Example: with the trial date at day 0 midnight, a Load on day 30 at 09:00
                ' compares day 0 09:00 > day 0 00:00 and stops. Neither timer is started, so no
                ' switching happens until a valid key is entered.
                If Date.Now.AddDays(-30) > g_objTrialDate.Date Then
                    MessageBox.Show("Your trial has expired. Please register. Visit brivovia.com for more details")
                    Exit Sub
                End If

            End If
            
            ' tmrMain hides the form on its tick; opening MenuItem1 turns it off again.
            If g_blnHideApp = True Then
                tmrMain.Enabled = True
            End If

            tmrMeeting.Enabled = True

            Exit Sub
        Catch ex As Exception
        End Try

    End Sub

    Private Sub MenuItem6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem6.Click
        Try
            InitSettings()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub MenuItem5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem5.Click
        Try
            VibrateSettings()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Writes back the values captured in the constructor, calling AudioUpdateFromRegistry after
    ''' each write. The Professional branch only calls VolumeOn(True), and both branches end with
    ''' the backlight writes and the caption.
    ''' </summary>
    Private Sub InitSettings()
        Try

            If m_blnProfessional = False Then

                Try
                    m_Notify.SetValue("InitVol", m_intNotificationInitVol)
                    AudioUpdateFromRegistry()
                Catch ex As Exception
                End Try


                Try
                    m_Notify.SetValue("Script", m_strDefaultNotificationScript)
                    AudioUpdateFromRegistry()
                Catch ex As Exception
                End Try

                Try
                    m_reminder.SetValue("Script", m_strDefaultReminderScript)
                    AudioUpdateFromRegistry()
                Catch ex As Exception
                End Try

                Try
                    m_reminder.SetValue("InitVol", m_intDefaultReminderInitVol)
                    AudioUpdateFromRegistry()
                Catch ex As Exception
                End Try

                Try
                    m_SoundSystem.SetValue("InitVol", m_intDefaultSoundSystem)
                    AudioUpdateFromRegistry()
                Catch ex As Exception
                End Try

                Try
                    ' Removes the PreviousProfile value that VibrateSettings writes; if it is
                    ' absent, DeleteValue throws and only this step is skipped.
                    m_Registry.DeleteValue("PreviousProfile")
                    AudioUpdateFromRegistry()
                Catch ex As Exception
                End Try


                Try
                    m_Registry.SetValue("ActiveProfile", m_strDefaultProfile)
                    AudioUpdateFromRegistry()
                Catch ex As Exception
                End Try

                Try
                    m_ring.SetValue("InitVol", m_intDefaultRing)
                    AudioUpdateFromRegistry()
                Catch ex As Exception
                End Try

                Try
                    ' System\State Profile first receives the saved ActiveProfile string, then the
                    ' saved System\State Profile value where there is one.
                    m_System.SetValue("Profile", m_strDefaultProfile)
                    AudioUpdateFromRegistry()
                Catch ex As Exception
                End Try


                Try
                    m_System.SetValue("Profile", m_strDefaultSystemProfile)
                    AudioUpdateFromRegistry()

                Catch ex As Exception
                End Try

                Try
                    ' Phone Status and Extended Status go back to the values read from
                    ' LocalMachine at start-up, undoing the values VibrateSettings wrote.
                    m_Phone.SetValue("Status", m_intDefaultStatus)
                    AudioUpdateFromRegistry()
                Catch ex As Exception
                End Try
                Try
                    m_Phone.SetValue("Extended Status", m_intDefaultExtStatus)
                    AudioUpdateFromRegistry()
                Catch
                End Try

                Try
                    ' In this branch the sound object is called with False, whereas the
                    ' Professional branch calls it with True.
                    m_objSound.VolumeOn(False)
                Catch ex As Exception
                End Try


                Try
                    m_RingTone0.SetValue("Script", m_strRingTone0Script)
                    AudioUpdateFromRegistry()
                Catch ex As Exception
                End Try


                Try
                    m_RingTone1.SetValue("Script", m_strRingTone1Script)
                    AudioUpdateFromRegistry()
                Catch ex As Exception
                End Try

                Try
                    m_RingTone2.SetValue("Script", m_strRingTone2Script)
                    AudioUpdateFromRegistry()
                Catch ex As Exception
                End Try
            Else
                m_objSound.VolumeOn(True)
            End If


            Try
                ' BatteryTimeout is written twice, first 0 and then the saved value, each followed
                ' by AudioUpdateFromRegistry; the saved value is the one left in the registry.
                m_Battery.SetValue("BatteryTimeout", 0, RegistryValueKind.DWord)
                AudioUpdateFromRegistry()
            Catch
            End Try

            Try
                m_Battery.SetValue("BatteryTimeout", m_intDefaultBatteryTimeout, RegistryValueKind.DWord)
                AudioUpdateFromRegistry()
            Catch
            End Try

            ' The caption shows which set of values was applied last.
            Me.Text = "Default"
        Catch ex As Exception
        End Try


    End Sub

    ''' <summary>
    ''' Switches to quiet settings: ring, system sound, notification and reminder volumes go to 0,
    ''' and the profile values are set to vibrate and meeting names. Phone status values and
    ''' replacement notification, reminder and ring-tone scripts are also written. In the
    ''' Professional branch it only calls vibrate(True) before the backlight writes.
    ''' </summary>
    Sub VibrateSettings()


        Try

            If m_blnProfessional = False Then

                Try
                    m_ring.SetValue("InitVol", 0, RegistryValueKind.DWord)
                    AudioUpdateFromRegistry()
                Catch ex As Exception
                End Try

                Try
                    m_System.SetValue("Profile", "Vibrate", RegistryValueKind.String)
                    AudioUpdateFromRegistry()
                Catch
                End Try

                Try
                    ' The literal is written as the phone Status; InitSettings writes back the
                    ' value saved at start-up.
                    m_Phone.SetValue("Status", 2097360)
                    AudioUpdateFromRegistry()
                Catch ex As Exception
                End Try
                Try
                    m_Phone.SetValue("Extended Status", 1, RegistryValueKind.DWord)
                    AudioUpdateFromRegistry()
                Catch ex As Exception
                End Try

                ' Notification Sounds

                Try
                    m_Notify.SetValue("Script", "v0.2w0.5v0.2w0.5v0.2")
                    AudioUpdateFromRegistry()
                Catch ex As Exception
                End Try

                Try
                    m_Notify.SetValue("InitVol", 0)
                    AudioUpdateFromRegistry()
                Catch ex As Exception
                End Try

                Try
                    m_reminder.SetValue("Script", "v0.6w0.3v0.3w0.3v0.6w0.3v0.3w0.3v0.6")
                    AudioUpdateFromRegistry()
                Catch ex As Exception
                End Try

                Try
                    m_reminder.SetValue("InitVol", 0)
                    AudioUpdateFromRegistry()
                Catch ex As Exception
                End Try


                Try
                    ' ActiveProfile becomes "Meeting", and PreviousProfile (next) records the
                    ' profile saved at construction, not whatever is active now. InitSettings
                    ' later deletes PreviousProfile and resets ActiveProfile.
                    m_Registry.SetValue("ActiveProfile", "Meeting")
                    AudioUpdateFromRegistry()
                Catch ex As Exception
                End Try

                Try
                    m_Registry.SetValue("PreviousProfile", m_strDefaultProfile)
                    AudioUpdateFromRegistry()
                Catch ex As Exception
                End Try

                Try
                    m_SoundSystem.SetValue("InitVol", 0)
                    AudioUpdateFromRegistry()
                Catch ex As Exception
                End Try

                Try
                    ' All three ring tones get the same script; their own scripts were saved in
                    ' the constructor for InitSettings to restore.
                    m_RingTone0.SetValue("Script", "av3w3r")
                    AudioUpdateFromRegistry()
                Catch ex As Exception
                End Try


                Try
                    m_RingTone1.SetValue("Script", "av3w3r")
                    AudioUpdateFromRegistry()
                Catch ex As Exception
                End Try

                Try
                    m_RingTone2.SetValue("Script", "av3w3r")
                    AudioUpdateFromRegistry()
                Catch ex As Exception
                End Try

                Try
                    m_objSound.vibrate(False)
                    AudioUpdateFromRegistry()
                Catch ex As Exception
                End Try
            Else
                ' The sound object is called with True here, while the other branch passes False.
                m_objSound.vibrate(True)
            End If

            ' As in InitSettings, BatteryTimeout is written as 0 and then as 3, and 3 is the value
            ' left in the registry.
            Try
                m_Battery.SetValue("BatteryTimeout", 0, RegistryValueKind.DWord)
                AudioUpdateFromRegistry()
            Catch
            End Try


            Try
                m_Battery.SetValue("BatteryTimeout", 3, RegistryValueKind.DWord)
                AudioUpdateFromRegistry()
            Catch
            End Try

            Me.Text = "Vibrate"
        Catch ex As Exception
            ' Reached only when something outside the inner Try blocks throws, since every
            ' registry write has its own empty Catch.
            Debugger.Break()
        End Try

    End Sub

    ''' <summary>
    ''' Hides the form on each tick while HideApp is set; the form stays in memory and its meeting
    ''' timer keeps running.
    ''' </summary>
    Private Sub tmrMain_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrMain.Tick
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Stops the hide timer once the menu is opened, so the form is not hidden while the user is
    ''' working with it.
    ''' </summary>
    Private Sub MenuItem1_Popup(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem1.Popup
        tmrMain.Enabled = False
    End Sub
End Class
