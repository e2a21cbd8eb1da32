''' <summary>
''' The report: ProcessResults on a search, with its checks, counts, bookmarks and patient notes.
''' </summary>
<Collection("Processor")>
Public Class ReportTests

    ''' <summary>
    ''' Sets the module fields that ProcessResults reads for the Medicare, name and DOB checks and
    ''' for shortening doctor names and recall reasons. They stay set for later tests, so any test
    ''' that changes them puts them back.
    ''' </summary>
    Private Shared Sub SetChecks(ByVal checks As Boolean, ByVal abbreviate As Boolean)
        m_CheckMedicareNumber = checks
        m_CheckPatientNames = checks
        m_CheckDOB = checks
        gAbbreviateDrName = abbreviate
        gAbbreviateRecallReason = abbreviate
    End Sub

    ''' <summary>
    ''' Wraps ProcessResults the way a real run does: the report file is opened and given its header
    ''' first, and the trailer is written and the file closed afterwards. The file is read only
    ''' after CloseReportFile, so the returned HTML includes the trailer. The plain-text report is
    ''' the return value.
    ''' </summary>
    Private Shared Function Report(ByVal ds As DataSet, ByVal multipleDays As Boolean, ByVal configurationID As Integer, ByRef html As String) As String
        OpenReportFile()
        PopulateHTMLReportHeader("", "", "Processor")
        Dim result As String = ProcessResults(ds, multipleDays, configurationID)
        outputHTMLTrailer()
        CloseReportFile()
        html = File.ReadAllText(HTMLFileName)
        Return result
    End Function

    <Fact>
    Public Sub ProcessResultsReportsTheRowsWarningsAndCountsAndNotesThePatients()
        ' A version 3 host with one configuration, so configuration 1 reads Database(1), which
        ' holds the seeded patients.
        Using host As New TestHost(True, "Main surgery")
            TestHost.AddVersion3Patients(host.Database(1))
            SetChecks(True, False)
            m_AddPatientNote = True
            Dim html As String = ""
            ' All three notation flags are False, so every result in the two-day window comes
            ' back. multipleDays True gives the heading that names both the from date and the
            ' up-to date.
            Dim text As String = Report(populatePathDS(New Date(2026, 3, 5), New Date(2026, 3, 6), False, False, False, 1), True, 1, html)
            ' Reset straight after the run, before any assertion can fail, so the module field is
            ' never left set for the next test.
            m_AddPatientNote = False

            ' The text result: heading, then one line a row.
            Dim lines() As String = text.Split({vbNewLine}, StringSplitOptions.None)
            Assert.Equal(" For tests checked from 5/03/2026 up to 6/03/2026", lines(0))
            Assert.StartsWith(" Patient                 Checked     Phone Number  Checked By", lines(1))
            Assert.StartsWith("SMITH,John2/04/196005/03/2026  0298765432    Dr. John A. Brown        Return Urgently  FBC", lines(2))
            ' A code other than N, R or D is shown as it stands, not as the row before's reason.
            Assert.Contains("Dr Ann Lee               X                ESR", lines(6))
            ' The expiry notice sits at a fixed index after the five rows, so adding a seeded row
            ' in the window moves it.
            Assert.Equal("This trial application will expire on 30/01/2009", lines(9))

            ' The HTML report: rows in their classes, warnings, and the counts at their bookmarks.
            Assert.Contains("<td class='ReturnUrgently'>SMITH,John</td>", html)
            ' Patient 2's row carries the D notation, so its cell gets the Discuss class. Its
            ' three warnings come from the pathology Medicare number, first name and DOB each
            ' differing from the patient table.
            Assert.Contains("<td class='Discuss'>JONES,Maree</td>", html)
            ' The apostrophe in the warning text is written HTML-encoded as &#39;.
            Assert.Contains("JONES,Maree Warning: MD Medicare Number - 3123456789 doesn&#39;t match Pathology Medicare Number - 3999999999", html)
            Assert.Contains("JONES,Maree Warning: Pathology Firstname Maree doesn&#39;t match Medical Director Firstname - MARY", html)
            Assert.Contains("JONES,Maree Warning: Pathology DOB 21/11/1975 doesn&#39;t match Medical Director DOB - 20/11/1975", html)
            ' Patient 1's numbers differ only after the ninth character, and patient 3 differs
            ' only in surname spacing, extra given names and the last Medicare digit. Patient 5's
            ' pathology DOB is the 1/1/1800 placeholder, so none of these three get a warning.
            Assert.DoesNotContain("SMITH,John Warning", html)
            Assert.DoesNotContain("MACDONALD,Ann Marie Warning", html)
            Assert.DoesNotContain("GREEN,Zoe Warning", html)
            Assert.Contains("<!--processingDates--> For tests checked from 5/03/2026 up to 6/03/2026<", html)
            ' Five patients fall in the window. The urgent, discuss and see-comments counts add up
            ' to four, and in this run the mismatch bookmark carries text.
            Assert.Contains("<!--patientCount-->5<", html)
            Assert.Contains("<!--returnUrgentlyCount-->1<", html)
            Assert.Contains("<!--discussCount-->1<", html)
            Assert.Contains("<!--seeCommentsCount-->2<", html)
            Assert.Contains("<!--patientCountMismatch-->Total count mismatch.<", html)
            ' The hcnDB bookmark holds the database path that TestHost registered as the server.
            Assert.Contains("<!--hcnDB-->" & host.Database(1) & "<", html)
            ' The trailer is the last thing written, and each line ends with Environment.NewLine.
            Assert.EndsWith("End of Report</p>" & Environment.NewLine & " </body>  </html>" & Environment.NewLine, html)
            ' The log file gets the reason cell as well as the report.
            Assert.Contains("<td class='ReturnUrgently'>Return Urgently </td>", File.ReadAllText(LogFileName))

            ' Each flagged patient's note gets its warnings between # markers, in place of an old block.
            Assert.Equal("Prefers mornings" & vbNewLine & "#Check Patient Medicare Number. Last pathology result had: 3999999999" & vbNewLine &
                         "Check Patient Firstname. Last pathology result had: MAREE" & vbNewLine &
                         "Check Patient DOB. Last pathology result had: 21/11/1975" & vbNewLine & "#", GetPatientNote("2", 1))
            ' Patient 1 raised no warning, so its note is left exactly as stored.
            Assert.Equal("Allergic to penicillin", GetPatientNote("1", 1))
        End Using
    End Sub

    <Fact>
    Public Sub AbbreviatedReportsShortenReasonsAndDoctorsAndReportNoRecallsWhenEmpty()
        Using host As New TestHost(True, "Main surgery")
            TestHost.AddVersion3Patients(host.Database(1))
            SetChecks(False, True)
            Dim html As String = ""
            ' The first and third flags pick only the D and R rows. Abbreviation keeps the
            ' doctor's title without its dot, the first initial and the surname, and cuts the
            ' reason to initials, so Return Urgently becomes R.U.
            Dim text As String = Report(populatePathDS(New Date(2026, 3, 5), New Date(2026, 3, 6), True, False, True, 1), False, 1, html)
            Assert.Contains("  0298765432    Dr J Brown     R.U.  FBC", text)
            Assert.Contains("Dr A Lee       D     LFT", text)
            Assert.Contains("Checked By     R.R.  Test Name", text)
            ' Only the D and R rows are selected and the checks are off, so the category counts
            ' cover every row and the mismatch bookmark stays empty.
            Assert.Contains("<!--patientCountMismatch--><", html)

            ' A window with no results gives the no-recalls line and a zero patient count.
            text = Report(populatePathDS(New Date(2020, 1, 1), New Date(2020, 1, 1), False, False, False, 1), False, 1, html)
            Assert.Contains("No new patient recalls required.", text)
            Assert.Contains("<!--patientCount-->0<", html)
            ' Puts the checks back on and abbreviation off, since these module fields carry over
            ' to later tests.
            SetChecks(True, False)
        End Using
    End Sub

    ''' <summary>
    ''' Builds a one-row table holding only the columns the check functions read. Nothing for a
    ''' Medicare number or the pathology DOB becomes DBNull, as a missing database value would;
    ''' MDDOB is always set.
    ''' </summary>
    Private Shared Function PathologyRow(ByVal pathName As String, ByVal surname As String, ByVal firstName As String, ByVal pathMedicare As Object, ByVal mdMedicare As Object, ByVal pathDOB As Object, ByVal mdDOB As Date) As DataRow
        Dim table As New DataTable()
        For Each column As String In {"Patname", "MDSurname", "MDFirstName", "PathologyMedicareNumber", "PracsoftMedicareNumber"}
            table.Columns.Add(column, GetType(String))
        Next
        table.Columns.Add("DOB", GetType(Date))
        table.Columns.Add("MDDOB", GetType(Date))
        Return table.Rows.Add(pathName, surname, firstName, If(pathMedicare, DBNull.Value), If(mdMedicare, DBNull.Value), If(pathDOB, DBNull.Value), mdDOB)
    End Function

    <Fact>
    Public Sub ChecksCompareOnlyWhatTheRulesSay()
        Using host As New TestHost(True, "Main surgery")
            Dim note As String
            Dim dob As New Date(1980, 1, 1)
            ' The checks are called with the report file open, and it is closed once they are
            ' done.
            OpenReportFile()

            ' Medicare: only the first nine of ten characters count; short or missing numbers are skipped.
            note = "" : checkMedicareNumbers(PathologyRow("A,B", "A", "B", "4123456780", "4123 45678 9 1", dob, dob), note) : Assert.Equal("", note)
            ' A nine-character pathology number is too short to compare, so no warning is raised
            ' even though its leading digit differs.
            note = "" : checkMedicareNumbers(PathologyRow("A,B", "A", "B", "412345678", "5123456789", dob, dob), note) : Assert.Equal("", note)
            ' A DBNull pathology number is skipped.
            note = "" : checkMedicareNumbers(PathologyRow("A,B", "A", "B", Nothing, "5123456789", dob, dob), note) : Assert.Equal("", note)
            ' Both numbers have ten characters and differ within the first nine (4 against 5), so
            ' the note quotes the pathology number.
            note = "" : checkMedicareNumbers(PathologyRow("A,B", "A", "B", "4123456789", "5123456789", dob, dob), note)
            Assert.Equal("Check Patient Medicare Number. Last pathology result had: 4123456789", note)

            ' Names: surnames ignore case and spaces; given names match on the first word.
            note = "" : checkPatientName(PathologyRow("Mac Donald,John Paul", "MACDONALD", "John", Nothing, Nothing, dob, dob), note) : Assert.Equal("", note)
            ' Both the surname and the first name differ. Each mismatch adds its own upper-case
            ' line, and the lines are joined by vbNewLine.
            note = "" : checkPatientName(PathologyRow("Smyth,Jon", "SMITH", "John", Nothing, Nothing, dob, dob), note)
            Assert.Equal("Check Patient Surname. Last pathology result had: SMYTH" & vbNewLine & "Check Patient Firstname. Last pathology result had: JON", note)
            ' A pathology name with no comma has no given name to compare, so it raises no
            ' warning.
            note = "" : checkPatientName(PathologyRow("SMITH", "SMITH", "John", Nothing, Nothing, dob, dob), note) : Assert.Equal("", note)
            ' A missing first name on the patient side still counts as a mismatch against the
            ' pathology given name.
            note = "" : checkPatientName(PathologyRow("SMITH,John", "SMITH", Nothing, Nothing, Nothing, dob, dob), note)
            Assert.Equal("Check Patient Firstname. Last pathology result had: JOHN", note)

            ' DOB: a missing DOB and the placeholder dates 1/1/1800 and 30/12/1899 are not compared.
            note = "" : checkDOB(PathologyRow("A,B", "A", "B", Nothing, Nothing, Nothing, dob), note) : Assert.Equal("", note)
            ' The 1/1/1800 placeholder is never compared.
            note = "" : checkDOB(PathologyRow("A,B", "A", "B", Nothing, Nothing, #1/1/1800#, dob), note) : Assert.Equal("", note)
            ' Neither is 30/12/1899.
            note = "" : checkDOB(PathologyRow("A,B", "A", "B", Nothing, Nothing, #12/30/1899#, dob), note) : Assert.Equal("", note)
            ' A DOB one day off is reported in the short d/MM/yyyy form.
            note = "" : checkDOB(PathologyRow("A,B", "A", "B", Nothing, Nothing, dob.AddDays(1), dob), note)
            Assert.Equal("Check Patient DOB. Last pathology result had: 2/01/1980", note)
            CloseReportFile()

            ' Middle initials are dropped. A single word has no title or initial to cut and is
            ' returned unchanged.
            Assert.Equal("Dr J Smith", AbbreviateDrName("Dr. John A. Smith"))
            Assert.Equal("Lee", AbbreviateDrName("Lee"))
            ' The text from one # to the next, both markers included, is cut out, and the spaces
            ' around it stay. A # with no closing # leaves the text as it is.
            Assert.Equal("abc  def", RemoveExistingPathologyNote("abc #x# def"))
            Assert.Equal("#abc", RemoveExistingPathologyNote("#abc"))
        End Using
    End Sub
End Class
