''' <summary>
''' The overnight run as the scheduler starts it: RecallConsole.exe in its working folder, with
''' the saved settings, mailing to the SMTP stand-in the test command starts on 127.0.0.2.
''' </summary>
Public Class OvernightRunTests
    ''' <summary>
    ''' The console reads its saved settings from the ApplicationSettings subkey.
    ''' </summary>
    Private Const Settings As String = TestHost.SettingsKey & "\ApplicationSettings"

    ''' <summary>
    ''' Runs the console under mono from the host folder, so its relative files land there. The
    ''' child inherits this process's environment, including the registry path and mail directory
    ''' variables. A 0 exit code is expected.
    ''' </summary>
    Private Shared Function RunRecallConsole(ByVal host As TestHost) As Integer
        Dim exe As String = Path.Combine(Path.GetDirectoryName(GetType(OvernightRunTests).Assembly.Location), "RecallConsole.exe")
        Dim start As New ProcessStartInfo("mono", """" & exe & """")
        start.UseShellExecute = False
        start.WorkingDirectory = host.Folder
        Using run As Process = Process.Start(start)
            run.WaitForExit()
            Return run.ExitCode
        End Using
    End Function

    ''' <summary>
    ''' Always writes Timestamp and TimestampHash, which the settings retrieval needs, and then
    ''' takes the arguments as name and value pairs. The count must be even, or nameValues(i + 1) is
    ''' out of range.
    ''' </summary>
    Private Shared Sub SaveSettings(ParamArray ByVal nameValues() As String)
        TestHost.SetValue(Settings, "Timestamp", "46000")
        TestHost.SetValue(Settings, "TimestampHash", "0")
        For i As Integer = 0 To nameValues.Length - 1 Step 2
            TestHost.SetValue(Settings, nameValues(i), nameValues(i + 1))
        Next
    End Sub

    <Fact>
    Public Sub TheRunReportsTheSavedDatesMailsTheReportAndNotesThePatients()
        Using host As New TestHost(True, "Main surgery")
            TestHost.AddVersion3Patients(host.Database(1))
            ' Dates are saved as d/MM/yyyy text. Only discuss and urgent items are included, and
            ' each check, the note and email are on.
            SaveSettings("FromDate", "5/03/2026", "ToDate", "6/03/2026", "IncludeDiscussItems", "True", "IncludeUrgentItems", "True",
                         "ConfigurationID", "1", "CheckMedicareNumber", "True", "CheckPatientNames", "True", "CheckDOB", "True", "AddPatientNote", "True",
                         "SendEmail", "True", "SMTPServer", "127.0.0.2", "From", "recalls@example.test", "To", "doctor@example.test", "Subject", "Overnight recalls")
            Dim mailDir As String = Path.Combine(Environment.GetEnvironmentVariable("RECALLS_MAILDIR"), "new")
            ' Counted before the run, so mail already in the folder from earlier runs is not taken
            ' for this run's mail.
            Dim mailsBefore As Integer = If(Directory.Exists(mailDir), Directory.GetFiles(mailDir).Length, 0)

            Assert.Equal(0, RunRecallConsole(host))

            Dim html As String = File.ReadAllText(Path.Combine(host.Folder, "MD Results.htm"))
            Assert.Contains("<td class='ReturnUrgently'>SMITH,John</td>", html)
            Assert.Contains("<td class='Discuss'>JONES,Maree</td>", html)
            ' Only discuss and urgent items are included, so the N rows drop out and two patients
            ' remain.
            Assert.DoesNotContain("MACDONALD", html)
            Assert.Contains("JONES,Maree Warning: Pathology DOB 21/11/1975 doesn&#39;t match Medical Director DOB - 20/11/1975", html)
            Assert.Contains("<!--processingDates--> For tests checked from 5/03/2026 up to 6/03/2026<", html)
            Assert.Contains("<!--patientCount-->2<", html)
            Assert.Contains("<!--returnUrgentlyCount-->1<", html)
            Assert.Contains("<!--discussCount-->1<", html)
            Assert.Contains("End of Report", html)
            ' The text output also holds the HTML rows.
            Assert.Contains("<td class='Discuss'>JONES,Maree</td>", File.ReadAllText(Path.Combine(host.Folder, "MD Results.txt")))

            ' The newest file by write time is taken as this run's mail, and the count confirms
            ' exactly one new message.
            Dim mail As String = File.ReadAllText(Directory.GetFiles(mailDir).OrderBy(Function(f) File.GetLastWriteTimeUtc(f)).Last())
            Assert.Equal(mailsBefore + 1, Directory.GetFiles(mailDir).Length)
            Assert.Contains("Subject: Overnight recalls", mail)
            Assert.Contains("To: doctor@example.test", mail)
            Assert.Contains("text/html", mail)

            ' The note starts with the kept text and the first warning, with more warnings after
            ' it; the stored line break is vbCrLf.
            Assert.StartsWith("Prefers mornings" & vbCrLf & "#Check Patient Medicare Number. Last pathology result had: 3999999999",
                              CStr(TestHost.Scalar(host.Database(1), "SELECT GENERAL_NOTES FROM PS_PATIENT_BILLING WHERE PATIENT_ID = 2")))
        End Using
    End Sub

    <Fact>
    Public Sub WithNoSavedDatesTheRunReportsYesterdayAndFinishesTheReportBeforePrinting()
        Using host As New TestHost(True, "Main surgery")
            TestHost.AddVersion3Patients(host.Database(1))
            ' With no dates saved the run searches yesterday only, which selects just the seeded K
            ' result.
            SaveSettings("ConfigurationID", "1", "PrintReport", "True")

            Assert.Equal(0, RunRecallConsole(host))

            Dim html As String = File.ReadAllText(Path.Combine(host.Folder, "MD Results.htm"))
            Assert.Contains("For tests checked yesterday (" & Date.Today.AddDays(-1).ToShortDateString & ")", html)
            Assert.Contains("<td class='ReturnUrgently'>BROWN,Peter</td>", html)
            Assert.Contains("<!--patientCount-->1<", html)
            ' The trailer is present with PrintReport set, so the report file was finished.
            Assert.Contains("End of Report", html)
        End Using
    End Sub
End Class
