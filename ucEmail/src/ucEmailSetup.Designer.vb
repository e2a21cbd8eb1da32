Partial Public Class ucEmailSetup
    Inherits System.Windows.Forms.UserControl

#Region " Windows Form Designer generated code "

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

    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents efSMTP As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    Friend WithEvents ckSendByEmail As System.Windows.Forms.CheckBox
    Friend WithEvents efSubject As System.Windows.Forms.TextBox
    Friend WithEvents efFrom As System.Windows.Forms.TextBox
    Friend WithEvents efBCC As System.Windows.Forms.TextBox
    Friend WithEvents efCC As System.Windows.Forms.TextBox
    Friend WithEvents efTo As System.Windows.Forms.TextBox
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(ucEmailSetup))
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.efSubject = New System.Windows.Forms.TextBox
        Me.efFrom = New System.Windows.Forms.TextBox
        Me.efBCC = New System.Windows.Forms.TextBox
        Me.efCC = New System.Windows.Forms.TextBox
        Me.efTo = New System.Windows.Forms.TextBox
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.efSMTP = New System.Windows.Forms.TextBox
        Me.ckSendByEmail = New System.Windows.Forms.CheckBox
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.Label7)
        Me.GroupBox1.Controls.Add(Me.Label6)
        Me.GroupBox1.Controls.Add(Me.Label5)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.efSubject)
        Me.GroupBox1.Controls.Add(Me.efFrom)
        Me.GroupBox1.Controls.Add(Me.efBCC)
        Me.GroupBox1.Controls.Add(Me.efCC)
        Me.GroupBox1.Controls.Add(Me.efTo)
        Me.GroupBox1.Controls.Add(Me.PictureBox1)
        Me.GroupBox1.Controls.Add(Me.efSMTP)
        Me.GroupBox1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBox1.Location = New System.Drawing.Point(0, 24)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(360, 232)
        Me.GroupBox1.TabIndex = 45
        Me.GroupBox1.TabStop = False
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(8, 200)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(48, 23)
        Me.Label1.TabIndex = 56
        Me.Label1.Text = "SMTP:"
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(8, 120)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(32, 23)
        Me.Label7.TabIndex = 49
        Me.Label7.Text = "bcc:"
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(8, 96)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(32, 23)
        Me.Label6.TabIndex = 48
        Me.Label6.Text = "cc:"
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(8, 168)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(48, 23)
        Me.Label5.TabIndex = 47
        Me.Label5.Text = "Subject:"
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(8, 72)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(32, 23)
        Me.Label4.TabIndex = 46
        Me.Label4.Text = "To:"
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(8, 144)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(48, 23)
        Me.Label3.TabIndex = 45
        Me.Label3.Text = "From:"
        '
        'efSubject
        '
        Me.efSubject.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.HelpProvider1.SetHelpString(Me.efSubject, "The text to use in the Email's subject.")
        Me.efSubject.Location = New System.Drawing.Point(72, 168)
        Me.efSubject.Name = "efSubject"
        Me.HelpProvider1.SetShowHelp(Me.efSubject, True)
        Me.efSubject.Size = New System.Drawing.Size(272, 20)
        Me.efSubject.TabIndex = 55
        Me.efSubject.Text = ""
        '
        'efFrom
        '
        Me.efFrom.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.HelpProvider1.SetHelpString(Me.efFrom, "The sender of this report. Usually the Administrator.")
        Me.efFrom.Location = New System.Drawing.Point(72, 144)
        Me.efFrom.Name = "efFrom"
        Me.HelpProvider1.SetShowHelp(Me.efFrom, True)
        Me.efFrom.Size = New System.Drawing.Size(272, 20)
        Me.efFrom.TabIndex = 54
        Me.efFrom.Text = ""
        '
        'efBCC
        '
        Me.efBCC.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.HelpProvider1.SetHelpString(Me.efBCC, "Blind copy the report to this address.")
        Me.efBCC.Location = New System.Drawing.Point(72, 120)
        Me.efBCC.Name = "efBCC"
        Me.HelpProvider1.SetShowHelp(Me.efBCC, True)
        Me.efBCC.Size = New System.Drawing.Size(272, 20)
        Me.efBCC.TabIndex = 53
        Me.efBCC.Text = ""
        '
        'efCC
        '
        Me.efCC.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.HelpProvider1.SetHelpString(Me.efCC, "Carbon Copy the report to this address.")
        Me.efCC.Location = New System.Drawing.Point(72, 96)
        Me.efCC.Name = "efCC"
        Me.HelpProvider1.SetShowHelp(Me.efCC, True)
        Me.efCC.Size = New System.Drawing.Size(272, 20)
        Me.efCC.TabIndex = 52
        Me.efCC.Text = ""
        '
        'efTo
        '
        Me.efTo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.HelpProvider1.SetHelpString(Me.efTo, "The email address of the Recipient.")
        Me.efTo.Location = New System.Drawing.Point(72, 72)
        Me.efTo.Name = "efTo"
        Me.HelpProvider1.SetShowHelp(Me.efTo, True)
        Me.efTo.Size = New System.Drawing.Size(272, 20)
        Me.efTo.TabIndex = 51
        Me.efTo.Text = ""
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(8, 16)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(64, 56)
        Me.PictureBox1.TabIndex = 58
        Me.PictureBox1.TabStop = False
        '
        'efSMTP
        '
        Me.efSMTP.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.HelpProvider1.SetHelpString(Me.efSMTP, "The Server used to send emails.")
        Me.efSMTP.Location = New System.Drawing.Point(72, 200)
        Me.efSMTP.Name = "efSMTP"
        Me.HelpProvider1.SetShowHelp(Me.efSMTP, True)
        Me.efSMTP.Size = New System.Drawing.Size(272, 20)
        Me.efSMTP.TabIndex = 57
        Me.efSMTP.Text = ""
        '
        'ckSendByEmail
        '
        Me.ckSendByEmail.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.HelpProvider1.SetHelpString(Me.ckSendByEmail, "Send the output via email when run.")
        Me.ckSendByEmail.Location = New System.Drawing.Point(0, 0)
        Me.ckSendByEmail.Name = "ckSendByEmail"
        Me.HelpProvider1.SetShowHelp(Me.ckSendByEmail, True)
        Me.ckSendByEmail.Size = New System.Drawing.Size(184, 24)
        Me.ckSendByEmail.TabIndex = 50
        Me.ckSendByEmail.Text = "Send nightly output via Email?"
        '
        'ucEmailSetup
        '
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.ckSendByEmail)
        Me.Name = "ucEmailSetup"
        Me.Size = New System.Drawing.Size(360, 256)
        Me.GroupBox1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
