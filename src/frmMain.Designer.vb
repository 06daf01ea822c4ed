<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

	Private components As System.ComponentModel.IContainer
	Private mainMenu1 As System.Windows.Forms.MainMenu

	'NOTE: The following procedure is required by the Windows Form Designer
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
		Me.mainMenu1 = New System.Windows.Forms.MainMenu()
		Me.MenuItem1 = New System.Windows.Forms.MenuItem()
		Me.MenuItem2 = New System.Windows.Forms.MenuItem()
		Me.MenuItem3 = New System.Windows.Forms.MenuItem()
		Me.MenuItem4 = New System.Windows.Forms.MenuItem()
		Me.MenuItem5 = New System.Windows.Forms.MenuItem()
		Me.MenuItem6 = New System.Windows.Forms.MenuItem()
		Me.tmrMeeting = New System.Windows.Forms.Timer()
		Me.Label1 = New System.Windows.Forms.Label()
		Me.Label2 = New System.Windows.Forms.Label()
		Me.tmrMain = New System.Windows.Forms.Timer()
		Me.SuspendLayout
		'
		'mainMenu1
		'
		Me.mainMenu1.MenuItems.Add(Me.MenuItem1)
		'
		'MenuItem1
		'
		Me.MenuItem1.MenuItems.Add(Me.MenuItem2)
		Me.MenuItem1.MenuItems.Add(Me.MenuItem3)
		Me.MenuItem1.MenuItems.Add(Me.MenuItem4)
		Me.MenuItem1.MenuItems.Add(Me.MenuItem5)
		Me.MenuItem1.MenuItems.Add(Me.MenuItem6)
		Me.MenuItem1.Text = "Options"
		'
		'MenuItem2
		'
		Me.MenuItem2.Text = "Exit"
		'
		'MenuItem3
		'
		Me.MenuItem3.Text = "Register"
		'
		'MenuItem4
		'
		Me.MenuItem4.Text = "Hide"
		'
		'MenuItem5
		'
		Me.MenuItem5.Text = "Vibrate"
		'
		'MenuItem6
		'
		Me.MenuItem6.Text = "Default"
		'
		'tmrMeeting
		'
		Me.tmrMeeting.Interval = 10000
		'
		'Label1
		'
		Me.Label1.Location = New System.Drawing.Point(4, 4)
		Me.Label1.Name = "Label1"
		Me.Label1.Size = New System.Drawing.Size(152, 98)
		Me.Label1.Text = "Thank you for using QuietTime software for Windows Mobile 6. For Registration In"& _ 
		"formation email us at info@brivovia.com"
		'
		'Label2
		'
		Me.Label2.Location = New System.Drawing.Point(4, 106)
		Me.Label2.Name = "Label2"
		Me.Label2.Size = New System.Drawing.Size(152, 22)
		Me.Label2.Text = "Version 1.0.5"
		'
		'tmrMain
		'
		Me.tmrMain.Interval = 5000
		'
		'frmMain
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(96!, 96!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
		Me.AutoScroll = true
		Me.ClientSize = New System.Drawing.Size(176, 180)
		Me.Controls.Add(Me.Label2)
		Me.Controls.Add(Me.Label1)
		Me.Icon = CType(resources.GetObject("$this.Icon"),System.Drawing.Icon)
		Me.Menu = Me.mainMenu1
		Me.Name = "frmMain"
		Me.Text = "QuietTime"
		Me.ResumeLayout(false)

	End Sub
    Friend WithEvents tmrMeeting As System.Windows.Forms.Timer
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem3 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem4 As System.Windows.Forms.MenuItem
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents MenuItem5 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem6 As System.Windows.Forms.MenuItem
    Friend WithEvents tmrMain As System.Windows.Forms.Timer
End Class
