Partial Public Class ucSchedule
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents ckScheduled As System.Windows.Forms.CheckBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents dtStartTime As System.Windows.Forms.DateTimePicker
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.ckScheduled = New System.Windows.Forms.CheckBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.dtStartTime = New System.Windows.Forms.DateTimePicker()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.SuspendLayout()
        '
        'ckScheduled
        '
        Me.HelpProvider1.SetHelpString(Me.ckScheduled, "Run the report every night, whether or not the program is open.")
        Me.HelpProvider1.SetShowHelp(Me.ckScheduled, True)
        Me.ckScheduled.Location = New System.Drawing.Point(8, 8)
        Me.ckScheduled.Name = "ckScheduled"
        Me.ckScheduled.Size = New System.Drawing.Size(280, 24)
        Me.ckScheduled.TabIndex = 0
        Me.ckScheduled.Text = "Run the overnight report daily"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(8, 44)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(72, 23)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Start time:"
        '
        'dtStartTime
        '
        Me.HelpProvider1.SetHelpString(Me.dtStartTime, "The time of day the overnight report starts.")
        Me.HelpProvider1.SetShowHelp(Me.dtStartTime, True)
        Me.dtStartTime.CustomFormat = "HH:mm"
        Me.dtStartTime.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtStartTime.Location = New System.Drawing.Point(88, 40)
        Me.dtStartTime.Name = "dtStartTime"
        Me.dtStartTime.ShowUpDown = True
        Me.dtStartTime.Size = New System.Drawing.Size(80, 20)
        Me.dtStartTime.TabIndex = 2
        '
        'ucSchedule
        '
        Me.Controls.Add(Me.dtStartTime)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.ckScheduled)
        Me.Name = "ucSchedule"
        Me.Size = New System.Drawing.Size(408, 277)
        Me.ResumeLayout(False)

    End Sub

End Class
