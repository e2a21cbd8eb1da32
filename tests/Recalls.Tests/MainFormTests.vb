''' <summary>
''' frmMain behind the licence check: the wiring its Load does once the licence is settled, then
''' View and Save Settings as the buttons run them.
''' </summary>
<Collection("Forms")>
Public Class MainFormTests

    ''' <summary>
    ''' Binds a non-public instance method of the form, looked up by name, into an EventHandler, so
    ''' a test can call or unhook a handler without a button press.
    ''' </summary>
    Private Shared Function Handler(ByVal form As frmMain, ByVal name As String) As EventHandler
        Return CType([Delegate].CreateDelegate(GetType(EventHandler), form,
            GetType(frmMain).GetMethod(name, BindingFlags.Instance Or BindingFlags.NonPublic)), EventHandler)
    End Function

    ''' <summary>
    ''' Calls the named handler with the form as sender, as a click would.
    ''' </summary>
    Private Shared Sub Click(ByVal form As frmMain, ByVal name As String)
        Handler(form, name)(form, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Counts the PDFs under $HOME/PDF, giving 0 while that folder does not exist yet.
    ''' </summary>
    Private Shared Function PdfCount() As Integer
        Dim folder As String = Path.Combine(Environment.GetEnvironmentVariable("HOME"), "PDF")
        Return If(Directory.Exists(folder), Directory.GetFiles(folder, "*.pdf").Length, 0)
    End Function

    <Fact>
    Public Sub ViewSearchesTheChosenDatabaseListsAndPrintsTheResultsAndSaveKeepsTheChoice()
        Using host As New TestHost(True, "Main surgery", "Branch"), main As New frmMain()
            TestHost.AddVersion3Patients(host.Database(2))
            ' Reading Handle creates the native windows of the form and both pickers although the
            ' form is never shown.
            For Each window As Control In {main, main.dtFrom, main.dtTo}
                Dim handle As IntPtr = window.Handle
            Next
            ' Load is never run in this test, so the test makes that wiring itself before View is
            ' clicked.
            variables.mainForm = main
            main.m_onProcessingComplete = Handler(main, "OnResultsComplete")
            AddHandler main.ResultsComplete, AddressOf main.threadprocessResults
            ' With the PDF printer, the print click is expected to leave one more file in the PDF
            ' folder.
            Processor.gsPrinter = "PDF"
            Dim pdfsBefore As Integer = PdfCount()

            main.dtFrom.Value = New Date(2026, 3, 5)
            main.dtFrom.Checked = True
            main.dtTo.Value = New Date(2026, 3, 6)
            main.dtTo.Checked = True
            main.ckDiscuss.Checked = True
            main.ckUrgent.Checked = True
            ' Configuration 2 is Branch, the database that holds the added patients.
            main.UcConfigurations1.setID(2)
            Dim results As String() = Nothing
            Dim printInside As Boolean = False
            Dim unexpected As String = ""
            ' The processing form is left open; any other modal that is not the results view is
            ' closed and its type recorded so the test can fail on it.
            Using viewer As New Ticker(Sub(dialog)
                                           Dim view As frmView = TryCast(dialog, frmView)
                                           If view Is Nothing And Not TypeOf dialog Is frmProcessing Then
                                               unexpected &= dialog.GetType().Name & " "
                                               dialog.Close()
                                           End If
                                           If view Is Nothing Then Exit Sub
                                           results = view.lbResults.Items.Cast(Of String)().ToArray()
                                           ' The print button's bounds are checked against the
                                           ' view's client area before it is clicked.
                                           printInside = view.ClientRectangle.Contains(view.pbPrint.Bounds)
                                           view.pbPrint.PerformClick()
                                           view.Close()
                                       End Sub)
                ' The search and its dialogs run inside this call, and the ticker acts in them
                ' while it waits.
                Click(main, "pbView_Click")
            End Using

            Assert.Equal("", unexpected)
            Assert.True(printInside, "Print lies outside the results window")
            Assert.Equal("Processing", main.processingForm.lblProcessing.Text)
            ' Entry 0 is the heading built from the checked range; entries 2 and 3 are the two
            ' patients found.
            Assert.Equal("For tests checked from 5/03/2026 up to 6/03/2026", results(0))
            Assert.StartsWith("SMITH,John2/04/1960", results(2))
            Assert.StartsWith("JONES,Maree20/11/1975", results(3))
            Dim html As String = File.ReadAllText(Path.Combine(host.Folder, "MD Results.htm"))
            Assert.Contains("<td class='ReturnUrgently'>SMITH,John</td>", html)
            Assert.Contains("<!--patientCount-->2<", html)
            Assert.Contains("<!--hcnDB-->" & host.Database(1) & "<", html)
            Assert.Contains("End of Report", html)
            ' Printing finishes after the view closes, so the folder is polled up to 100 times at
            ' 200 ms, about 20 seconds, and then exactly one new PDF is required.
            For i As Integer = 1 To 100
                If PdfCount() > pdfsBefore Then Exit For
                Threading.Thread.Sleep(200)
            Next
            Assert.Equal(pdfsBefore + 1, PdfCount())

            ' Save Settings is expected to store the chosen configuration, 2, and the urgent tick.
            Click(main, "pbSaveSettings_Click")
            Assert.Equal(2, TestHost.GetValue(TestHost.SettingsKey & "\ApplicationSettings", "ConfigurationID"))
            Assert.Equal("True", TestHost.GetValue(TestHost.SettingsKey & "\ApplicationSettings", "IncludeUrgentItems"))

            ' A second search that fails, here on a database that has gone, lists nothing of the first.
            File.Delete(host.Database(2))
            results = Nothing
            ' This ticker records the list of any results view and closes every modal except the
            ' processing form.
            Using viewer As New Ticker(Sub(dialog)
                                           If TypeOf dialog Is frmView Then results = CType(dialog, frmView).lbResults.Items.Cast(Of String)().ToArray()
                                           If Not TypeOf dialog Is frmProcessing Then dialog.Close()
                                       End Sub)
                Click(main, "pbView_Click")
            End Using
            ' Assert.Empty fails on Nothing, so this also requires that the results view opened.
            Assert.Empty(results)
        End Using
    End Sub

    <Fact>
    Public Sub OnVersion2AnUnknownDatabaseFolderIsRefusedAndBrowseLiesOnTheSetupTab()
        Dim messages As Integer = 0
        Using host As New TestHost(False), main As New frmMain(), closer As New Ticker(Sub(dialog)
                                                                                          messages += 1
                                                                                          dialog.Close()
                                                                                      End Sub)
            ' Shown as a user sees it, behind the licence check that Load holds.
            RemoveHandler main.Load, Handler(main, "frmMain_Load")
            main.UcConfigurations1.Visible = False
            main.Show()
            ' The Setup tab is selected first so the Browse button's bounds are checked on the
            ' page that holds it.
            main.TabControl1.SelectedTab = main.tpSetup
            Assert.True(main.tpSetup.ClientRectangle.Contains(main.pbBrowse.Bounds), "Browse lies outside the Setup tab")

            ' Text is set while the path box has focus, and moving focus to Browse validates it:
            ' the host folder passes silently, the missing folder is refused.
            For Each folder As String In {host.Folder, Path.Combine(host.Folder, "missing")}
                main.efMDWPath.Select()
                main.efMDWPath.Text = folder
                main.pbBrowse.Select()
            Next
            ' Only the missing folder gives a message, and the box goes back to the last accepted
            ' folder.
            Assert.Equal(1, messages)
            Assert.Equal(host.Folder, main.efMDWPath.Text)
        End Using
    End Sub

    <Fact>
    Public Sub PathologyCommentsAreListedAndRemovedInTheChosenDatabase()
        ' Any modal with a Yes button (the & mnemonic stripped) is answered Yes; one without is
        ' closed.
        Using host As New TestHost(True, "Main surgery", "Branch"), main As New frmMain(), answer As New Ticker(Sub(dialog)
                                                                                                                 Dim yes As Button = dialog.Controls.OfType(Of Button)().FirstOrDefault(Function(b) b.Text.Replace("&", "") = "Yes")
                                                                                                                 If yes Is Nothing Then dialog.Close() Else yes.PerformClick()
                                                                                                             End Sub)
            TestHost.AddVersion3Patients(host.Database(2))
            variables.mainForm = main
            ' Loaded on the first configuration, behind the licence check; then Branch is chosen.
            RemoveHandler main.Load, Handler(main, "frmMain_Load")
            main.UcConfigurations1.setID(1)
            main.Show()
            main.TabControl1.SelectedTab = main.tpSetup
            ' Picking Branch after the form loaded on configuration 1 checks that the comments
            ' follow the current choice.
            CType(main.UcConfigurations1.Controls("cbDatabases"), ComboBox).SelectedIndex = 1
            Using comments As New frmViewPathologyComments()
                comments.Show()
                Dim table As DataTable = CType(comments.dgComments.DataSource, DataTable)
                ' Only one patient in Branch has a pathology comment.
                Assert.Equal({"JONES"}, table.Rows.Cast(Of DataRow)().Select(Function(r) CStr(r("Surname"))).ToArray())
                Assert.Contains("#Check Patient DOB. Old#", CStr(table.Rows(0)("Comments")))
            End Using

            ' The removal's confirmation is answered Yes by the ticker, after which patient 2's
            ' notes must keep only their remaining text.
            main.mniRemovePathComments.PerformClick()
            Assert.Equal("Prefers mornings", TestHost.Scalar(host.Database(2), "SELECT GENERAL_NOTES FROM PS_PATIENT_BILLING WHERE PATIENT_ID = 2"))
        End Using
    End Sub
End Class
