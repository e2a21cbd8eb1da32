' Builds the "MD Results.htm" recall report, then optionally prints it and emails its lines.
' Settings are loaded and the report file opened before any output is written. The report body is
' written between a header and a trailer. The finished file is then read back from disk for
' mailing. The methods share module-level state, including the report writers sr and hr and the
' g-prefixed print and mail settings.
Imports System.IO

Imports MDW
Imports pcDatabaseProcessor
Imports Processor.Module1
Imports Processor.sql
Imports System.Reflection
Imports System.Collections.ArrayList
Imports ElsaRix.Data.Validation
Imports System.Data.SqlClient
Imports Microsoft.ApplicationBlocks.ExceptionManagement
Imports CynorenComputing.ApplicationForms

Module Module1

    ''' <summary>
    ''' Any exception in the sequence is published, written to the console and logged to the report,
    ''' so a failure skips all later steps.
    ''' </summary>
    Sub Main()
        Dim gLicence As pcLicence
        Dim oArrayList As ArrayList
        Dim sLine As String
        Dim oException As Exception
        Try

            RetrieveAllApplicationSettings()
            OpenReportFile()

            gLicence = New pcLicence(m_username, m_LicenceKey)
            gLicence.ApplicationName = "MD Result Recalls"

            ' A valid key only clears m_istrial; the report is produced in both branches.
            If gLicence.isValidKey() Then
                m_istrial = False
                produceReport()
            Else
                produceReport()
            End If

            ' The trailer must be written before the file is printed or read back, or the printed
            ' and mailed copies lack it.
            outputHTMLTrailer()
            If gPrintReport Then
                ' The "print" verb hands the file to the shell's registered print handler for .htm
                ' files.
                Process.Start(New ProcessStartInfo("MD Results.htm") With {.Verb = "print"})
            End If
            oArrayList = New ArrayList()
            ' Each line of the finished file becomes one ArrayList item for the mail call.
            For Each sLine In File.ReadAllLines("MD Results.htm")
                oArrayList.Add(sLine)
            Next
            If gSendEmail Then
                SendMailOneAttachment(gsFrom, gsTo, gsSubject, oArrayList, "", gsCC, gsBCC, gsSMTPServer, True)
            End If
        Catch oException
            ExceptionManager.Publish(oException)
            Console.Write(oException.Message)
            AddReportEntry(sr, hr, BackupReport, "Main", oException.Message, 0, True, False, False, "", "", False)

        End Try
    End Sub

    ''' <summary>
    ''' Closes hr before reading the file back; the Finally block runs CloseReportFile whether
    ''' reading or sending succeeds or fails.
    ''' </summary>
    Private Sub SendReportViaEmail()
        Dim oArrayList As ArrayList
        Dim sLine As String
        Dim oException As Exception
        Try

            oArrayList = New ArrayList()
            hr.Close()

            For Each sLine In File.ReadAllLines("MD Results.htm")
                oArrayList.Add(sLine)
            Next
            If gSendEmail Then
                SendMailOneAttachment(gsFrom, gsTo, gsSubject, oArrayList, "", gsCC, gsBCC, gsSMTPServer, True)
            End If
        Catch oException
            ' Logging needs hr, so it is skipped when hr is Nothing.
            If Not IsNothing(hr) Then
                AddReportEntry(sr, hr, BackupReport, "sendReportViaEmail", oException.Message, 2, True, False, False, "", "", False)
            End If
            ExceptionManager.Publish(oException)
        Finally
            CloseReportFile()
        End Try

    End Sub


    Private Sub produceReport()
        PopulateHTMLReportHeader(m_username, m_LicenceKey, "recallconsole")
        ' The start time is taken after the header is written, so the recorded run time covers
        ' ProcessResults onward.
        Dim startTime As DateTime = DateTime.Now

        ProcessResults(populatePathDS(), False, m_ConfigurationID)


        UpdateRunTimes(startTime, DateTime.Now, BackupReport)
        ' The legend explaining abbreviated recall reasons is appended only when abbreviation is
        ' enabled.
        If gAbbreviateRecallReason Then
            AddReportEntry(sr, hr, BackupReport, "ProduceReport", "Recall Reason (D) Discuss, (S) See Comments, (R.U.) Return Urgently", 1, False, False, False, "", "sectionHeading", False)
        End If

    End Sub
End Module
