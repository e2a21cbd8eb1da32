' Main window: at start-up it loads saved settings and licence state, then lets the user set a
' date range, selection flags, and the email, printer and schedule options, and stores them with
' SaveApplicationSetting. A search runs on a worker thread. pbView_Click copies the choices into
' shared fields, opens the HTML report, starts threadProcedure and then blocks on a modal
' processing dialog. When the worker ends, BeginInvoke of m_onProcessingComplete runs
' OnResultsComplete on the UI thread, which raises ResultsComplete. threadprocessResults handles
' that event by closing the dialog, finishing the report and listing the result lines. Checkbox
' handlers keep the module-level globals in step, so a save writes the current state.
Imports System.Data.SqlClient
Imports System.Configuration
Imports CynorenComputing.ApplicationForms
Imports System.Threading
Imports System.Timers
Imports System.Environment
Imports System.Drawing.Printing
Imports Microsoft.ApplicationBlocks.ExceptionManagement
Imports Processor

Public Class frmMain

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Raised by OnResultsComplete on the UI thread; frmMain_Load attaches threadprocessResults to
    ''' it.
    ''' </summary>
    Public Event ResultsComplete As EventHandler
    Private Sub mniHelpAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mniHelpAbout.Click
        Dim AboutBox As New pcAbout()
        AboutBox.wwwHost = Module1.m_wwwHost
        AboutBox.ShowAboutBox(Me, Application.ProductVersion, Application.ProductName, Module1.m_LicenceDescription)
    End Sub

    Private Sub mniFileExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mniFileExit.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Writes the stack trace to the console and shows the message, so the user learns that a
    ''' save or a search's results failed.
    ''' </summary>
    Private Sub MYThreadHandler( _
           ByVal sender As Object, ByVal e As System.Threading.ThreadExceptionEventArgs)

        Console.WriteLine(e.Exception.StackTrace)
        MsgBox(e.Exception.Message, MsgBoxStyle.Exclamation)
    End Sub

    ''' <summary>
    ''' Set by pbView_Click and read by the worker; it is False when no dates are given or both
    ''' dates are the same day.
    ''' </summary>
    Private m_MultipleDays As Boolean
    ''' <summary>
    ''' A path relative to m_wwwHost: RegisterApplication appends it to the host, while the splash
    ''' receives it as it stands.
    ''' </summary>
    Private Const m_purchaselink As String = "mdresultrecalls/purchase.htm"
    ''' <summary>
    ''' Created anew for each search; threadprocessResults closes it, which ends the modal wait in
    ''' pbView_Click.
    ''' </summary>
    Public processingForm As frmProcessing
    ''' <summary>
    ''' Taken just before the worker starts and paired with the finish time in UpdateRunTimes.
    ''' </summary>
    Private runStartTime As DateTime
    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Dim MDC As MDW.MDW
            Dim HCNC As HCN.HCN

            Dim backColour As Color
            Dim osver As pcOSVersion
            osver = New pcOSVersion
            Dim tabP As TabPage
            m_wwwHost = "http://www.vendor.example/"
            variables.mainForm = Me
            ' Tab pages get the window colour on XP and the control colour otherwise, so they
            ' blend with the OS theme.
            If osver.IsRunningOnXP Then
                backColour = SystemColors.Window
            Else
                backColour = SystemColors.Control
            End If
            For Each tabP In Me.TabControl1.TabPages
                tabP.BackColor = backColour
            Next

            ' If the stored settings cannot be read, the user is told and the application exits
            ' without any licence or control setup.
            If Not RetrieveAllApplicationSettings() Then
                'show corrupted dialog
                MsgBox("Installation Date has been corrupted. Unable to start application please reinstall.", MsgBoxStyle.Critical, "Corrupt settings")
                Application.Exit()
            Else
                Dim splash As pcSplash
                splash = New pcSplash
                splash.InstallDate = m_installDate
                splash.IsFixedTrialDate = True
                splash.FixedTrialEndDate = #1/30/2009#
                splash.UserName = m_username
                splash.LicenceKey = m_LicenceKey
                splash.PurchaseLink = m_purchaselink
                splash.ApplicationName = Application.ProductName

                ' The splash decides the licence state. A trial builds a description with days
                ' left, a registration uses the stored user name, and any other result opens the
                ' registration dialog.
                splash.ShowSplash(Me, Application.ProductVersion, "MD Result Recalls", True)
                If splash.isTrial Then
                    m_isLicenced = False
                    m_istrial = True
                    m_LicenceDescription = "Trial - " & splash.TrialPeriodLeft.ToString & " day(s) left. Expires " & splash.TrialExpires
                ElseIf splash.isRegistered Then
                    m_istrial = False
                    m_isLicenced = True
                    m_LicenceDescription = "Registered to " & m_username
                Else
                    RegisterApplication()
                End If

                ' Whichever branch ran, the user name, key and machine name are then taken back
                ' from the splash.
                m_username = splash.UserName
                m_LicenceKey = splash.LicenceKey
                m_installedOn = splash.MachineName

                UcConfigurations1.setID(m_ConfigurationID)
                'Set to default values saved.
                With UcEmailSetup1
                    .Recipient = gsTo
                    .from = gsFrom
                    .bcc = gsBCC
                    .cc = gsCC
                    .Subject = gsSubject
                    .SMTP = gsSMTPServer
                    .EnableSend = gSendEmail
                    .HelpProvider = Me.HelpProvider1
                End With

                ' Kept in a field so the worker thread can BeginInvoke it, which moves the
                ' completion handling onto the UI thread.
                m_onProcessingComplete = New System.EventHandler(AddressOf OnResultsComplete)

                AddHandler Me.ResultsComplete, AddressOf Me.threadprocessResults

                ' Application.ThreadException catches unhandled exceptions raised on the UI
                ' thread's message loop, including those re-raised with Err.Raise by the save and
                ' results handlers.
                AddHandler Application.ThreadException, New ThreadExceptionEventHandler(AddressOf Me.MYThreadHandler)
                ' Both pickers start at today but unchecked, so pbView_Click treats them as unset
                ' until the user ticks them.
                dtFrom.Text = Date.Now.ToShortDateString
                dtFrom.Checked = False
                dtTo.Text = Date.Now.ToShortDateString
                dtTo.Checked = False

                With UcSchedule1
                    .TaskApplicationName = "RecallConsole.exe"
                    .TaskComment = "MD Result Recalls Overnight report"
                    .TaskCreator = Environment.UserName
                    .TaskName = "MD Result Recalls"
                    .TaskParameters = ""
                    .TaskWorkingDirectory = Application.StartupPath
                    .HelpProvider = Me.HelpProvider1
                End With
                MDC = New MDW.MDW
                ' With version 3 installed, the configuration chooser replaces the path box.
                ' Otherwise the saved path is used, falling back to MDC.MDDbPath when none was
                ' stored.
                If MDC.isV3Installed Then
                    Me.efMDWPath.Visible = False
                    Me.pbBrowse.Visible = False
                    Me.lblDBPath.Text = "Medical Director Database: " & UcConfigurations1.SelectedConfigurationDescription
                Else
                    UcConfigurations1.Visible = False
                    If IsNothing(gsPath) Then
                        gsPath = MDC.MDDbPath
                    End If
                    efMDWPath.Text = gsPath
                End If
                HCNC = New HCN.HCN
                ' Without version 3 of HCN, the patient-note menus and option are hidden and
                ' m_AddPatientNote is forced off before the checkbox below is set from it.
                If Not HCNC.isV3Installed Then
                    mnuEdit.Visible = False
                    mnuView.Visible = False
                    ckAddPatientNote.Visible = False
                    m_AddPatientNote = False
                End If
                Me.lblMDWVersion.Text = "Medical Director Version: " & MDC.Version
                ' Setting Checked raises CheckedChanged when the value differs, so these
                ' assignments write the same values back into the globals.
                Me.ckDiscuss.Checked = gIncludeDiscussItems
                Me.ckSeeComments.Checked = gIncludeSeeCommentsItems
                Me.ckUrgent.Checked = gIncludeUrgentItems
                Me.ckAbbreviateDrName.Checked = gAbbreviateDrName
                Me.ckAbbreviateRecallReason.Checked = gAbbreviateRecallReason
                ckPrintReport.Checked = gPrintReport
                ckCheckMCNumber.Checked = m_CheckMedicareNumber
                ckCheckPatientNames.Checked = m_CheckPatientNames
                ckCheckDOB.Checked = m_CheckDOB
                ckAddPatientNote.Checked = m_AddPatientNote
                lblPrinter.Text = gsPrinter
                UcSchedule1.TaskName = "MD Result Recalls"
                ' Writes straight back the values just loaded, including any fallback path. A save
                ' failure re-raised there lands in this method's Catch.
                pbSaveSettings_Click(sender, e)
                splash.MainProgramIsReady()
            End If

            ' Compares the current date with the same fixed end date given to the splash, and
            ' closes the form once a trial has passed it.
            If m_istrial = True And Date.Now > #1/30/2009# Then
                MsgBox("This trial application has expired." & vbCrLf & "Please contact Example Software Pty Ltd for a new version.")
                Me.Close()
            End If

        Catch ex As Exception
            ' Publishes the exception to the configured publishers before showing its message.
            ExceptionManager.Publish(ex)
            MsgBox(ex.Message)
        End Try

    End Sub

    Private Sub pbView_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pbView.Click
        Dim MDC As MDW.MDW
        MDC = New MDW.MDW
        Try
            Cursor.Current = Cursors.WaitCursor
            ' A date counts only when its picker is ticked; otherwise the field holds Nothing,
            ' which for Date is its default value.
            If dtTo.Checked Then
                m_ToDate = CDate(dtTo.Text)
            Else
                m_ToDate = Nothing
            End If
            If dtFrom.Checked Then
                m_FromDate = CDate(dtFrom.Text)
            Else
                m_FromDate = Nothing
            End If
            m_MultipleDays = True
            ' The path is checked too, so without version 3 an invalid path also brings up the
            ' message below.
            If Processor.validateSettings(m_FromDate, m_ToDate, efMDWPath.Text) Then
                ' Examples: To ticked and From unticked gives a warning about large results. Both
                ' unticked means yesterday, with m_MultipleDays False. Each No answer leaves
                ' before anything starts.
                If (m_ToDate <> Nothing) And (m_FromDate = Nothing) Then
                    If MsgBox("No starting date supplied. This may lead to large results. Do you wish to continue?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Warning") = MsgBoxResult.No Then
                        Exit Sub
                    End If
                ElseIf m_ToDate = Nothing And m_FromDate = Nothing Then
                    m_MultipleDays = False
                    If MsgBox("No dates supplied. Retrieving yesterdays results. Do you wish to continue?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Warning") = MsgBoxResult.No Then
                        Exit Sub
                    End If
                End If
                ' Two unset dates are also equal, so this line sets the single-day case for the
                ' same chosen day and for no dates at all.
                If m_ToDate = m_FromDate Then m_MultipleDays = False
                If (ckDiscuss.Checked = False) And (ckSeeComments.Checked = False) And (ckUrgent.Checked = False) Then
                    If MsgBox("No Selection Criteria set. This may lead to large results. Do you wish to continue?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Warning") = MsgBoxResult.No Then
                        Exit Sub
                    End If
                End If
                ' The worker reads these copies rather than the checkboxes.
                m_includeDiscussItems = ckDiscuss.Checked
                m_includeSeeCommentsItems = ckSeeComments.Checked
                m_includeUrgentItems = ckUrgent.Checked
                ' Order matters here. The report file is opened and given its header before the
                ' worker starts, and threadprocessResults writes the trailer and closes it.
                m_processingThread = New Thread(New ThreadStart(AddressOf threadProcedure))
                m_searching = True
                m_searchAborted = False
                m_processingThread.Name = "Processing Thread"
                Me.pbView.Enabled = False
                OpenReportFile()
                PopulateHTMLReportHeader(m_username, m_LicenceKey, Application.ProductName)
                runStartTime = DateTime.Now
                m_processingThread.Start()
                processingForm = New frmProcessing
                processingForm.StartPosition = FormStartPosition.CenterScreen
                processingForm.ProcessingLabel = "Processing"
                Me.sbpProcessing.Text = "Processing"
                Timer1.Start()
                ' ShowDialog blocks this handler until threadprocessResults closes the dialog;
                ' only then does the Finally re-enable the button. The Finally also runs on the
                ' Exit Sub paths above.
                processingForm.ShowDialog()

            Else
                If Not (MDC.isV3Installed) Then
                    MsgBox("From date must be before To date and path to Medical Director set.", MsgBoxStyle.Critical, "Invalid dates")
                End If
            End If
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            MsgBox(ex.Message)
        Finally
            Me.pbView.Enabled = True
        End Try


    End Sub

    ''' <summary>
    ''' Also called from frmMain_Load. Most values come from globals kept current by the checkbox
    ''' handlers, but the path and the doctor-name flag are read from their controls here.
    ''' </summary>
    Private Sub pbSaveSettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pbSaveSettings.Click
        'Save configuration settings
        Dim MDC As MDW.MDW
        Try
            MDC = New MDW.MDW
            gsPath = efMDWPath.Text
            gAbbreviateDrName = ckAbbreviateDrName.Checked
            SaveApplicationSetting("ApplicationSettings", "MDPath", gsPath)
            ' The email fields are written only when the email control's own save reports success.
            If UcEmailSetup1.saveSettings() Then
                SaveApplicationSetting("ApplicationSettings", "SMTPServer", UcEmailSetup1.SMTP)
                SaveApplicationSetting("ApplicationSettings", "To", UcEmailSetup1.Recipient)
                SaveApplicationSetting("ApplicationSettings", "CC", UcEmailSetup1.cc)
                SaveApplicationSetting("ApplicationSettings", "BCC", UcEmailSetup1.bcc)
                SaveApplicationSetting("ApplicationSettings", "From", UcEmailSetup1.from)
                SaveApplicationSetting("ApplicationSettings", "Subject", UcEmailSetup1.Subject)
                SaveApplicationSetting("ApplicationSettings", "SendEmail", UcEmailSetup1.EnableSend)

            End If

            SaveApplicationSetting("ApplicationSettings", "IncludeDiscussItems", gIncludeDiscussItems)
            SaveApplicationSetting("ApplicationSettings", "IncludeSeeCommentsItems", gIncludeSeeCommentsItems)
            SaveApplicationSetting("ApplicationSettings", "IncludeUrgentItems", gIncludeUrgentItems)
            SaveApplicationSetting("ApplicationSettings", "AbbreviateDrName", gAbbreviateDrName)
            SaveApplicationSetting("ApplicationSettings", "AbbreviateRecallReason", gAbbreviateRecallReason)
            SaveApplicationSetting("ApplicationSettings", "Printer", gsPrinter)
            SaveApplicationSetting("ApplicationSettings", "PrintReport", gPrintReport)
            SaveApplicationSetting("ApplicationSettings", "ConfigurationID", UcConfigurations1.SelectedConfigurationID)
            SaveApplicationSetting("ApplicationSettings", "CheckMedicareNumber", m_CheckMedicareNumber)
            SaveApplicationSetting("ApplicationSettings", "CheckPatientNames", m_CheckPatientNames)
            SaveApplicationSetting("ApplicationSettings", "CheckDOB", m_CheckDOB)
            SaveApplicationSetting("ApplicationSettings", "AddPatientNote", m_AddPatientNote)

            UcSchedule1.saveTaskSettings()


            If MDC.isV3Installed Then
                lblDBPath.Text = "Medical Director Database: " & UcConfigurations1.SelectedConfigurationDescription
            End If
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            ' Re-raised as error 2007 so the caller sees the failure; the wait cursor is reset
            ' either way.
            Err.Raise(2007, "Save settings", "Unable to save settings - " & ex.Message)
        Finally
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    Private Sub pbBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pbBrowse.Click
        FolderBrowserDialog1.SelectedPath = efMDWPath.Text
        If FolderBrowserDialog1.ShowDialog = DialogResult.OK Then
            Me.efMDWPath.Text = FolderBrowserDialog1.SelectedPath
        End If
    End Sub

    Private Sub efMDWPath_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles efMDWPath.TextChanged
    End Sub

    ''' <summary>
    ''' Accepts the typed path only when the directory exists; otherwise it warns and puts back the
    ''' last accepted gsPath.
    ''' </summary>
    Private Sub efMDWPath_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles efMDWPath.Leave
        'verify that the directory exists

        If System.IO.Directory.Exists(efMDWPath.Text) Then
            gsPath = efMDWPath.Text
            Exit Sub
        End If
        MsgBox("Medical Director Database Directory not Found. - " & efMDWPath.Text, MsgBoxStyle.Exclamation, "Error")
        Me.efMDWPath.Text = gsPath
    End Sub

    ''' <summary>
    ''' Keeps the global in step so pbSaveSettings_Click stores the current choice.
    ''' </summary>
    Private Sub ckDiscuss_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ckDiscuss.CheckedChanged
        gIncludeDiscussItems = ckDiscuss.Checked
    End Sub

    Private Sub ckUrgent_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ckUrgent.CheckedChanged
        gIncludeUrgentItems = ckUrgent.Checked
    End Sub


    Private Sub ckSeeComments_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ckSeeComments.CheckedChanged
        gIncludeSeeCommentsItems = ckSeeComments.Checked
    End Sub

    Private Sub ckAbbreviateDrName_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ckAbbreviateDrName.CheckedChanged
        gAbbreviateDrName = ckAbbreviateDrName.Checked
    End Sub

    Private Sub ResultsAborted(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.pbView.Enabled = True
        Cursor.Current = Cursors.Default
    End Sub



    Private Sub ckAbbreviateRecallReason_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ckAbbreviateRecallReason.CheckedChanged
        gAbbreviateRecallReason = ckAbbreviateRecallReason.Checked
    End Sub

    ''' <summary>
    ''' Stops a running search before the form goes, so the worker does not outlive the window it
    ''' reports to.
    ''' </summary>
    Private Sub frmMain_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        If Not IsNothing(m_processingThread) Then
            If m_processingThread.IsAlive Then
                m_processingThread.Abort()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Adds one dot per tick to the status text as a progress sign while a search runs;
    ''' pbView_Click starts the timer and threadprocessResults stops it.
    ''' </summary>
    Private Sub Timer1_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles Timer1.Elapsed
        Me.sbpProcessing.Text &= "."
    End Sub

    Public m_onProcessingComplete As System.EventHandler
    ''' <summary>
    ''' Runs on the worker thread. m_body is cleared first and assigned only when processing
    ''' succeeds, so a failed search shows no results from an earlier one.
    ''' </summary>
    Public Sub threadProcedure()

        m_body = Nothing
        Try

            ' The data set for the chosen dates, flags and configuration is turned into one text
            ' body of result lines.
            Dim ds As DataSet = Processor.populatePathDS(m_FromDate, m_ToDate, m_includeDiscussItems, m_includeSeeCommentsItems, m_includeUrgentItems, UcConfigurations1.SelectedConfigurationID)
            m_body = ProcessResults(ds, m_MultipleDays, UcConfigurations1.SelectedConfigurationID)


        Catch ex As Exception
            MsgBox("Thread Procedure " & ex.Message)
            Timer1.Stop()
        Finally
            ' In the Finally so that completion runs on success and failure alike; without it the
            ' processing dialog would never close.
            Me.BeginInvoke(m_onProcessingComplete, New Object() {Me, System.EventArgs.Empty})

        End Try

    End Sub

    Private Sub OnResultsComplete(ByVal sender As Object, ByVal e As EventArgs)

        RaiseEvent ResultsComplete(sender, e)


    End Sub

    ''' <summary>
    ''' Runs on the UI thread through ResultsComplete, after the worker has finished.
    ''' </summary>
    Public Sub threadprocessResults( _
           ByVal sender As Object, ByVal e As System.EventArgs)
        Dim delim As Char = Chr(13)
        Dim items As String()
        Dim results As frmView
        Try
            results = New frmView
            ' Closing the dialog releases the ShowDialog call in pbView_Click.
            processingForm.Close()
            UpdateRunTimes(runStartTime, DateTime.Now, BackupReport)
            If IsNothing(m_body) Then
                'no items to list
            Else
                ' The body is split on carriage returns, and each piece loses its first character.
                ' For example, "xA" & Chr(13) & "xB" lists "A" and "B". An empty piece makes
                ' Substring(1) throw, which goes to the Catch.
                items = m_body.Split(delim)
                For i As Integer = 0 To items.Length - 1
                    results.lbResults.Items.Add((items(i).Substring(1)))
                Next
            End If
            ' Pairs with OpenReportFile and PopulateHTMLReportHeader in pbView_Click.
            outputHTMLTrailer()
            CloseReportFile()
            Timer1.Stop()
            Me.sbpProcessing.Text = "Ready"
            Me.pbView.Enabled = True
            results.ShowDialog()
        Catch ex As Exception
            ' Raised from a UI event handler; the report is finished and closed, and the timer
            ' stopped, first.
            outputHTMLTrailer()
            CloseReportFile()
            Timer1.Stop()
            Err.Raise(2101, "Thread Process Results ", ex.Message)
        End Try
    End Sub

    Private Sub mniCheckWeb_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mniCheckWeb.Click
        Dim PathToResults As String
        Try
            ' Appends a fixed page path to m_wwwHost; Process.Start opens the address with the
            ' shell's default handler.
            PathToResults = m_wwwHost & "MDResultRecalls/rrUpdates.htm"

            Process.Start(PathToResults)
        Catch ex As Exception
            MsgBox("Error connecting to web - " & ex.Message, MsgBoxStyle.Information, "Error")
        End Try
    End Sub

    ''' <summary>
    ''' The printer button and label are enabled only while printing is on, and the choice is kept
    ''' in gPrintReport for saving.
    ''' </summary>
    Private Sub ckPrintReport_CheckedChanged_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ckPrintReport.CheckedChanged
        Me.pbPrinter.Enabled = CType(sender, CheckBox).Checked
        Me.lblPrinter.Enabled = CType(sender, CheckBox).Checked
        gPrintReport = CType(sender, CheckBox).Checked
    End Sub

    Private Sub pbPrinter_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pbPrinter.Click
        ' A new PrinterSettings starts the dialog on the default printer; the chosen name goes to
        ' gsPrinter, which pbSaveSettings_Click stores.
        Dim printerSetup As PrinterSettings = New PrinterSettings
        Me.PrintDialog1.PrinterSettings = printerSetup
        If Me.PrintDialog1.ShowDialog = DialogResult.OK Then

            Me.lblPrinter.Text = Me.PrintDialog1.PrinterSettings.PrinterName
            gsPrinter = Me.PrintDialog1.PrinterSettings.PrinterName
        End If
    End Sub

    Private Sub mniRegisterApplication_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mniRegisterApplication.Click
        ' An already licensed user must confirm before the registration dialog opens again.
        If Not m_isLicenced Then
            RegisterApplication()
        Else
            If MsgBox("This application is already registered. Do you wish to alter the registration details?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Already Registered") = MsgBoxResult.No Then
                Exit Sub
            End If
            RegisterApplication()
        End If
    End Sub


    ''' <summary>
    ''' State changes only when the dialog reports a registration. The name and key are then saved
    ''' at once rather than waiting for the next settings save.
    ''' </summary>
    Private Sub RegisterApplication()
        Dim rApp As pcRegisterApplication = New pcRegisterApplication
        rApp.wwwHost = m_wwwHost
        rApp.PurchaseLink = m_wwwHost & m_purchaselink
        rApp.ApplicationName = Application.ProductName
        rApp.ShowDialog()
        If rApp.isRegistered Then
            m_istrial = False
            m_isLicenced = rApp.isRegistered
            m_username = rApp.UserName
            m_LicenceKey = rApp.LicenceKey
            m_LicenceDescription = "Registered to " & m_username
            SaveApplicationSetting("ApplicationSettings", "UserName", m_username)
            SaveApplicationSetting("ApplicationSettings", "LicenceKey", m_LicenceKey)
        End If
    End Sub

    Private Sub ckCheckMCNumber_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ckCheckMCNumber.CheckedChanged
        m_CheckMedicareNumber = CType(sender, CheckBox).Checked
    End Sub

    Private Sub ckCheckPatientNames_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ckCheckPatientNames.CheckedChanged
        m_CheckPatientNames = CType(sender, CheckBox).Checked
    End Sub

    Private Sub ckCheckDOB_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ckCheckDOB.CheckedChanged
        m_CheckDOB = CType(sender, CheckBox).Checked
    End Sub

    Private Sub ckAddPatientNote_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ckAddPatientNote.CheckedChanged
        m_AddPatientNote = CType(sender, CheckBox).Checked
    End Sub

    Private Sub mniRemovePathComments_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mniRemovePathComments.Click
        If MsgBox("Are you sure you want to remove all Pathlogy Comments from PracSoft notes?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Confirmation") = MsgBoxResult.Yes Then
            ' Uses the configuration currently selected on the Setup tab.
            RemoveExistingPathologyPatientNotes(UcConfigurations1.SelectedConfigurationID)
            MsgBox("Update Complete", MsgBoxStyle.Information, "Completed")
        End If
    End Sub

    Private Sub mniViewPathComments_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mniViewPathComments.Click
        Dim view As frmViewPathologyComments
        view = New frmViewPathologyComments
        view.ShowDialog()
    End Sub

    Private Sub UcConfigurations1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UcConfigurations1.Load
        ' Records the configuration selected when the control loads; frmMain_Load passes
        ' m_ConfigurationID to setID.
        m_ConfigurationID = UcConfigurations1.SelectedConfigurationID
    End Sub
End Class
