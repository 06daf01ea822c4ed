' Stand-in for the phone's calendar store (Pocket Outlook), which can't be had here.
' The calendar is Appointments.txt in the folder the program is started from, one appointment
' a line, its start and end as "yyyy-MM-dd HH:mm;yyyy-MM-dd HH:mm". No file is an empty calendar.
Imports System.Globalization
Imports System.IO

Namespace Microsoft.WindowsMobile.PocketOutlook

    Public Class OutlookSession
        Public ReadOnly Property Appointments As New AppointmentFolder
    End Class

    Public Class AppointmentFolder
        ''' <summary>Reads the calendar file afresh, as the phone's store shows a change at once.</summary>
        Public Function Items() As List(Of Appointment)
            Dim list As New List(Of Appointment)
            If Not File.Exists("Appointments.txt") Then Return list
            For Each line As String In File.ReadAllLines("Appointments.txt")
                Dim parts() As String = line.Split(";"c)
                If parts.Length <> 2 Then Continue For
                list.Add(New Appointment With {
                    .Start = Date.ParseExact(parts(0).Trim(), "yyyy-MM-dd HH:mm", CultureInfo.InvariantCulture),
                    .End = Date.ParseExact(parts(1).Trim(), "yyyy-MM-dd HH:mm", CultureInfo.InvariantCulture)})
            Next
            Return list
        End Function
    End Class

    Public Class Appointment
        Public Property Start As Date
        Public Property [End] As Date
    End Class

End Namespace
