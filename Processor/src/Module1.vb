' Turns a DataSet of pathology recall rows into two reports: a fixed-width text listing, returned
' as a string for printing or emailing, and an HTML table in a file copied from a template. While
' doing this it compares each row's pathology details with the practice record and can write a
' note back to the patient. AddReportEntry is the funnel for all report output. It adds a
' timestamped line to BackupReport, then writes the HTML through addHTMLReportEntry, either as raw
' markup, as a formatted row, or inserted after a bookmark comment through insertAtHTMLBookmark.
' Finally OutputToFile copies the next BackupReport line to the text log. The module-level writers
' sr and hr, BackupReport and the settings fields are shared by every routine.
' RetrieveAllApplicationSettings and OpenReportFile must run before ProcessResults or any
' AddReportEntry call, and outputHTMLTrailer and CloseReportFile end a run.
Imports MDW.MDW
Imports System.Media
Imports System.IO
Imports Microsoft.ApplicationBlocks.ExceptionManagement
Imports Microsoft.VisualBasic.FileIO
Imports Microsoft.Win32
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Drawing.Printing
Imports CynorenComputing.ApplicationForms

''' <summary>
''' Members of a Module are shared across the process, so every field below is global state that any
''' caller can read or change between calls.
''' </summary>
Public Module Module1
    ''' <summary>
    ''' Declared WithEvents so that PrintDocument_PrintPage receives a PrintPage event for each page
    ''' while PrintReport's Print call runs.
    ''' </summary>
    Friend WithEvents PrintDocument As New Printing.PrintDocument
    Public sr As StreamWriter
    ''' <summary>
    ''' AddReportEntry appends each report line here in order, or inserts it at index 0 when
    ''' InsertAtStart is set. OutputToFile and addHTMLReportEntry then read entries back from this
    ''' list by position.
    ''' </summary>
    Public BackupReport As New ArrayList 'to back stop the reports in case of file access issues.
    ''' <summary>
    ''' The path is relative, so it resolves against the current working directory. OpenReportFile
    ''' deletes and recreates this file at the start of each run.
    ''' </summary>
    Public Const LogFileName As String = "MD Results.txt"
    ''' <summary>
    ''' AddReportEntry places this marker after the timestamp of error entries. addHTMLReportEntry
    ''' strips it again, together with the tabs around it, before writing the HTML.
    ''' </summary>
    Private Const cErrorString As String = "* Error *"

    ''' <summary>
    ''' Created by copying "report template.htm". The bookmark comments in that template are where
    ''' insertAtHTMLBookmark places header values and counts.
    ''' </summary>
    Public Const HTMLFileName As String = "MD Results.htm"
    ''' <summary>
    ''' Opened in append mode by OpenHTMLFile, and closed and reopened by addHTMLReportEntry and
    ''' insertAtHTMLBookmark as entries are written.
    ''' </summary>
    Public hr As StreamWriter 'file handle for html version of report

    'Application properties
    Public gsPath As String


    Public gsDatabase As String = ""

    ''' <summary>
    ''' These mail, printer and date settings start unset and are filled from the registry by
    ''' RetrieveAllApplicationSettings. Any setting whose registry value is absent ends up as
    ''' Nothing, or as the type's default for the Date fields.
    ''' </summary>
    Public gsSMTPServer As String
    Public gsTo As String
    Public gsCC As String
    Public gsBCC As String
    Public gsFrom As String
    Public gsPrinter As String
    Public gsSubject As String
    Public gFromDate As Date
    Public gToDate As Date
    Public gSendEmail As Boolean
    Public gIncludeDiscussItems As Boolean
    Public gIncludeSeeCommentsItems As Boolean
    Public gIncludeUrgentItems As Boolean
    Public gAbbreviateDrName As Boolean
    Public gAbbreviateRecallReason As Boolean
    Public gPrintReport As Boolean
    Public gDateSelectionComment As String
    ''' <summary>
    ''' ProcessResults appends an expiry notice to the returned text when m_istrial is set and today
    ''' is within 30 days of this date, or past it.
    ''' </summary>
    Public Const gcExpiryDate As Date = #1/30/2009#
    Public m_wwwHost As String

    Public Const c_LocalHost As String = "http://localhost/vendorsite/"
    Public Const c_wwwHost As String = "http://www.vendor-site.example/"
    Public m_username As String
    Public m_LicenceKey As String
    Public m_isLicenced As Boolean = False
    ''' <summary>
    ''' Starts True, so the expiry notice in ProcessResults is added unless other code clears this
    ''' flag.
    ''' </summary>
    Public m_istrial As Boolean = True
    Public m_LicenceDescription As String
    Public m_installDate As Date
    Public m_installedOn As String
    Public m_ConfigurationID As Integer
    ''' <summary>
    ''' AddReportEntry sets this flag and increments m_NumberOfErrors for every entry written with
    ''' fError set.
    ''' </summary>
    Public m_ErrorsRaised As Boolean = False
    Public m_NumberOfErrors As Integer
    ''' <summary>
    ''' Declared with no type, so it is an Object and the Count and index calls on it are
    ''' late-bound. PrintReport stores the ArrayList here; item 0 becomes the sub-heading and items
    ''' from 1 on are printed as body lines.
    ''' </summary>
    Private m_ReportItems

    ''' <summary>
    ''' These defaults survive when the registry value is missing, because GetApplicationSetting
    ''' leaves a Boolean argument unchanged in that case.
    ''' </summary>
    Public m_CheckMedicareNumber As Boolean = True
    Public m_CheckPatientNames As Boolean = True
    Public m_CheckDOB As Boolean = True
    Public m_AddPatientNote As Boolean = False

    ''' <summary>
    ''' linenumber and pageNumber carry state from one PrintPage event to the next. PrintReport
    ''' resets them before printing starts.
    ''' </summary>
    Private linenumber As Integer
    Private pageNumber As Integer
    Private printFont As System.Drawing.Font
    Private HeadingFont As System.Drawing.Font
    Private SubHeadingFont As System.Drawing.Font
    Private FooterFont As System.Drawing.Font
    Private boldPrintFont As System.Drawing.Font
    Private SubHeading As String

    ''' <summary>
    ''' Draws one page per call. It prints a heading, the sub-heading and up to linesPerPage report
    ''' lines, then a footer, and sets HasMorePages to decide whether .NET raises the event again.
    ''' </summary>
    Private Sub PrintDocument_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles PrintDocument.PrintPage
        Dim linePointer As Integer = 0
        Dim linesPerPage As Single = 0
        Dim leftMargin As Single
        Dim topMargin As Single
        Dim line As String = Nothing
        Dim pageStamp As String
        Dim p As Integer
        Dim yPoint As Single

        linePointer = 0
        leftMargin = e.MarginBounds.Left
        topMargin = e.MarginBounds.Top
        line = Nothing

        ' Calculate the number of lines per page.
        linesPerPage = e.MarginBounds.Height / printFont.GetHeight(e.Graphics)
        ' pageNumber and linenumber are module fields, so each PrintPage event carries on where
        ' the previous page stopped, and PrintReport resets them before printing. The line count
        ' above is margin height over font height, e.g. 700 / 14 = 50 lines. Pages before the
        ' start page are counted and their lines skipped.
        Do While pageNumber < e.PageSettings.PrinterSettings.FromPage - 1
            pageNumber = pageNumber + 1
            ' Ceiling matches the number of lines the print loop below draws when linesPerPage has
            ' a fraction. With 50.4, the While runs for linePointer 0 through 50, which is 51
            ' lines, and Ceiling(50.4) also gives 51.
            linenumber = linenumber + Math.Ceiling(linesPerPage)
        Loop
        ' Counts the page being drawn now, so the footer stamp and the ToPage test both use this
        ' page's number.
        pageNumber = pageNumber + 1
        ' The heading starts two heading-heights above the top margin and the sub-heading one
        ' height below it, so both sit inside the 75-unit top margin that PrintReport sets.
        yPoint = topMargin - (2 * HeadingFont.GetHeight(e.Graphics))

        e.Graphics.DrawString("MD Result Recalls", HeadingFont, System.Drawing.Brushes.Black, leftMargin, yPoint, New StringFormat())
        yPoint = yPoint + HeadingFont.GetHeight(e.Graphics)
        e.Graphics.DrawString(SubHeading, SubHeadingFont, System.Drawing.Brushes.Black, leftMargin, yPoint, New StringFormat())

        ' Print each line of the report.
        While linePointer < linesPerPage
            ' Reading past the end of the list leaves line as Nothing. That ends the loop and
            ' later makes this the last page.
            If linenumber < m_ReportItems.Count Then
                line = m_ReportItems(linenumber)
            Else
                line = Nothing
            End If
            If line Is Nothing Then
                Exit While
            End If

            ' Each body line's position is measured from the top margin, e.g. with 14-unit lines
            ' the fourth line (linePointer 3) sits at topMargin + 42.
            yPoint = topMargin + (linePointer * printFont.GetHeight(e.Graphics))


            e.Graphics.DrawString(line, printFont, System.Drawing.Brushes.Black, leftMargin, yPoint, New StringFormat())
            linePointer = linePointer + 1
            linenumber = linenumber + 1
        End While

        ' The footer is placed from the bottom of the whole page, not the margin, at five
        ' footer-line heights above the page edge.
        yPoint = e.PageBounds.Height - 5 * FooterFont.GetHeight(e.Graphics)
        e.Graphics.DrawString("Printed " & DateTime.Now.ToShortDateString, FooterFont, System.Drawing.Brushes.Black, leftMargin, yPoint, New StringFormat())

        pageStamp = "Page " + pageNumber.ToString

        ' The legend is printed only when recall reasons are abbreviated, because that is when the
        ' report shows the short codes it explains.
        If gAbbreviateRecallReason = True Then
            e.Graphics.DrawString("Recall Reason (D) Discuss, (S) See Comments, (R.U.) Return Urgently", FooterFont, System.Drawing.Brushes.Black, leftMargin + 150, yPoint, New StringFormat())
        End If
        e.Graphics.DrawString("© " & DateTime.Now.Year.ToString & " Copyright Example Software Company.", FooterFont, System.Drawing.Brushes.Black, leftMargin + 550, yPoint, New StringFormat())


        ' The stamp's x position is the right margin minus twice the stamp's measured width, e.g.
        ' a 40-unit-wide stamp with a right margin of 1075 starts at 995.
        p = e.MarginBounds.Right - (2 * e.Graphics.MeasureString(pageStamp, FooterFont).Width())
        e.Graphics.DrawString(pageStamp, FooterFont, System.Drawing.Brushes.Black, p, yPoint, New StringFormat())

        ' If more lines exist, print another page.
        If Not (line Is Nothing) Then
            If e.PageSettings.PrinterSettings.ToPage = 0 Then
                e.HasMorePages = True
            ElseIf pageNumber < e.PageSettings.PrinterSettings.ToPage Then
                e.HasMorePages = True
            Else
                e.HasMorePages = False
            End If
        Else
            e.HasMorePages = False
        End If
    End Sub

    ''' <summary>
    ''' ReportItems must hold at least one item, because item 0 is read as the sub-heading. The
    ''' fonts are rebuilt on every call, and the page range is handed to PrintPage through
    ''' PrinterSettings.
    ''' </summary>
    Public Sub PrintReport(ByVal ReportItems As ArrayList, ByVal PrinterName As String, ByVal fromPage As Integer, ByVal toPage As Integer)
        m_ReportItems = ReportItems

        printFont = New System.Drawing.Font("Courier new", 8)
        HeadingFont = New System.Drawing.Font("arial", 14, FontStyle.Bold)
        SubHeadingFont = New System.Drawing.Font("arial", 10, FontStyle.Regular)
        FooterFont = New System.Drawing.Font("arial", 8)
        If gAbbreviateRecallReason = True Then
            boldPrintFont = New System.Drawing.Font("Courier New", 8, FontStyle.Bold)
        End If

        SubHeading = m_ReportItems(0)
        PrintDocument.DocumentName = "MD Result Recalls"
        ' Landscape orientation gives the wide fixed-width lines built by ProcessResults more room
        ' across the page.
        PrintDocument.DefaultPageSettings.Landscape = True
        PrintDocument.PrinterSettings.PrinterName = PrinterName
        ' PrintPage skips pages before FromPage and stops after ToPage. A ToPage of 0 prints to
        ' the end of the report.
        PrintDocument.PrinterSettings.ToPage = toPage
        PrintDocument.PrinterSettings.FromPage = fromPage

        ' The Margins constructor takes left, right, top and bottom in hundredths of an inch, so
        ' the sides get a quarter inch and the top and bottom three quarters.
        Dim Margins As New Margins(25, 25, 75, 75)

        PrintDocument.DefaultPageSettings.Margins = Margins

        ' Starting at 1 keeps item 0, which is already printed as the sub-heading, out of the body
        ' lines.
        linenumber = 1
        pageNumber = 0

        ' Print raises PrintPage repeatedly, and the module fields above carry the position from
        ' one page to the next until HasMorePages is False.
        PrintDocument.Print()
    End Sub

    ''' <summary>
    ''' Returns False when both dates are set and fromDate is after toDate. If either date is the
    ''' default Date value, the date check is skipped. The result is then True when
    ''' mdwInfo.isV3Installed is True or MDWPath names an existing directory, and False otherwise.
    ''' </summary>
    Public Function validateSettings(ByVal fromDate As Date, ByVal toDate As Date, ByVal MDWPath As String) As Boolean
        Dim mdwInfo As New MDW.MDW
        Dim settingsValid As Boolean
        'dates range valid? 
        'from must be less than or equal to todate
        If fromDate = Nothing Or toDate = Nothing Then
            settingsValid = True
        ElseIf fromDate > toDate Then
            Return False
        End If

        If mdwInfo.isV3Installed = True Then
            settingsValid = True
        ElseIf Directory.Exists(MDWPath) Then
            settingsValid = True
        Else
            Return False
        End If

        Return settingsValid
    End Function

    ''' <summary>
    ''' The Static counter lasts for the whole process, so each call writes the next BackupReport
    ''' item in order, starting at index 0. This keeps the file in step with the list as long as one
    ''' item is added per call. A write failure is published and then raised again as error 2004.
    ''' </summary>
    Public Sub OutputToFile(ByVal body As ArrayList, ByVal sr As StreamWriter)
        Static linenumber As Integer
        Try
            sr.WriteLine(body(linenumber))
            linenumber = linenumber + 1
            ' Flushing after each line puts the entry on disk at once, so the log holds everything
            ' written before any later failure.
            sr.Flush()
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Err.Raise(2004, "Output to file", "Unable to write output file.")
        End Try
    End Sub

    ''' <summary>
    ''' For each row it writes HTML cells, builds a padded text line and runs the enabled
    ''' consistency checks. The row counts go into template bookmarks. The returned string is the
    ''' column title followed by all text lines, plus a trial notice when it applies. Any exception
    ''' is published and raised again as error 2001.
    ''' </summary>
    Public Function ProcessResults(ByVal ds As DataSet, ByVal multipleDays As Boolean, ByVal SelectedConfigurationID As Integer) As String

        Dim returnString As String
        Dim reportTitle As String
        Dim reportLine As String = ""
        Dim padding As String
        Dim classForSpan As String
        Dim notationString As String = ""
        Dim recallReason As String = ""
        Dim patientNote As String = ""
        Dim patientCount As Integer = 0
        Dim discussCount As Integer = 0
        Dim returnUrgentlyCount As Integer = 0
        Dim seeCommentsCount As Integer = 0
        Dim rowCount As Integer
        Dim maxLengthForName As Integer
        Dim row As System.Data.DataRow

        returnString = ""
        ProcessResults = ""
        reportTitle = ""
        reportLine = ""
        padding = ""

        Try
            'Write line and date into the report file.
            AddReportEntry(sr, hr, BackupReport, "ProcessResults", "<table style='width: 100%'>", 1, False, False, False, "", "", True)

            'add headlines
            AddReportEntry(sr, hr, BackupReport, "ProcessResults", "<tr>", 1, False, False, False, "", "", True)
            AddReportEntry(sr, hr, BackupReport, "ProcessResults", "<td class='normal'><strong>Patient</strong> </td>", 1, False, False, False, "", "", True)
            AddReportEntry(sr, hr, BackupReport, "ProcessResults", "<td class='normal'><strong>D.O.B.</strong> </td>", 1, False, False, False, "", "", True)
            ' The Checked column appears only for multi-day reports. The row cell and the text
            ' title test the same flag, so the header, the cells and the title always have the
            ' same columns.
            If multipleDays Then
                AddReportEntry(sr, hr, BackupReport, "ProcessResults", "<td class='normal'><strong>Checked</strong> </td>", 1, False, False, False, "", "", True)
            End If
            AddReportEntry(sr, hr, BackupReport, "ProcessResults", "<td class='normal'><strong>Phone Number</strong> </td>", 1, False, False, False, "", "", True)
            AddReportEntry(sr, hr, BackupReport, "ProcessResults", "<td class='normal'><strong>Checked By</strong> </td>", 1, False, False, False, "", "", True)
            AddReportEntry(sr, hr, BackupReport, "ProcessResults", "<td class='normal'><strong>R.R</strong> </td>", 1, False, False, False, "", "", True)
            AddReportEntry(sr, hr, BackupReport, "ProcessResults", "<td class='normal'><strong>Test Name</strong> </td>", 1, False, False, False, "", "", True)
            AddReportEntry(sr, hr, BackupReport, "ProcessResults", "<td class='normal'><strong>Comment</strong> </td>", 1, False, False, False, "", "", True)

            'process the data...
            rowCount = ds.Tables(0).Rows.Count
            System.Console.WriteLine(rowCount.ToString & " pathology rows found")
            For Each row In ds.Tables(0).Rows
                AddReportEntry(sr, hr, BackupReport, "ProcessResults", "<tr>", 1, False, False, False, "", "", True)
                ' Only notations D and R change the class. It is reset to "normal" for every row
                ' and used as the CSS class on every cell of that row.
                classForSpan = "normal"

                'suppliment the report on the basis of notation "N" and "D"  return urgently?
                If gAbbreviateRecallReason Then
                    ' With abbreviation, N becomes S, R becomes R.U., and D and any other notation
                    ' are kept as trimmed. Only N, R and D are counted, which is what the
                    ' count-mismatch check further down relies on.
                    Select Case Trim(row("notation"))
                        Case "N"
                            recallReason = "S"
                            seeCommentsCount = seeCommentsCount + 1
                        Case "R"
                            recallReason = "R.U."
                            classForSpan = "ReturnUrgently"
                            returnUrgentlyCount = returnUrgentlyCount + 1
                        Case "D"
                            recallReason = Trim(row("notation"))
                            classForSpan = "Discuss"

                            discussCount = discussCount + 1
                        Case Else
                            recallReason = Trim(row("notation"))
                    End Select
                Else
                    Select Case Trim(row("notation"))
                        Case "D"
                            ' The full words are padded to 15 characters here, and then to 16 by
                            ' the recall reason column below, matching the 16-wide "Reason" title.
                            recallReason = "Discuss        "
                            classForSpan = "Discuss"
                            discussCount = discussCount + 1
                        Case "R"
                            recallReason = "Return Urgently"
                            classForSpan = "ReturnUrgently"
                            returnUrgentlyCount = returnUrgentlyCount + 1
                        Case "N"
                            recallReason = "See Comments   "
                            seeCommentsCount = seeCommentsCount + 1
                        Case Else
                            recallReason = Trim(row("notation"))
                    End Select
                End If
                'Patient details
                If IsDBNull(row("Patname")) Then
                    ' A null name gives 25 spaces and a name over 25 characters is cut to 25. A
                    ' shorter name is kept as it is, e.g. "SMITH, JOHN" stays at 11 characters.
                    padding = " ".PadRight(25)
                ElseIf CStr(row("Patname")).Length > 25 Then
                    padding = CStr(row("Patname")).Substring(0, 25)
                Else
                    padding = row("Patname")
                End If
                reportLine = padding
                ' Every cell's text passes through HtmlText, so characters such as & or < in
                ' patient data cannot break the table markup.
                AddReportEntry(sr, hr, BackupReport, "ProcessResults", "<td class='" & classForSpan & "'>" & HtmlText(padding) & "</td>", 1, False, False, False, "", "", True)

                ' The DOB value is turned into a string with CStr, so the text produced depends on
                ' the current culture's date format.
                If IsDBNull(row("MDDOB")) Then
                    padding = " ".PadRight(25)
                ElseIf CStr(row("MDDOB")).Length > 25 Then
                    padding = CStr(row("MDDOB")).Substring(0, 25)
                Else
                    padding = row("MDDOB")
                End If
                reportLine = reportLine & padding

                'HTML report add
                AddReportEntry(sr, hr, BackupReport, "ProcessResults", "<td class='" & classForSpan & "'>" & HtmlText(padding) & "</td>", 1, False, False, False, "", "", True)

                If multipleDays Then
                    If IsDBNull(row("checkdate")) Then
                        ' Ten spaces match the width of a dd/MM/yyyy date, so a missing check date
                        ' keeps the text columns in line.
                        padding = "          "
                    Else
                        padding = Format(row("checkdate"), "dd/MM/yyyy")
                    End If
                    reportLine = reportLine & padding

                    'HTML report add
                    AddReportEntry(sr, hr, BackupReport, "ProcessResults", "<td class='" & classForSpan & "'>" & HtmlText(padding) & "</td>", 1, False, False, False, "", "", True)
                End If

                'Phone.
                If IsDBNull(row("phone")) Then
                    ' Two leading spaces plus a 14-wide field give 16 characters, which matches
                    ' the 16-character "  Phone Number  " title.
                    padding = "  " & " ".PadRight(14)
                Else
                    padding = "  " & CStr(row("phone")).PadRight(14)
                End If

                reportLine = reportLine & padding

                'HTML report add
                AddReportEntry(sr, hr, BackupReport, "ProcessResults", "<td class='" & classForSpan & "'>" & HtmlText(padding) & "</td>", 1, False, False, False, "", "", True)


                'checked by column
                If gAbbreviateDrName Then
                    If IsDBNull(row("checkedby")) Then
                        padding = " ".padright(15)
                    Else
                        padding = AbbreviateDrName(row("checkedby")).padright(15)
                    End If
                Else 'just padright to 25
                    If IsDBNull(row("checkedby")) Then
                        padding = " ".padright(25)
                    ElseIf row("checkedby").length > 25 Then
                        padding = row("checkedby").substring(0, 25)
                    Else
                        padding = row("checkedby").padright(25)
                    End If
                End If
                reportLine = reportLine & padding

                'HTML report add
                AddReportEntry(sr, hr, BackupReport, "ProcessResults", "<td class='" & classForSpan & "'>" & HtmlText(padding) & "</td>", 1, False, False, False, "", "", True)


                'recallreason
                If gAbbreviateRecallReason Then
                    ' The widths of 5 and 16 match the "R.R.".PadRight(5) and
                    ' "Reason".PadRight(16) titles.
                    padding = recallReason.padright(5)
                Else
                    padding = recallReason.padright(16)
                End If
                reportLine = reportLine & padding

                'HTML report add
                AddReportEntry(sr, hr, BackupReport, "ProcessResults", "<td class='" & classForSpan & "'>" & HtmlText(padding) & "</td>", 1, False, False, False, "", "", True)


                ' A null test name gives 40 spaces, while a present one gives a space followed by
                ' the name padded to 40.
                If IsDBNull(row("testname")) Then
                    padding = " ".padright(40)
                Else
                    padding = " " + row("testname").padright(40)
                End If
                reportLine = reportLine + padding

                'HTML report add
                AddReportEntry(sr, hr, BackupReport, "ProcessResults", "<td class='" & classForSpan & "'>" & HtmlText(padding) & "</td>", 1, False, False, False, "", "", True)

                ' The comment is the last column, so it is not padded.
                If IsDBNull(row("comment")) Then
                    padding = " "
                Else
                    padding = " " + row("comment")
                End If
                reportLine = reportLine & padding

                'HTML report add
                AddReportEntry(sr, hr, BackupReport, "ProcessResults", "<td class='" & classForSpan & "'>" & HtmlText(padding) & "</td>", 1, False, False, False, "", "", True)


                ' Each enabled check writes its own warning row into the HTML table and returns a
                ' message through notationString. The messages are joined into patientNote with a
                ' line break after each, e.g. a surname mismatch and a DOB mismatch give two
                ' lines.
                notationString = ""
                patientNote = ""
                If m_CheckMedicareNumber Then
                    checkMedicareNumbers(row, notationString)
                End If
                If notationString <> "" Then
                    patientNote = notationString & vbNewLine
                    notationString = ""
                End If

                If m_CheckPatientNames Then
                    checkPatientName(row, notationString)
                End If
                If notationString <> "" Then
                    patientNote = patientNote & notationString & vbNewLine
                    notationString = ""
                End If

                If m_CheckDOB Then
                    checkDOB(row, notationString)
                    If notationString <> "" Then
                        patientNote = patientNote & notationString & vbNewLine
                        notationString = ""
                    End If
                End If

                ' addPatientNote also tests m_AddPatientNote itself, and it does nothing when
                ' patientNote is empty.
                If m_AddPatientNote Then
                    addPatientNote(row, patientNote, SelectedConfigurationID)
                End If
                ' The text line is added whether or not any check found a mismatch. The warnings
                ' appear only in the HTML report and the patient note.
                returnString = returnString & reportLine & vbNewLine


                AddReportEntry(sr, hr, BackupReport, "ProcessResults", "</tr>", 1, False, False, False, "", "", True)
                patientCount = patientCount + 1
            Next row

            'Build up the header
            reportTitle = gDateSelectionComment & vbNewLine

            ' The date selection text is inserted after the template's "processingDates" bookmark
            ' comment, not written in the table.
            AddReportEntry(sr, hr, BackupReport, "ProcessResults", gDateSelectionComment, 1, False, False, False, "processingDates")


            ' With no rows, the title reads "No new patient recalls required." and a normal
            ' level-1 entry is logged instead of the column headings.
            If patientCount = 0 Then
                reportTitle = reportTitle + " No new patient recalls required."
                AddReportEntry(sr, hr, BackupReport, "ProcessResults", "No new patient recalls required.", 1, False)
            Else
                reportTitle = reportTitle & " Patient                 "
                ' The ten-character "Checked   " matches the ten-character check date column.
                If multipleDays Then
                    reportTitle = reportTitle & "Checked   "
                End If
                reportTitle = reportTitle & "  Phone Number  "
                If gAbbreviateDrName Then
                    maxLengthForName = 15
                Else
                    maxLengthForName = 25
                End If
                reportTitle = reportTitle & "Checked By".PadRight(maxLengthForName)
                If gAbbreviateRecallReason Then
                    reportTitle = reportTitle & "R.R.".PadRight(5)
                Else
                    reportTitle = reportTitle & "Reason".PadRight(16)
                End If
                reportTitle = reportTitle & " Test Name                                Comment" & vbNewLine

            End If

            returnString = reportTitle & returnString

            AddReportEntry(sr, hr, BackupReport, "ProcessResults", "</table>", 1, False, False, False, "", "", True)


            ' Each count is written after its own bookmark in the template rather than in the
            ' table.
            AddReportEntry(sr, hr, BackupReport, "ProcessResults", patientCount.ToString(), 1, False, False, False, "patientCount")
            AddReportEntry(sr, hr, BackupReport, "ProcessResults", returnUrgentlyCount.ToString(), 1, False, False, False, "returnUrgentlyCount")
            AddReportEntry(sr, hr, BackupReport, "ProcessResults", discussCount.ToString(), 1, False, False, False, "discussCount")
            AddReportEntry(sr, hr, BackupReport, "ProcessResults", seeCommentsCount.ToString(), 1, False, False, False, "seeCommentsCount")

            ' Rows whose notation is not N, R or D count as patients but fall into none of the
            ' three totals, e.g. 10 rows with one such notation give 9 against 10 and log this
            ' entry.
            If returnUrgentlyCount + discussCount + seeCommentsCount <> patientCount Then
                AddReportEntry(sr, hr, BackupReport, "ProcessResults", "Total count mismatch.", 1, False, False, False, "patientCountMismatch")
            End If

            'Check ExpiryDate for trial version
            If m_istrial Then
                ' AddDays(-30) moves the test date 30 days before expiry, so the notice is shown
                ' for the last month of the trial and at any time after it.
                If Date.Now >= gcExpiryDate.AddDays(-30) Then
                    returnString = returnString & vbNewLine & vbNewLine & _
                        "This trial application will expire on " & gcExpiryDate.ToShortDateString & vbNewLine & _
                        "Please contact Example Software Company for a new version"

                End If
            End If
            ProcessResults = returnString

        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Err.Raise(2001)
            ProcessResults = ""
        End Try

    End Function

    ''' <summary>
    ''' When patientNote has text, it is wrapped in # marks. Any #-delimited block in the stored
    ''' note is removed, the new block is appended after the remaining text, and the result is
    ''' written back. For example, "Allergies #old#" becomes "Allergies" and then "#new#" on the
    ''' next line.
    ''' </summary>
    Public Sub addPatientNote(ByVal row As DataRow, ByVal patientNote As String, ByVal selectedConfigurationID As Integer)

        Dim existingNote As String = ""

        If m_AddPatientNote Then
            ' UR_ID is converted to a String for the SQL calls that read and update the note.
            Dim patientID As String = row("UR_ID")

            'Build note text
            If patientNote <> "" Then
                patientNote = "#" & patientNote & "#"
                'Check Existing Notes
                existingNote = SQL.GetPatientNote(patientID, selectedConfigurationID)
                'Remove Existing Pathology note
                If existingNote <> "" Then
                    existingNote = RemoveExistingPathologyNote(existingNote)
                End If

                If existingNote <> "" Then
                    patientNote = existingNote & vbNewLine & patientNote
                End If

                SQL.updatePatientNotes(patientID, patientNote, selectedConfigurationID)
                patientNote = ""


            End If
        End If
    End Sub

    ''' <summary>
    ''' Removes everything from the first # to the last # inclusive, then trims the ends. For
    ''' example, "abc #x# def" gives "abc  def". Any text that sits between two separate # blocks is
    ''' removed along with them. A note whose only # is at index 0 is left unchanged, because the
    ''' test needs lastPosition &gt; 0.
    ''' </summary>
    Function RemoveExistingPathologyNote(ByVal existingNote As String) As String
        Dim firstPosition As Integer = 0
        Dim lastPosition As Integer = 0

        firstPosition = existingNote.IndexOf("#")
        lastPosition = existingNote.LastIndexOf("#")

        If firstPosition >= 0 And lastPosition > 0 Then
            existingNote = existingNote.Remove(firstPosition, (lastPosition - firstPosition) + 1)
        End If
        Return existingNote.Trim
    End Function

    ''' <summary>
    ''' Compares the pathology DOB column with MDDOB. On a mismatch it adds a warning row to the
    ''' HTML table and returns a note through patientNote. Any exception is published and raised
    ''' again as error 2001.
    ''' </summary>
    Public Sub checkDOB(ByVal row As DataRow, ByRef patientNote As String)
        Dim pathDOB As Date
        Dim mdDOB As Date
        Dim firstPathName As String = ""
        Dim DOBmessage As String = ""

        Try

            If Not IsDBNull(row("Patname")) Then
                firstPathName = row("Patname")
            End If

            ' A null MDDOB leaves mdDOB at Date's default value; a null DOB is not compared.
            If Not IsDBNull(row("DOB")) Then
                pathDOB = row("DOB")
            End If

            If Not IsDBNull(row("MDDOB")) Then
                mdDOB = row("MDDOB")
            End If

            ' The comparison is skipped when the pathology DOB is missing or equals either of these
            ' two dates.
            If Not IsDBNull(row("DOB")) And pathDOB <> #1/1/1800# And pathDOB <> #12/30/1899# Then
                'DOB doesn't match
                If pathDOB <> mdDOB Then
                    ' When MDDOB is null, the message shows the default Date value as the practice
                    ' DOB.
                    DOBmessage = firstPathName & " Warning: Pathology DOB " & pathDOB.ToShortDateString & " doesn't match Medical Director DOB - " & mdDOB.ToShortDateString

                    patientNote = "Check Patient DOB. Last pathology result had: " & pathDOB.ToShortDateString
                    AddReportEntry(sr, hr, BackupReport, "ProcessResults", "<tr>", 1, False, False, False, "", "", True)
                    ' A colspan of 8 equals the number of cells in a row when the Checked column
                    ' is present, so the warning spans the full table row.
                    AddReportEntry(sr, hr, BackupReport, "ProcessResults", "<td class='ErrorText' colspan='8'>" & HtmlText(DOBmessage) & "</td>", 1, False, False, False, "", "", True)
                    AddReportEntry(sr, hr, BackupReport, "ProcessResults", "</tr>", 1, False, False, False, "", "", True)

                End If
            End If

        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Err.Raise(2001)
        End Try
    End Sub

    ''' <summary>
    ''' Patname is split on commas. names(0) is treated as the surname and names(1) as the given
    ''' names. Both are compared with the MDSurname and MDFirstName columns, ignoring case, and each
    ''' mismatch adds a warning row and a note line.
    ''' </summary>
    Public Sub checkPatientName(ByVal row As DataRow, ByRef patientNote As String)
        Dim names() As String
        Dim formatMessage As String = ""
        Dim firstPathName As String = ""

        Try
            If Not IsDBNull(row("Patname")) Then
                firstPathName = row("Patname")
            End If

            If Not IsDBNull(row("Patname")) Then
                'Patient name checks-----------------------------------------------------
                'Split Patname
                'Split first name into first and middle names.
                'if pathology name has fewer names than md name do a length check
                names = row("Patname").ToString.Split(",")

                ' Spaces are removed and case is ignored, so for example "VAN DYKE" and "VanDyke"
                ' both become "VANDYKE" and match.
                If names(0).ToUpper.Replace(" ", "") <> row("MDSurname").ToString.ToUpper.Replace(" ", "") Then
                    ' The message is escaped here, so the HTML below inserts formatMessage as it
                    ' is.
                    formatMessage = HtmlText(firstPathName & " Warning: Pathology Surname " & names(0) & " doesn't match Medical Director Surname - " & row("MDSurname").ToString.ToUpper)
                    patientNote = "Check Patient Surname. Last pathology result had: " & names(0).ToUpper
                    AddReportEntry(sr, hr, BackupReport, "ProcessResults", "<tr>", 1, False, False, False, "", "", True)
                    AddReportEntry(sr, hr, BackupReport, "ProcessResults", "<td class='ErrorText' colspan='8'>" & formatMessage & "</td>", 1, False, False, False, "", "", True)
                    AddReportEntry(sr, hr, BackupReport, "ProcessResults", "</tr>", 1, False, False, False, "", "", True)
                End If

                ' The full given names are compared first. Only if they differ is the first word
                ' of each compared, so "John Paul" against "John" raises no warning. A name with
                ' no comma has no given names to compare.
                If names.Length > 1 AndAlso names(1).Trim.ToUpper <> row("MDFirstName").ToString.ToUpper Then
                    ' names(1) is trimmed before the split, but MDFirstName is not, so a leading
                    ' space in MDFirstName gives an empty first word and a mismatch.
                    If names(1).Trim.Split(" ")(0).ToUpper <> row("MDFirstName").ToString.Split(" ")(0).ToUpper Then
                        formatMessage = HtmlText(firstPathName & " Warning: Pathology Firstname " & names(1) & " doesn't match Medical Director Firstname - " & row("MDFirstName").ToString.ToUpper)
                        ' The line break keeps a surname note from the check above and this
                        ' firstname note on separate lines within one notationString.
                        If patientNote <> "" Then
                            patientNote = patientNote & vbNewLine
                        End If
                        patientNote = patientNote & "Check Patient Firstname. Last pathology result had: " & names(1).ToUpper

                        AddReportEntry(sr, hr, BackupReport, "ProcessResults", "<tr>", 1, False, False, False, "", "", True)
                        AddReportEntry(sr, hr, BackupReport, "ProcessResults", "<td class='ErrorText' colspan='8'>" & formatMessage & "</td>", 1, False, False, False, "", "", True)
                        AddReportEntry(sr, hr, BackupReport, "ProcessResults", "</tr>", 1, False, False, False, "", "", True)
                    End If
                End If
            End If

        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Err.Raise(2001)
        End Try
    End Sub

    ''' <summary>
    ''' Both numbers have their spaces removed and are cut to 10 characters. The check is skipped
    ''' unless both are present and exactly 10 long. Only the first 9 characters are compared, e.g.
    ''' "1234 56789 1" and "1234567892" match.
    ''' </summary>
    Public Sub checkMedicareNumbers(ByVal row As DataRow, ByRef patientNote As String)
        Dim checkingPathologyNumber As String = ""
        Dim checkingPracsoftNumber As String = ""
        Dim MedicareNumbersMatch As Boolean
        Dim firstPathName As String = ""
        Dim MedicareNumberformatMessage As String = ""

        Try
            If Not IsDBNull(row("Patname")) Then
                firstPathName = row("Patname")
            End If

            If Not IsDBNull(row("PracsoftMedicareNumber")) Then
                'Medicare checks----------------------------------------------------
                'md db routine 
                Dim possibleMedicareNumber As String = row("PracsoftMedicareNumber").ToString.Replace(" ", "").Trim
                ' Cutting to 10 characters makes a longer stored value comparable, e.g.
                ' "12345678912" becomes "1234567891".
                If possibleMedicareNumber.Length > 10 Then
                    possibleMedicareNumber = possibleMedicareNumber.Substring(0, 10)
                End If
                checkingPracsoftNumber = possibleMedicareNumber

            End If

            If Not IsDBNull(row("PathologyMedicareNumber")) Then
                'Pathology Medicare
                Dim possibleMedicareNumber As String
                possibleMedicareNumber = row("PathologyMedicareNumber").ToString.Replace(" ", "").Trim

                If possibleMedicareNumber.Length > 10 Then
                    possibleMedicareNumber = possibleMedicareNumber.Substring(0, 10)
                End If
                checkingPathologyNumber = possibleMedicareNumber

            End If

            If checkingPathologyNumber = "" Or checkingPracsoftNumber = "" Then
                'no action
            Else
                If checkingPathologyNumber.Length < 10 Or checkingPracsoftNumber.Length < 10 Then
                Else
                    MedicareNumbersMatch = checkingPathologyNumber.Substring(0, 9) = checkingPracsoftNumber.Substring(0, 9)
                    If Not MedicareNumbersMatch Then
                        'report
                        MedicareNumberformatMessage = firstPathName & " Warning: MD Medicare Number - " & checkingPracsoftNumber & " doesn't match Pathology Medicare Number - " & checkingPathologyNumber
                        patientNote = "Check Patient Medicare Number. Last pathology result had: " & checkingPathologyNumber

                        AddReportEntry(sr, hr, BackupReport, "ProcessResults", "<tr>", 1, False, False, False, "", "", True)
                        AddReportEntry(sr, hr, BackupReport, "ProcessResults", "<td class='ErrorText' colspan='8'>" & HtmlText(MedicareNumberformatMessage) & "</td>", 1, False, False, False, "", "", True)
                        AddReportEntry(sr, hr, BackupReport, "ProcessResults", "</tr>", 1, False, False, False, "", "", True)
                    End If
                End If

            End If
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Err.Raise(2001)
        End Try
    End Sub

    ''' <summary>
    ''' Dots become spaces before the split, so "Dr." and "Dr" give the same first word. For a
    ''' two-word name the last word is also the second, e.g. "Dr Smith" gives "Dr S Smith".
    ''' </summary>
    Public Function AbbreviateDrName(ByVal name As String) As String
        Dim NameComponents() As String
        name = name.Trim
        name = name.Replace(".", " ")
        name = name.Replace("  ", " ")
        NameComponents = name.Split(" ")
        ' Keeps the first word, the initial of the second and the last word, e.g. "Dr. John A.
        ' Smith" gives "Dr J Smith". A one-word name is kept as it is.
        If NameComponents.Length = 1 Then Return name
        name = NameComponents(0) & " " & NameComponents(1).Substring(0, 1) & " "
        name = name & NameComponents(NameComponents.Length - 1)
        AbbreviateDrName = name
    End Function

    ''' <summary>
    ''' Returns an empty string for Nothing. Otherwise it escapes the five characters that are
    ''' special in HTML text and attribute values.
    ''' </summary>
    Private Function HtmlText(ByVal text As String) As String
        If text Is Nothing Then
            Return ""
        End If
        ' & is replaced first so the entities added by the later replacements are not escaped
        ' again, e.g. "<" becomes "&lt;", not "&amp;lt;".
        Return text.Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;").Replace("""", "&quot;").Replace("'", "&#39;")
    End Function

    ''' <summary>
    ''' Reads one value from the application's registry key under HKEY_LOCAL_MACHINE. When the key
    ''' is missing, it creates the key and leaves valueSetting unchanged. Error 2006, raised inside
    ''' the Try, is caught by the handler below, so the caller sees error 2003.
    ''' </summary>
    Public Sub GetApplicationSetting(ByVal SubKey As String, ByVal valueName As String, ByRef valueSetting As Object)
        Dim regKey As Microsoft.Win32.RegistryKey
        Dim value As Object

        Try
            regKey = Registry.LocalMachine.OpenSubKey("Software\Cynoren Computing\MD Result Recalls\" & SubKey)
            If IsNothing(regKey) Then 'key not found create it and return
                If Not CreateApplicationKey(SubKey, valueName) Then
                    Err.Raise(2006, "Get application setting", "Unable to retrieve setting - " & valueName)
                End If
                Exit Sub
            End If

            value = regKey.GetValue(valueName)
            ' The key is opened read-only and closed as soon as the value has been fetched.
            regKey.Close()

            ' If the key exists but the value does not, a Boolean argument keeps its initial
            ' value, such as m_CheckDOB = True, and any other argument is set to Nothing.
            If IsNothing(value) Then 'value is nothing, value not set 
                If Not TypeOf valueSetting Is Boolean Then valueSetting = Nothing
            Else
                ' An argument of another type passes through a temporary Object and is converted
                ' back on return. The stored data must therefore convert, e.g. the string "True"
                ' into a Boolean.
                valueSetting = value
            End If

        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Err.Raise(2003, "Get application setting", "Unable to get application setting - " & valueName)
        End Try
    End Sub

    ''' <summary>
    ''' CreateSubKey opens the key if it exists or creates it, and needs write access to
    ''' HKEY_LOCAL_MACHINE. Any exception is published and reported as False rather than raised.
    ''' </summary>
    Public Function CreateApplicationKey(ByVal SubKey As String, ByVal valuename As String) As Boolean
        'create the value key if it doesn't exist
        Dim regKey As Microsoft.Win32.RegistryKey
        Try
            regKey = Registry.LocalMachine.CreateSubKey("Software\Cynoren Computing\MD Result Recalls\" & SubKey)
            If IsNothing(regKey) Then 'we couldn't find it or create it report that
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' A Nothing value is ignored, so a setting cannot be cleared through this method. Failures are
    ''' published and shown in a message box rather than raised to the caller.
    ''' </summary>
    Public Sub SaveApplicationSetting(ByVal SubKey As String, ByVal valueName As String, ByVal valueSetting As Object)
        Dim regKey As Microsoft.Win32.RegistryKey

        If IsNothing(valueSetting) Then
            Exit Sub
        End If

        Try
            regKey = Registry.LocalMachine.OpenSubKey("Software\Cynoren Computing\MD Result Recalls\" & SubKey, True)
            If IsNothing(regKey) Then 'key not found create it and return
                regKey = Registry.LocalMachine.CreateSubKey("Software\Cynoren Computing\MD Result Recalls\" & SubKey)
            End If
            ' SetValue picks the registry value type from the object, e.g. a String is stored as
            ' text and an Integer as a DWORD.
            regKey.SetValue(valueName, valueSetting)
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            MsgBox("Unable to save application Setting: - " & ex.Message)
        End Try
    End Sub

    Private Function FileExists(ByVal FileFullPath As String) As Boolean
        ' A blank path returns False before FileInfo is constructed, because FileInfo throws on an
        ' empty path.
        If Trim(FileFullPath) = "" Then Return False
        Dim fInfo As New FileInfo(FileFullPath)

        Return fInfo.Exists
    End Function

    ''' <summary>
    ''' Loads every setting into the module fields. It returns True only when both Timestamp and
    ''' TimestampHash exist, and m_installDate is then built from Timestamp. Any failure is
    ''' published and raised again as error 2005.
    ''' </summary>
    Public Function RetrieveAllApplicationSettings() As Boolean
        Dim Timestamp
        Dim TimestampHash
        Try

            GetApplicationSetting("ApplicationSettings", "MDPath", gsPath)

            GetApplicationSetting("ApplicationSettings", "SMTPServer", gsSMTPServer)
            GetApplicationSetting("ApplicationSettings", "To", gsTo)
            GetApplicationSetting("ApplicationSettings", "CC", gsCC)
            GetApplicationSetting("ApplicationSettings", "BCC", gsBCC)
            GetApplicationSetting("ApplicationSettings", "From", gsFrom)
            GetApplicationSetting("ApplicationSettings", "Subject", gsSubject)
            GetApplicationSetting("ApplicationSettings", "FromDate", gFromDate)
            GetApplicationSetting("ApplicationSettings", "ToDate", gToDate)
            GetApplicationSetting("ApplicationSettings", "SendEmail", gSendEmail)
            GetApplicationSetting("ApplicationSettings", "IncludeDiscussItems", gIncludeDiscussItems)
            GetApplicationSetting("ApplicationSettings", "IncludeSeeCommentsItems", gIncludeSeeCommentsItems)
            GetApplicationSetting("ApplicationSettings", "IncludeUrgentItems", gIncludeUrgentItems)
            GetApplicationSetting("ApplicationSettings", "AbbreviateDrName", gAbbreviateDrName)
            GetApplicationSetting("ApplicationSettings", "AbbreviateRecallReason", gAbbreviateRecallReason)
            GetApplicationSetting("ApplicationSettings", "PrintReport", gPrintReport)
            GetApplicationSetting("ApplicationSettings", "Printer", gsPrinter)

            'Licence----------------------------------------
            GetApplicationSetting("ApplicationSettings", "UserName", m_username)
            GetApplicationSetting("ApplicationSettings", "LicKey", m_LicenceKey)

            ' These untyped locals start as Nothing, and GetApplicationSetting sets them to
            ' Nothing again when the value is absent, so the test below detects a missing licence.
            GetApplicationSetting("ApplicationSettings", "Timestamp", Timestamp)
            GetApplicationSetting("ApplicationSettings", "TimestampHash", TimestampHash)

            GetApplicationSetting("ApplicationSettings", "UserName", m_username)
            ' This read runs after the "LicKey" read, so m_LicenceKey ends up with the
            ' "LicenceKey" value, or Nothing when that value is absent.
            GetApplicationSetting("ApplicationSettings", "LicenceKey", m_LicenceKey)

            GetApplicationSetting("ApplicationSettings", "ConfigurationID", m_ConfigurationID)

            GetApplicationSetting("ApplicationSettings", "CheckMedicareNumber", m_CheckMedicareNumber)
            GetApplicationSetting("ApplicationSettings", "CheckPatientNames", m_CheckPatientNames)
            GetApplicationSetting("ApplicationSettings", "CheckDOB", m_CheckDOB)
            GetApplicationSetting("ApplicationSettings", "AddPatientNote", m_AddPatientNote)

            If Timestamp Is Nothing Or TimestampHash Is Nothing Then
                'No Licence
                Return False
            End If

            ' The timestamp is read as an OLE Automation day count, e.g. 45000.25 is a quarter of
            ' a day after day 45000.
            m_installDate = Date.FromOADate(CDbl(Timestamp))
            Return True
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Err.Raise(2005, "Retrieve all application settings.", "Unable to retrieve all application settings.")
        End Try
    End Function


    'Report
    Private Sub addHTMLReportEntry(ByRef sr As StreamWriter, ByRef BackupReport As ArrayList, ByVal Creator As String, ByVal ReportText As String, _
                        ByVal level As Integer, ByVal fError As Boolean, Optional ByVal InsertAtStart As Boolean = False, Optional ByVal tracing As Boolean = False, _
                        Optional ByVal Bookmark As String = "", Optional ByVal style As String = "", Optional ByVal isHTMLCode As Boolean = False)
        'Create new entry in report
        ' sr report file handle
        ' BackupReport report file backup array
        ' Creator creator of this report field, eg function
        ' ReportText report line eg Novapath imported2000 records
        ' level intended level of report entry, 1 for top level, 2 lower assuming 1, and 3 lower again assuming 2 above
        ' fError  error status, use to report errors in file
        ' Optional InsertAtStart,  intended location, null = end, true = start
        Static linenumber As Integer

        ' Closing and reopening in append mode puts every earlier write on disk before this entry,
        ' and it replaces the caller's writer through ByRef.
        If IsNothing(sr) Then
            'open file
            OpenHTMLFile(sr)
        Else
            sr.Close()
            OpenHTMLFile(sr)
        End If
        If isHTMLCode Then
            sr.WriteLine(ReportText)
        Else

            Dim x As Integer
            Dim time As String
            Dim entry As String
            If InsertAtStart Then
                ' The static counter goes up once per call, so it points at the BackupReport item
                ' for this entry. The text is split at its first tab into the time and the rest.
                time = BackupReport(0).ToString.Remove(BackupReport(linenumber).ToString.IndexOf(vbTab))
                entry = BackupReport(0).ToString.Substring(BackupReport(linenumber).ToString.IndexOf(vbTab))
            Else
                time = BackupReport(linenumber).ToString.Remove(BackupReport(linenumber).ToString.IndexOf(vbTab))
                entry = BackupReport(linenumber).ToString.Substring(BackupReport(linenumber).ToString.IndexOf(vbTab))
            End If

            If fError = True Then
                ' The entry begins with the tab after the time. Removing cErrorString.Length + 2,
                ' that is 9 + 2 = 11 characters, drops that tab, "* Error *" and the tab after it.
                entry = entry.Remove(0, cErrorString.Length + 2)
            End If

            If Bookmark <> "" Then
                insertAtHTMLBookmark(sr, BackupReport, Creator, ReportText, level, fError, InsertAtStart, tracing, Bookmark, style)
            Else

                For x = 1 To level
                    entry = vbTab & entry
                Next x

                ' Level-1 entries get an empty spacer row first. Levels 1 and -1 show the time
                ' with the header class, and other levels leave the time cell blank.
                If level = 1 Then
                    sr.WriteLine("<tr>")
                    sr.WriteLine("<td style=""width: 16px"">&nbsp;</td>")
                    sr.WriteLine("<td style=""width: 72px"">&nbsp;</td>")
                    sr.WriteLine("<td class=""text"">")
                    sr.WriteLine("</td>")
                    sr.WriteLine("</tr>")
                End If

                sr.WriteLine("<tr>")
                sr.WriteLine("<td style=""width: 16px"">&nbsp;</td>")
                If level = 1 Or level = -1 Then
                    sr.WriteLine("<td style=""width: 72px"">")
                    If style <> "" Then
                        sr.WriteLine("<span class='" & style & "'>")
                    End If

                    sr.WriteLine(time & "</td>")
                    sr.WriteLine("<td class=""header"">")
                Else
                    sr.WriteLine("<td style=""width: 72px"">&nbsp;</td>")
                    sr.WriteLine("<td class=""text"">")
                End If
                If fError Then
                    sr.WriteLine(" <span class=""ErrorText"">")
                End If
                If style <> "" Then
                    sr.WriteLine(" <span class=""" & style & """>")
                End If
                sr.WriteLine(entry)
                If fError Then
                    sr.WriteLine(" </span>")
                End If

                If style <> "" Then
                    sr.WriteLine(" </span>")
                End If
                sr.WriteLine("</td>")
                sr.WriteLine("</tr>")
            End If
        End If


        linenumber = linenumber + 1
    End Sub

    ''' <summary>
    ''' Closes the writer, reads the whole HTML file and inserts ReportText right after each
    ''' "&lt;!--Bookmark--&gt;" comment it finds. The text is wrapped in an error span and/or a
    ''' style span when requested. The file is then written back and the writer reopened in append
    ''' mode.
    ''' </summary>
    Public Sub insertAtHTMLBookmark(ByRef sr As StreamWriter, ByRef BackupReport As ArrayList, ByVal Creator As String, ByVal ReportText As String, _
                        ByVal level As Integer, ByVal fError As Boolean, Optional ByVal InsertAtStart As Boolean = False, Optional ByVal tracing As Boolean = False, _
                        Optional ByVal Bookmark As String = "", Optional ByVal Style As String = "")

        Dim lines() As String
        Dim line As String
        Dim lineCount As Integer = 0
        Dim linePosition As Integer 'position inside string to insert code
        Dim bookmarkCode As String = ""
        Dim errorHtml As String
        Dim styleHtml As String
        Dim entryPosition As Integer = 0

        errorHtml = "<span style=""color: red"">"
        styleHtml = "<span class=""" & Style & """>"

        sr.Close()

        If IsNothing(ReportText) Then
            Exit Sub
        End If

        ' For example, "runDate" gives the 14-character "<!--runDate-->". In
        ' "<td><!--runDate--></td>" the text then goes in at 4 + 14 = 18, just before "</td>".
        bookmarkCode = "<!--" & Bookmark & "-->"
        lines = System.IO.File.ReadAllLines(HTMLFileName)

        'get the relevent bookmarked line
        For Each line In lines
            linePosition = line.IndexOf(bookmarkCode)
            ' Only a bookmark found after the first character is matched. Because text goes in
            ' directly after the comment, a later call for the same bookmark places its text
            ' before the earlier one.
            If linePosition > 0 Then
                lines(lineCount) = lines(lineCount).Insert(linePosition + bookmarkCode.Length, ReportText)
                If fError Then
                    ' The error span opening is inserted at the same point, in front of
                    ' ReportText. Its closing tag goes after errorHtml.Length + ReportText.Length
                    ' characters, which places it just after the text.
                    lines(lineCount) = lines(lineCount).Insert(linePosition + bookmarkCode.Length, errorHtml)
                    lines(lineCount) = lines(lineCount).Insert((linePosition + bookmarkCode.Length) + errorHtml.Length + ReportText.Length, "</span>")
                End If
                If Style <> "" Then
                    entryPosition = linePosition + bookmarkCode.Length
                    If fError Then
                        ' The style span goes inside the error span, so its start is moved past
                        ' errorHtml's length.
                        entryPosition = entryPosition + errorHtml.Length
                    End If
                    lines(lineCount) = lines(lineCount).Insert(entryPosition, styleHtml)
                    lines(lineCount) = lines(lineCount).Insert((entryPosition) + styleHtml.Length + ReportText.Length, "</span>")
                End If
            End If
            lineCount = lineCount + 1
        Next
        System.IO.File.WriteAllLines(HTMLFileName, lines)
        OpenHTMLFile(sr)
    End Sub

    ''' <summary>
    ''' Opening with append set to True makes each reopen continue at the end of the existing file
    ''' instead of overwriting it.
    ''' </summary>
    Private Sub OpenHTMLFile(ByRef hr As StreamWriter)
        hr = New System.IO.StreamWriter(HTMLFileName, True)
    End Sub

    ''' <summary>
    ''' Builds a line of the form time, tab, an optional error marker, one tab per level, the text,
    ''' and for errors the caller's method name. The line goes to the console and into BackupReport,
    ''' then into the HTML file, then into the text log. A missing writer raises error 2002.
    ''' </summary>
    Public Sub AddReportEntry(ByRef sr As StreamWriter, ByRef hr As StreamWriter, ByRef BackupReport As ArrayList, ByVal Creator As String, ByVal ReportText As String, _
                              ByVal level As Integer, ByVal fError As Boolean, Optional ByVal InsertAtStart As Boolean = False, Optional ByVal tracing As Boolean = False, _
                              Optional ByVal Bookmark As String = "", Optional ByVal style As String = "", Optional ByVal isHTMLCode As Boolean = False)
        'Create new entry in report
        ' sr report file handle
        ' BackupReport report file backup array
        ' Creator creator of this report field, eg function
        ' ReportText report line eg Novapath imported2000 records
        ' level intended level of report entry, 1 for top level, 2 lower assuming 1, and 3 lower again assuming 2 above
        ' fError  error status, use to report errors in file
        ' Optional InsertAtStart,  intended location, null = end, true = start

        Dim frame As StackFrame
        Dim stackTrace As StackTrace
        Dim procedureString As String
        Dim x As Integer
        Dim reportLine As String

        stackTrace = New StackTrace() ' get call stack
        ' Frame 0 of this stack trace is AddReportEntry itself, so GetFrame(1) below gives the
        ' method that called it.
        frame = New StackFrame() ' get caller's frame

        procedureString = ""
        If IsNothing(sr) Or IsNothing(hr) Then
            Err.Raise(2002, "AddReportEntry", "Error adding report entry, null file handle passed. ")
        Else
            reportLine = Date.Now.ToLongTimeString() & " " & vbTab
            'Write error text to report file if fError is set
            If fError Then
                m_NumberOfErrors = m_NumberOfErrors + 1
                m_ErrorsRaised = True
                reportLine = reportLine & cErrorString & vbTab
            End If

            'Adjust level within report
            'Loop through for each level to replicate spacing for each level.
            For x = 1 To level
                reportLine = reportLine & vbTab
            Next

            reportLine = reportLine & ReportText

            If fError = True Then
                frame = stackTrace.GetFrame(1) ' get caller's frame
                procedureString = frame.GetMethod().Name
                reportLine = reportLine & vbTab & "Reported in: " & Chr(34) & procedureString & Chr(34) & vbTab
            End If

            Console.WriteLine(reportLine)
            'add report entry to backup report.
            'Adjust levels
            'add before,  inserts reports latest first
            'insert before at location 0 (top of list), after just adds to list.
            If InsertAtStart Then
                'add text to before report backup report test
                BackupReport.Insert(0, reportLine)
            Else
                'add text to bottom of backup report
                BackupReport.Add(reportLine)
            End If

            addHTMLReportEntry(hr, BackupReport, Creator, ReportText, level, fError, InsertAtStart, tracing, Bookmark, style, isHTMLCode)

            'Add report entry to report file
            OutputToFile(BackupReport, sr)
        End If

    End Sub

    ''' <summary>
    ''' Starts a run with a new text log, an HTML file copied from "report template.htm" in the
    ''' working directory, and hr opened for appending. It must be called before any AddReportEntry
    ''' call, which raises an error when a writer is missing.
    ''' </summary>
    Public Sub OpenReportFile()
        If File.Exists(LogFileName) Then
            File.Delete(LogFileName)
        End If
        sr = File.CreateText(LogFileName)
        createHTMLReportFileHeader()
        OpenHTMLFile(hr)
    End Sub

    ''' <summary>
    ''' Each writer is closed only if it has been created, so this can run even when OpenReportFile
    ''' did not finish.
    ''' </summary>
    Public Sub CloseReportFile()
        If Not IsNothing(hr) Then
            hr.Close()
        End If

        If Not IsNothing(sr) Then
            sr.Close()
        End If
    End Sub

    ''' <summary>
    ''' Writes the end marker and the closing body and html tags, then closes hr. Failures here are
    ''' only published.
    ''' </summary>
    Public Sub outputHTMLTrailer()
        Try
            hr.WriteLine("<p class=" & Chr(34) & "statusHeaderBold" & Chr(34) & ">End of Report</p>")
            hr.WriteLine(" </body>  </html>")
            hr.Close()
        Catch ex As Exception
            ExceptionManager.Publish(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the template line by line, so its bookmark comments are in place for the later
    ''' insertAtHTMLBookmark calls.
    ''' </summary>
    Private Sub createHTMLReportFileHeader()
        Dim lines() As String

        If File.Exists(HTMLFileName) Then
            File.Delete(HTMLFileName)
        End If
        lines = System.IO.File.ReadAllLines("report template.htm")
        System.IO.File.WriteAllLines(HTMLFileName, lines)
    End Sub

    ''' <summary>
    ''' Every entry here is level 0 with a bookmark, so each value is inserted into the template
    ''' header rather than added as a table row. The version line is written only when the web
    ''' lookup does not return "N/A".
    ''' </summary>
    Public Sub PopulateHTMLReportHeader(ByVal RegisteredTo As String, ByVal RegistrationKey As String, ByVal applicationName As String)
        Dim mdwInfo As New MDW.MDW
        Dim latestWebVersion As String = ""
        Dim currentVersion As String = ""

        AddReportEntry(sr, hr, BackupReport, "Processor", Date.Now.ToLongDateString, 0, False, False, False, "runDate")
        AddReportEntry(sr, hr, BackupReport, "Processor", Date.Now.ToLongTimeString, 0, False, False, False, "runStart")

        'datestart time, mdwversion, hcn db, version, registered to (md result recalls - application), (pc-Business Suite - licence).
        AddReportEntry(sr, hr, BackupReport, "CheckMDWBackup", mdwInfo.Version, 2, False, False, False, "mdwVersion")
        AddReportEntry(sr, hr, BackupReport, "CheckMDWBackup", mdwInfo.MDDbPath, 2, False, False, False, "hcnDB")

        latestWebVersion = GetLatestWebVersion("MD Result Recalls")
        currentVersion = myVersion(applicationName)


        If latestWebVersion <> "N/A" Then
            If New System.Version(myVersion(applicationName)) < New System.Version(latestWebVersion) Then
                currentVersion = currentVersion & " (Version " & latestWebVersion & " available for download)"
                AddReportEntry(sr, hr, BackupReport, "Processor", currentVersion, 0, False, False, False, "version")
            Else
                AddReportEntry(sr, hr, BackupReport, "Processor", currentVersion, 0, False, False, False, "version")
            End If
        End If

        AddReportEntry(sr, hr, BackupReport, "Main", RegisteredTo, 0, False, False, False, "registeredTo")
        AddReportEntry(sr, hr, BackupReport, "Main", RegistrationKey, 0, False, False, False, "registrationKey")

    End Sub

    ''' <summary>
    ''' Returns whatever pcAvailableVersions.latestVersionOnWeb gives for the product name.
    ''' PopulateHTMLReportHeader treats the result "N/A" as meaning there is no version to compare.
    ''' </summary>
    Private Function GetLatestWebVersion(ByVal productName As String) As String
        Dim pcA As New pcAvailableVersions
        Dim webVersion As String = ""

        'Get latest web version by calling web service.
        webVersion = pcA.latestVersionOnWeb(productName)
        Return webVersion
    End Function

    ''' <summary>
    ''' Searches the assemblies loaded in the current AppDomain for a name equal to applicationName,
    ''' ignoring case. It returns the first match's version string, or "" when none matches or an
    ''' error occurs, logging any error as a level-2 report entry.
    ''' </summary>
    Private Function myVersion(ByVal applicationName As String) As String
        Dim i As Integer
        Dim thisAssembly As System.Reflection.Assembly
        Dim assemblies As System.Reflection.Assembly()
        Dim versionString As String

        Try

            '  ' Get Current Assembly
            assemblies = System.Threading.Thread.GetDomain.GetAssemblies
            thisAssembly = Nothing

            'look for md result recalls
            For i = 0 To assemblies.Length - 1
                thisAssembly = assemblies(i)
                versionString = thisAssembly.GetName().Name.ToString
                If versionString.ToLower = applicationName.ToLower Then
                    Return thisAssembly.GetName().Version.ToString
                End If
            Next i
            Return ""

        Catch ex As Exception
            AddReportEntry(sr, hr, BackupReport, "myVersion", ex.Message, 2, True)
            ExceptionManager.Publish(ex)
            Return ""
        End Try
    End Function

    Public Sub UpdateRunTimes(ByVal startTime As Date, ByVal finishTime As Date, ByRef BackupReport As ArrayList)
        Dim strElapsedTime As String
        Try
            'rundate:05/11/2007, startime:, stoptime:, runcontime:,
            finishTime = Date.Now
            ' Only the Hours, Minutes and Seconds parts of the TimeSpan are used, e.g. 1 h 2 min
            ' 3.045 s gives "1 Hours 2 Minutes 3.045 Seconds.". A run of 25 hours would show "1
            ' Hours".
            strElapsedTime = finishTime.Subtract(startTime).Hours.ToString & " Hours "
            strElapsedTime = strElapsedTime & finishTime.Subtract(startTime).Minutes.ToString & " Minutes "
            strElapsedTime = strElapsedTime & finishTime.Subtract(startTime).Seconds.ToString & "" & "." & _
                        finishTime.Subtract(startTime).Milliseconds.ToString("000") & " Seconds."


            ' The elapsed time goes after the template's "runDuration" bookmark. Any failure is
            ' logged as a level-2 error entry and published.
            AddReportEntry(sr, hr, BackupReport, "Processor", strElapsedTime, 0, False, False, False, "runDuration")

        Catch ex As Exception
            AddReportEntry(sr, hr, BackupReport, "UpdateRunTimes", ex.Message, 2, True)
            ExceptionManager.Publish(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Sends one message with at most one CC address, one BCC address and one attachment. An empty
    ''' SMTPServer uses SmtpClient's default configuration. Any failure is published and raised
    ''' again as error 2002 with the exception's text.
    ''' </summary>
    Public Sub SendMailOneAttachment(ByVal From As String, _
                                     ByVal sendTo As String, _
                                     ByVal Subject As String, _
                                     ByVal Body As String, _
                                     Optional ByVal AttachmentFile As String = "", _
                                     Optional ByVal CC As String = "", _
                                     Optional ByVal BCC As String = "", _
                                     Optional ByVal SMTPServer As String = "", _
                                     Optional ByVal isHTML As Boolean = False)

        'Sends message based on String parameters.

        Dim clientHost As System.Net.Mail.SmtpClient
        Dim routedAttachment As System.Net.Mail.Attachment
        Dim routedMessage As System.Net.Mail.MailMessage
        Dim address As System.Net.Mail.MailAddress

        Try
            routedMessage = New System.Net.Mail.MailMessage(From, sendTo, Subject, Body)

            routedMessage.IsBodyHtml = isHTML

            'if something placed in cc then put it in 
            If CC <> "" Then
                ' MailAddress parses a single address, so CC and BCC each accept exactly one
                ' recipient.
                address = New System.Net.Mail.MailAddress(CC)
                routedMessage.CC.Add(address)
            End If
            'if something placed in BCC then put it in 
            If BCC <> "" Then
                address = New System.Net.Mail.MailAddress(BCC)
                routedMessage.Bcc.Add(address) 'add address
            End If

            ' File.Exists returns False for an empty path, so with the default AttachmentFile the
            ' message is sent without an attachment.
            If File.Exists(AttachmentFile) Then
                'create attachment
                routedAttachment = New System.Net.Mail.Attachment(AttachmentFile)
                routedMessage.Attachments.Add(routedAttachment)
            End If

            'Create a new SMTP client on local host 
            'unless I specify a host in the application settings.
            If SMTPServer <> "" Then
                clientHost = New System.Net.Mail.SmtpClient(SMTPServer)
            Else
                clientHost = New System.Net.Mail.SmtpClient
            End If


            'send the message
            clientHost.Send(routedMessage)
            ' Disposing the message also releases the attached file.
            routedMessage.Dispose()
            clientHost.Dispose()
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Err.Raise(2002, "Send Email", "Error sending email. " & ex.Message)
        End Try

    End Sub


    ''' <summary>
    ''' Joins the list items with a line break after each, e.g. items "a" and "b" give "a", CRLF,
    ''' "b", CRLF, then sends through the String overload.
    ''' </summary>
    Public Sub SendMailOneAttachment(ByVal From As String, ByVal sendTo As String, ByVal Subject As String, ByVal Body As ArrayList, Optional ByVal AttachmentFile As String = "", _
                             Optional ByVal CC As String = "", Optional ByVal BCC As String = "", Optional ByVal SMTPServer As String = "", Optional ByVal isHTML As Boolean = False)
        Dim m As String = ""
        Dim line As String

        For Each line In Body
            m = m & line & vbNewLine
        Next

        SendMailOneAttachment(From, sendTo, Subject, m, AttachmentFile, CC, BCC, SMTPServer, isHTML)

    End Sub

End Module
