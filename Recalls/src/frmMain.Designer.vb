Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents StatusBar1 As System.Windows.Forms.StatusBar
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents dtFrom As System.Windows.Forms.DateTimePicker
    Friend WithEvents ckDiscuss As System.Windows.Forms.CheckBox
    Friend WithEvents ckSeeComments As System.Windows.Forms.CheckBox
    Friend WithEvents pbView As System.Windows.Forms.Button
    Friend WithEvents tpView As System.Windows.Forms.TabPage
    Friend WithEvents tpEmail As System.Windows.Forms.TabPage
    Friend WithEvents tpSetup As System.Windows.Forms.TabPage
    Friend WithEvents dtTo As System.Windows.Forms.DateTimePicker
    Friend WithEvents pbSaveSettings As System.Windows.Forms.Button
    Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents pbBrowse As System.Windows.Forms.Button
    Friend WithEvents efMDWPath As System.Windows.Forms.TextBox
    Friend WithEvents ckUrgent As System.Windows.Forms.CheckBox
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem3 As System.Windows.Forms.MenuItem
    Friend WithEvents mniHelpAbout As System.Windows.Forms.MenuItem
    Friend WithEvents mniFileExit As System.Windows.Forms.MenuItem
    Friend WithEvents sbpProcessing As System.Windows.Forms.StatusBarPanel
    Friend WithEvents Timer1 As System.Timers.Timer
    Friend WithEvents ckAbbreviateDrName As System.Windows.Forms.CheckBox
    Friend WithEvents ckAbbreviateRecallReason As System.Windows.Forms.CheckBox
    Friend WithEvents tpSchedule As System.Windows.Forms.TabPage
    Friend WithEvents mniCheckWeb As System.Windows.Forms.MenuItem
    Friend WithEvents UcSchedule1 As ucSchedule.ucSchedule
    Friend WithEvents UcEmailSetup1 As ucEmail.ucEmailSetup
    Friend WithEvents lblMDWVersion As System.Windows.Forms.Label
    Friend WithEvents PrintDialog1 As System.Windows.Forms.PrintDialog
    Friend WithEvents lblPrinter As System.Windows.Forms.Label
    Friend WithEvents pbPrinter As System.Windows.Forms.Button
    Friend WithEvents ckPrintReport As System.Windows.Forms.CheckBox
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents mniRegisterApplication As System.Windows.Forms.MenuItem
    Friend WithEvents lblDBPath As System.Windows.Forms.Label
    Friend WithEvents ckCheckMCNumber As System.Windows.Forms.CheckBox
    Friend WithEvents ckCheckPatientNames As System.Windows.Forms.CheckBox
    Friend WithEvents ckCheckDOB As System.Windows.Forms.CheckBox
    Friend WithEvents ckAddPatientNote As System.Windows.Forms.CheckBox
    Friend WithEvents mnuEdit As System.Windows.Forms.MenuItem
    Friend WithEvents mniRemovePathComments As System.Windows.Forms.MenuItem
    Friend WithEvents mnuView As System.Windows.Forms.MenuItem
    Friend WithEvents mniViewPathComments As System.Windows.Forms.MenuItem
    Friend WithEvents UcConfigurations1 As ucConfigurations.ucConfigurations
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.tpView = New System.Windows.Forms.TabPage()
        Me.ckAddPatientNote = New System.Windows.Forms.CheckBox()
        Me.ckCheckDOB = New System.Windows.Forms.CheckBox()
        Me.ckCheckPatientNames = New System.Windows.Forms.CheckBox()
        Me.ckCheckMCNumber = New System.Windows.Forms.CheckBox()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.ckAbbreviateRecallReason = New System.Windows.Forms.CheckBox()
        Me.ckAbbreviateDrName = New System.Windows.Forms.CheckBox()
        Me.ckUrgent = New System.Windows.Forms.CheckBox()
        Me.pbView = New System.Windows.Forms.Button()
        Me.ckSeeComments = New System.Windows.Forms.CheckBox()
        Me.ckDiscuss = New System.Windows.Forms.CheckBox()
        Me.dtTo = New System.Windows.Forms.DateTimePicker()
        Me.dtFrom = New System.Windows.Forms.DateTimePicker()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.tpSetup = New System.Windows.Forms.TabPage()
        Me.UcConfigurations1 = New ucConfigurations.ucConfigurations()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.lblPrinter = New System.Windows.Forms.Label()
        Me.pbPrinter = New System.Windows.Forms.Button()
        Me.ckPrintReport = New System.Windows.Forms.CheckBox()
        Me.lblMDWVersion = New System.Windows.Forms.Label()
        Me.pbBrowse = New System.Windows.Forms.Button()
        Me.efMDWPath = New System.Windows.Forms.TextBox()
        Me.lblDBPath = New System.Windows.Forms.Label()
        Me.tpEmail = New System.Windows.Forms.TabPage()
        Me.UcEmailSetup1 = New ucEmail.ucEmailSetup()
        Me.tpSchedule = New System.Windows.Forms.TabPage()
        Me.UcSchedule1 = New ucSchedule.ucSchedule()
        Me.StatusBar1 = New System.Windows.Forms.StatusBar()
        Me.sbpProcessing = New System.Windows.Forms.StatusBarPanel()
        Me.pbSaveSettings = New System.Windows.Forms.Button()
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog()
        Me.MainMenu1 = New System.Windows.Forms.MainMenu(Me.components)
        Me.MenuItem1 = New System.Windows.Forms.MenuItem()
        Me.mniFileExit = New System.Windows.Forms.MenuItem()
        Me.mnuEdit = New System.Windows.Forms.MenuItem()
        Me.mniRemovePathComments = New System.Windows.Forms.MenuItem()
        Me.mnuView = New System.Windows.Forms.MenuItem()
        Me.mniViewPathComments = New System.Windows.Forms.MenuItem()
        Me.MenuItem3 = New System.Windows.Forms.MenuItem()
        Me.mniCheckWeb = New System.Windows.Forms.MenuItem()
        Me.mniRegisterApplication = New System.Windows.Forms.MenuItem()
        Me.mniHelpAbout = New System.Windows.Forms.MenuItem()
        Me.Timer1 = New System.Timers.Timer()
        Me.PrintDialog1 = New System.Windows.Forms.PrintDialog()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.TabControl1.SuspendLayout()
        Me.tpView.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tpSetup.SuspendLayout()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tpEmail.SuspendLayout()
        Me.tpSchedule.SuspendLayout()
        CType(Me.sbpProcessing, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Timer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TabControl1
        '
        Me.TabControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TabControl1.Controls.Add(Me.tpView)
        Me.TabControl1.Controls.Add(Me.tpSetup)
        Me.TabControl1.Controls.Add(Me.tpEmail)
        Me.TabControl1.Controls.Add(Me.tpSchedule)
        Me.TabControl1.Location = New System.Drawing.Point(8, 16)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(432, 312)
        Me.TabControl1.TabIndex = 0
        '
        'tpView
        '
        Me.tpView.BackColor = System.Drawing.SystemColors.Window
        Me.tpView.Controls.Add(Me.ckAddPatientNote)
        Me.tpView.Controls.Add(Me.ckCheckDOB)
        Me.tpView.Controls.Add(Me.ckCheckPatientNames)
        Me.tpView.Controls.Add(Me.ckCheckMCNumber)
        Me.tpView.Controls.Add(Me.PictureBox1)
        Me.tpView.Controls.Add(Me.ckAbbreviateRecallReason)
        Me.tpView.Controls.Add(Me.ckAbbreviateDrName)
        Me.tpView.Controls.Add(Me.ckUrgent)
        Me.tpView.Controls.Add(Me.pbView)
        Me.tpView.Controls.Add(Me.ckSeeComments)
        Me.tpView.Controls.Add(Me.ckDiscuss)
        Me.tpView.Controls.Add(Me.dtTo)
        Me.tpView.Controls.Add(Me.dtFrom)
        Me.tpView.Controls.Add(Me.Label2)
        Me.tpView.Controls.Add(Me.Label1)
        Me.tpView.Location = New System.Drawing.Point(4, 22)
        Me.tpView.Name = "tpView"
        Me.tpView.Size = New System.Drawing.Size(424, 286)
        Me.tpView.TabIndex = 0
        Me.tpView.Text = "View"
        '
        'ckAddPatientNote
        '
        Me.ckAddPatientNote.AutoSize = True
        Me.HelpProvider1.SetHelpString(Me.ckAddPatientNote, "If any errors are found a note can be added to the patient's records.")
        Me.ckAddPatientNote.Location = New System.Drawing.Point(192, 214)
        Me.ckAddPatientNote.Name = "ckAddPatientNote"
        Me.HelpProvider1.SetShowHelp(Me.ckAddPatientNote, True)
        Me.ckAddPatientNote.Size = New System.Drawing.Size(202, 17)
        Me.ckAddPatientNote.TabIndex = 20
        Me.ckAddPatientNote.Text = "Add note to PracSoft for errors found."
        Me.ckAddPatientNote.UseVisualStyleBackColor = True
        '
        'ckCheckDOB
        '
        Me.ckCheckDOB.AutoSize = True
        Me.HelpProvider1.SetHelpString(Me.ckCheckDOB, "Checks DOB on Pathology matches Medical Director")
        Me.ckCheckDOB.Location = New System.Drawing.Point(16, 215)
        Me.ckCheckDOB.Name = "ckCheckDOB"
        Me.HelpProvider1.SetShowHelp(Me.ckCheckDOB, True)
        Me.ckCheckDOB.Size = New System.Drawing.Size(124, 17)
        Me.ckCheckDOB.TabIndex = 19
        Me.ckCheckDOB.Text = "Check Date of Births"
        Me.ckCheckDOB.UseVisualStyleBackColor = True
        '
        'ckCheckPatientNames
        '
        Me.ckCheckPatientNames.AutoSize = True
        Me.ckCheckPatientNames.Checked = True
        Me.ckCheckPatientNames.CheckState = System.Windows.Forms.CheckState.Checked
        Me.HelpProvider1.SetHelpString(Me.ckCheckPatientNames, "Checks Patient Name on Pathology matches Medical Director")
        Me.ckCheckPatientNames.Location = New System.Drawing.Point(192, 191)
        Me.ckCheckPatientNames.Name = "ckCheckPatientNames"
        Me.HelpProvider1.SetShowHelp(Me.ckCheckPatientNames, True)
        Me.ckCheckPatientNames.Size = New System.Drawing.Size(129, 17)
        Me.ckCheckPatientNames.TabIndex = 18
        Me.ckCheckPatientNames.Text = "Check Patient Names"
        Me.ckCheckPatientNames.UseVisualStyleBackColor = True
        '
        'ckCheckMCNumber
        '
        Me.ckCheckMCNumber.AutoSize = True
        Me.ckCheckMCNumber.Checked = True
        Me.ckCheckMCNumber.CheckState = System.Windows.Forms.CheckState.Checked
        Me.HelpProvider1.SetHelpString(Me.ckCheckMCNumber, "Checks Medicare Number on Pathology matches Medical Director")
        Me.ckCheckMCNumber.Location = New System.Drawing.Point(16, 191)
        Me.ckCheckMCNumber.Name = "ckCheckMCNumber"
        Me.HelpProvider1.SetShowHelp(Me.ckCheckMCNumber, True)
        Me.ckCheckMCNumber.Size = New System.Drawing.Size(149, 17)
        Me.ckCheckMCNumber.TabIndex = 16
        Me.ckCheckMCNumber.Text = "Check Medicare Numbers"
        Me.ckCheckMCNumber.UseVisualStyleBackColor = True
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(16, 16)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(56, 48)
        Me.PictureBox1.TabIndex = 15
        Me.PictureBox1.TabStop = False
        '
        'ckAbbreviateRecallReason
        '
        Me.HelpProvider1.SetHelpString(Me.ckAbbreviateRecallReason, "Save space by shortening the Recall Reason.")
        Me.ckAbbreviateRecallReason.Location = New System.Drawing.Point(192, 160)
        Me.ckAbbreviateRecallReason.Name = "ckAbbreviateRecallReason"
        Me.HelpProvider1.SetShowHelp(Me.ckAbbreviateRecallReason, True)
        Me.ckAbbreviateRecallReason.Size = New System.Drawing.Size(160, 24)
        Me.ckAbbreviateRecallReason.TabIndex = 14
        Me.ckAbbreviateRecallReason.Text = "Abbreviate Recall Reason"
        '
        'ckAbbreviateDrName
        '
        Me.ckAbbreviateDrName.Checked = True
        Me.ckAbbreviateDrName.CheckState = System.Windows.Forms.CheckState.Checked
        Me.HelpProvider1.SetHelpString(Me.ckAbbreviateDrName, "Saves space by shortening the Doctor's name.")
        Me.ckAbbreviateDrName.Location = New System.Drawing.Point(16, 160)
        Me.ckAbbreviateDrName.Name = "ckAbbreviateDrName"
        Me.HelpProvider1.SetShowHelp(Me.ckAbbreviateDrName, True)
        Me.ckAbbreviateDrName.Size = New System.Drawing.Size(168, 24)
        Me.ckAbbreviateDrName.TabIndex = 13
        Me.ckAbbreviateDrName.Text = "Abbreviate Doctor's Name"
        '
        'ckUrgent
        '
        Me.ckUrgent.Checked = True
        Me.ckUrgent.CheckState = System.Windows.Forms.CheckState.Checked
        Me.HelpProvider1.SetHelpString(Me.ckUrgent, "Include items marked by the Doctor for Urgent Recall.")
        Me.ckUrgent.Location = New System.Drawing.Point(16, 104)
        Me.ckUrgent.Name = "ckUrgent"
        Me.HelpProvider1.SetShowHelp(Me.ckUrgent, True)
        Me.ckUrgent.Size = New System.Drawing.Size(240, 24)
        Me.ckUrgent.TabIndex = 8
        Me.ckUrgent.Text = "Include ""Return Urgently"" items"
        '
        'pbView
        '
        Me.pbView.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.pbView.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.HelpProvider1.SetHelpString(Me.pbView, "Show the report.")
        Me.pbView.Location = New System.Drawing.Point(136, 253)
        Me.pbView.Name = "pbView"
        Me.HelpProvider1.SetShowHelp(Me.pbView, True)
        Me.pbView.Size = New System.Drawing.Size(75, 23)
        Me.pbView.TabIndex = 12
        Me.pbView.Text = "View"
        '
        'ckSeeComments
        '
        Me.HelpProvider1.SetHelpString(Me.ckSeeComments, "Include items containing comments only.")
        Me.ckSeeComments.Location = New System.Drawing.Point(16, 128)
        Me.ckSeeComments.Name = "ckSeeComments"
        Me.HelpProvider1.SetShowHelp(Me.ckSeeComments, True)
        Me.ckSeeComments.Size = New System.Drawing.Size(192, 24)
        Me.ckSeeComments.TabIndex = 10
        Me.ckSeeComments.Text = "Include ""See Comments"" items"
        '
        'ckDiscuss
        '
        Me.ckDiscuss.Checked = True
        Me.ckDiscuss.CheckState = System.Windows.Forms.CheckState.Checked
        Me.HelpProvider1.SetHelpString(Me.ckDiscuss, "Include items marked by the Doctor for Discussion.")
        Me.ckDiscuss.Location = New System.Drawing.Point(16, 80)
        Me.ckDiscuss.Name = "ckDiscuss"
        Me.HelpProvider1.SetShowHelp(Me.ckDiscuss, True)
        Me.ckDiscuss.Size = New System.Drawing.Size(152, 24)
        Me.ckDiscuss.TabIndex = 6
        Me.ckDiscuss.Text = "Include ""Discuss"" items"
        '
        'dtTo
        '
        Me.dtTo.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.HelpProvider1.SetHelpString(Me.dtTo, "Last date for the report")
        Me.dtTo.Location = New System.Drawing.Point(144, 48)
        Me.dtTo.Name = "dtTo"
        Me.dtTo.ShowCheckBox = True
        Me.HelpProvider1.SetShowHelp(Me.dtTo, True)
        Me.dtTo.Size = New System.Drawing.Size(104, 20)
        Me.dtTo.TabIndex = 4
        '
        'dtFrom
        '
        Me.dtFrom.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.HelpProvider1.SetHelpString(Me.dtFrom, "Starting Date for the Report")
        Me.dtFrom.Location = New System.Drawing.Point(144, 16)
        Me.dtFrom.Name = "dtFrom"
        Me.dtFrom.ShowCheckBox = True
        Me.HelpProvider1.SetShowHelp(Me.dtFrom, True)
        Me.dtFrom.Size = New System.Drawing.Size(104, 20)
        Me.dtFrom.TabIndex = 2
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(72, 48)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(64, 23)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "To Date"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(72, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(64, 23)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "From Date"
        '
        'tpSetup
        '
        Me.tpSetup.BackColor = System.Drawing.SystemColors.Window
        Me.tpSetup.Controls.Add(Me.UcConfigurations1)
        Me.tpSetup.Controls.Add(Me.PictureBox2)
        Me.tpSetup.Controls.Add(Me.lblPrinter)
        Me.tpSetup.Controls.Add(Me.pbPrinter)
        Me.tpSetup.Controls.Add(Me.ckPrintReport)
        Me.tpSetup.Controls.Add(Me.lblMDWVersion)
        Me.tpSetup.Controls.Add(Me.pbBrowse)
        Me.tpSetup.Controls.Add(Me.efMDWPath)
        Me.tpSetup.Controls.Add(Me.lblDBPath)
        Me.tpSetup.Location = New System.Drawing.Point(4, 22)
        Me.tpSetup.Name = "tpSetup"
        Me.tpSetup.Size = New System.Drawing.Size(424, 286)
        Me.tpSetup.TabIndex = 2
        Me.tpSetup.Text = "Setup"
        '
        'UcConfigurations1
        '
        Me.UcConfigurations1.Location = New System.Drawing.Point(16, 64)
        Me.UcConfigurations1.Name = "UcConfigurations1"
        Me.UcConfigurations1.Size = New System.Drawing.Size(272, 32)
        Me.UcConfigurations1.TabIndex = 40
        '
        'PictureBox2
        '
        Me.PictureBox2.Image = CType(resources.GetObject("PictureBox2.Image"), System.Drawing.Image)
        Me.PictureBox2.Location = New System.Drawing.Point(16, 16)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(48, 40)
        Me.PictureBox2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox2.TabIndex = 39
        Me.PictureBox2.TabStop = False
        '
        'lblPrinter
        '
        Me.lblPrinter.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblPrinter.Enabled = False
        Me.lblPrinter.Location = New System.Drawing.Point(216, 133)
        Me.lblPrinter.Name = "lblPrinter"
        Me.lblPrinter.Size = New System.Drawing.Size(192, 46)
        Me.lblPrinter.TabIndex = 38
        '
        'pbPrinter
        '
        Me.pbPrinter.Enabled = False
        Me.pbPrinter.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.HelpProvider1.SetHelpString(Me.pbPrinter, "Select the printer for the overnight report.")
        Me.pbPrinter.Location = New System.Drawing.Point(128, 128)
        Me.pbPrinter.Name = "pbPrinter"
        Me.HelpProvider1.SetShowHelp(Me.pbPrinter, True)
        Me.pbPrinter.Size = New System.Drawing.Size(75, 23)
        Me.pbPrinter.TabIndex = 37
        Me.pbPrinter.Text = "Printer"
        '
        'ckPrintReport
        '
        Me.HelpProvider1.SetHelpString(Me.ckPrintReport, "Send the output of the nightly report to the printer.")
        Me.ckPrintReport.Location = New System.Drawing.Point(8, 128)
        Me.ckPrintReport.Name = "ckPrintReport"
        Me.HelpProvider1.SetShowHelp(Me.ckPrintReport, True)
        Me.ckPrintReport.Size = New System.Drawing.Size(120, 24)
        Me.ckPrintReport.TabIndex = 36
        Me.ckPrintReport.Text = "Print Nightly report. "
        '
        'lblMDWVersion
        '
        Me.lblMDWVersion.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblMDWVersion.Location = New System.Drawing.Point(88, 24)
        Me.lblMDWVersion.Name = "lblMDWVersion"
        Me.lblMDWVersion.Size = New System.Drawing.Size(320, 23)
        Me.lblMDWVersion.TabIndex = 35
        '
        'pbBrowse
        '
        Me.pbBrowse.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pbBrowse.BackColor = System.Drawing.SystemColors.Window
        Me.pbBrowse.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.pbBrowse.Location = New System.Drawing.Point(320, 72)
        Me.pbBrowse.Name = "pbBrowse"
        Me.pbBrowse.Size = New System.Drawing.Size(75, 23)
        Me.pbBrowse.TabIndex = 34
        Me.pbBrowse.Text = "Browse"
        Me.pbBrowse.UseVisualStyleBackColor = False
        '
        'efMDWPath
        '
        Me.efMDWPath.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.HelpProvider1.SetHelpString(Me.efMDWPath, "Location of the Medical Director Database")
        Me.efMDWPath.Location = New System.Drawing.Point(24, 72)
        Me.efMDWPath.Name = "efMDWPath"
        Me.HelpProvider1.SetShowHelp(Me.efMDWPath, True)
        Me.efMDWPath.Size = New System.Drawing.Size(208, 20)
        Me.efMDWPath.TabIndex = 32
        Me.efMDWPath.Text = "C:\MDW2"
        '
        'lblDBPath
        '
        Me.lblDBPath.Location = New System.Drawing.Point(16, 104)
        Me.lblDBPath.Name = "lblDBPath"
        Me.lblDBPath.Size = New System.Drawing.Size(400, 23)
        Me.lblDBPath.TabIndex = 0
        Me.lblDBPath.Text = "Medical Director DB Path:"
        '
        'tpEmail
        '
        Me.tpEmail.BackColor = System.Drawing.SystemColors.Window
        Me.tpEmail.Controls.Add(Me.UcEmailSetup1)
        Me.tpEmail.Location = New System.Drawing.Point(4, 22)
        Me.tpEmail.Name = "tpEmail"
        Me.tpEmail.Size = New System.Drawing.Size(424, 286)
        Me.tpEmail.TabIndex = 1
        Me.tpEmail.Text = "Email"
        '
        'UcEmailSetup1
        '
        Me.UcEmailSetup1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.UcEmailSetup1.bcc = Nothing
        Me.UcEmailSetup1.cc = Nothing
        Me.UcEmailSetup1.EnableSend = False
        Me.UcEmailSetup1.from = Nothing
        Me.UcEmailSetup1.HelpProvider = Nothing
        Me.UcEmailSetup1.Location = New System.Drawing.Point(8, 8)
        Me.UcEmailSetup1.Name = "UcEmailSetup1"
        Me.UcEmailSetup1.Recipient = Nothing
        Me.UcEmailSetup1.SendCheckBoxLabel = "Send the output via email when run."
        Me.UcEmailSetup1.Size = New System.Drawing.Size(408, 269)
        Me.UcEmailSetup1.SMTP = Nothing
        Me.UcEmailSetup1.Subject = Nothing
        Me.UcEmailSetup1.TabIndex = 0
        '
        'tpSchedule
        '
        Me.tpSchedule.BackColor = System.Drawing.SystemColors.Window
        Me.tpSchedule.Controls.Add(Me.UcSchedule1)
        Me.tpSchedule.Location = New System.Drawing.Point(4, 22)
        Me.tpSchedule.Name = "tpSchedule"
        Me.tpSchedule.Size = New System.Drawing.Size(424, 286)
        Me.tpSchedule.TabIndex = 3
        Me.tpSchedule.Text = "Schedule"
        '
        'UcSchedule1
        '
        Me.UcSchedule1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.UcSchedule1.HelpProvider = Nothing
        Me.UcSchedule1.Location = New System.Drawing.Point(8, 8)
        Me.UcSchedule1.Name = "UcSchedule1"
        Me.UcSchedule1.Size = New System.Drawing.Size(408, 277)
        Me.UcSchedule1.TabIndex = 0
        Me.UcSchedule1.TaskApplicationName = Nothing
        Me.UcSchedule1.TaskComment = Nothing
        Me.UcSchedule1.TaskCreator = Nothing
        Me.UcSchedule1.TaskName = Nothing
        Me.UcSchedule1.TaskParameters = Nothing
        Me.UcSchedule1.TaskWorkingDirectory = Nothing
        '
        'StatusBar1
        '
        Me.StatusBar1.Location = New System.Drawing.Point(0, 371)
        Me.StatusBar1.Name = "StatusBar1"
        Me.StatusBar1.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.sbpProcessing})
        Me.StatusBar1.ShowPanels = True
        Me.StatusBar1.Size = New System.Drawing.Size(448, 22)
        Me.StatusBar1.TabIndex = 1
        '
        'sbpProcessing
        '
        Me.sbpProcessing.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Spring
        Me.sbpProcessing.MinWidth = 0
        Me.sbpProcessing.Name = "sbpProcessing"
        Me.sbpProcessing.Text = "Ready."
        Me.sbpProcessing.Width = 431
        '
        'pbSaveSettings
        '
        Me.pbSaveSettings.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.pbSaveSettings.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.HelpProvider1.SetHelpString(Me.pbSaveSettings, "Save the settings for use overnight.")
        Me.pbSaveSettings.Location = New System.Drawing.Point(144, 336)
        Me.pbSaveSettings.Name = "pbSaveSettings"
        Me.HelpProvider1.SetShowHelp(Me.pbSaveSettings, True)
        Me.pbSaveSettings.Size = New System.Drawing.Size(88, 23)
        Me.pbSaveSettings.TabIndex = 2
        Me.pbSaveSettings.Text = "Save Settings"
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem1, Me.mnuEdit, Me.mnuView, Me.MenuItem3})
        '
        'MenuItem1
        '
        Me.MenuItem1.Index = 0
        Me.MenuItem1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mniFileExit})
        Me.MenuItem1.Text = "File"
        '
        'mniFileExit
        '
        Me.mniFileExit.Index = 0
        Me.mniFileExit.Text = "Exit"
        '
        'mnuEdit
        '
        Me.mnuEdit.Index = 1
        Me.mnuEdit.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mniRemovePathComments})
        Me.mnuEdit.Text = "Edit"
        '
        'mniRemovePathComments
        '
        Me.mniRemovePathComments.Index = 0
        Me.mniRemovePathComments.Text = "Remove Existing Pathology Comments"
        '
        'mnuView
        '
        Me.mnuView.Index = 2
        Me.mnuView.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mniViewPathComments})
        Me.mnuView.Text = "View"
        '
        'mniViewPathComments
        '
        Me.mniViewPathComments.Index = 0
        Me.mniViewPathComments.Text = "View Patients with Pathology Comments"
        '
        'MenuItem3
        '
        Me.MenuItem3.Index = 3
        Me.MenuItem3.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mniCheckWeb, Me.mniRegisterApplication, Me.mniHelpAbout})
        Me.MenuItem3.Text = "Help"
        '
        'mniCheckWeb
        '
        Me.mniCheckWeb.Index = 0
        Me.mniCheckWeb.Text = "Check Web for Updates"
        '
        'mniRegisterApplication
        '
        Me.mniRegisterApplication.Index = 1
        Me.mniRegisterApplication.Text = "Register Application"
        '
        'mniHelpAbout
        '
        Me.mniHelpAbout.Index = 2
        Me.mniHelpAbout.Text = "About"
        '
        'Timer1
        '
        Me.Timer1.Interval = 2000.0R
        Me.Timer1.SynchronizingObject = Me
        '
        'frmMain
        '
        Me.AcceptButton = Me.pbView
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(448, 393)
        Me.Controls.Add(Me.pbSaveSettings)
        Me.Controls.Add(Me.StatusBar1)
        Me.Controls.Add(Me.TabControl1)
        Me.HelpButton = True
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Menu = Me.MainMenu1
        Me.MinimizeBox = False
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Result Recalls"
        Me.TabControl1.ResumeLayout(False)
        Me.tpView.ResumeLayout(False)
        Me.tpView.PerformLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tpSetup.ResumeLayout(False)
        Me.tpSetup.PerformLayout()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tpEmail.ResumeLayout(False)
        Me.tpSchedule.ResumeLayout(False)
        CType(Me.sbpProcessing, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Timer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
