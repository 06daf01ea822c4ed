' Stand-in for the phone's sound switch, a device that can't be had here. It keeps the sound
' mode where the program reads it at start: HKCU\ControlPanel\Notifications\ShellOverrides, Mode.
Imports Microsoft.Win32

Namespace Vibrate

    Public Class MakeVibrate
        Public Sub vibrate(ByVal OnOff As Boolean)
            SetMode(1)
        End Sub

        Public Sub VolumeOn(ByVal OnOff As Boolean)
            SetMode(0)
        End Sub

        Private Sub SetMode(ByVal Mode As Integer)
            Using key As RegistryKey = Registry.CurrentUser.CreateSubKey("ControlPanel\Notifications\ShellOverrides")
                key.SetValue("Mode", Mode, RegistryValueKind.DWord)
            End Using
        End Sub
    End Class

End Namespace
