''' <summary>
''' The search and the patient notes, through SQL.vb, on databases made from the schema.
''' </summary>
<Collection("Processor")>
Public Class SearchTests

    ''' <summary>
    ''' Joins the testname column in row order, so each assertion checks both which rows come back
    ''' and their order.
    ''' </summary>
    Private Shared Function Tests(ByVal ds As DataSet) As String
        Return String.Join(",", ds.Tables(0).Rows.Cast(Of DataRow)().Select(Function(r) CStr(r("testname"))))
    End Function

    <Fact>
    Public Sub Version3SearchReadsTheChosenConfigurationByDateAndNotation()
        ' The results are seeded only into the second database, so these searches show that the
        ' configuration ID chooses the database.
        Using host As New TestHost(True, "Main surgery", "Branch")
            TestHost.AddVersion3Patients(host.Database(2))
            Dim fromDate As New Date(2026, 3, 5)
            Dim toDate As New Date(2026, 3, 6)

            ' With all flags False, every notation in the window comes back, including the unknown
            ' code X.
            Assert.Equal("FBC,LFT,TSH,UEC,ESR", Tests(populatePathDS(fromDate, toDate, False, False, False, 2)))
            Assert.Equal(" For tests checked from " & fromDate.ToShortDateString & " up to " & toDate.ToShortDateString, gDateSelectionComment)
            ' The first flag keeps the D row. The second keeps only the N row that has a comment,
            ' not the N row with an empty one. The third keeps the R row. Set together, their rows
            ' are combined.
            Assert.Equal("LFT", Tests(populatePathDS(fromDate, toDate, True, False, False, 2)))
            Assert.Equal("TSH", Tests(populatePathDS(fromDate, toDate, False, True, False, 2)))
            Assert.Equal("FBC", Tests(populatePathDS(fromDate, toDate, False, False, True, 2)))
            Assert.Equal("FBC,LFT,TSH", Tests(populatePathDS(fromDate, toDate, True, True, True, 2)))
            ' With no to-date, the window runs open-ended from the from-date, up to and including
            ' yesterday's row.
            Assert.Equal("TSH,UEC,ESR,INR,K", Tests(populatePathDS(toDate, Nothing, False, False, False, 2)))
            ' With no from-date, everything up to 10:00 on the from-day comes back, including the
            ' 09:30 result.
            Assert.Equal("FBC,LFT", Tests(populatePathDS(Nothing, fromDate.AddHours(10), False, False, False, 2)))
            ' With both dates Nothing, the search covers yesterday only.
            Assert.Equal("K", Tests(populatePathDS(Nothing, Nothing, False, False, False, 2)))
            ' The first configuration's database has no rows.
            Assert.Equal(0, populatePathDS(fromDate, toDate, False, False, False, 1).Tables(0).Rows.Count)

            ' Values come back typed: checkdate and MDDOB are Dates read from stored text, and
            ' MDSurname comes from the joined patient table.
            Dim row As DataRow = populatePathDS(fromDate, fromDate, False, False, True, 2).Tables(0).Rows(0)
            Assert.Equal(New Date(2026, 3, 5), row("checkdate"))
            Assert.Equal(New Date(1960, 4, 2), row("MDDOB"))
            Assert.Equal("SMITH", row("MDSurname"))
        End Using
    End Sub

    <Fact>
    Public Sub Version2SearchReadsTheFoxProTablesInTheDatabaseFolder()
        ' A version 2 host keeps its tables in one file inside the registered data folder.
        Using host As New TestHost(False)
            TestHost.Execute(Path.Combine(host.Folder, "mdw2.sqlite"),
                "INSERT INTO patients VALUES (1, 'SMITH', 'John', '1960-04-02 00:00:00', '2123456781', '0298765432');" &
                "INSERT INTO patients VALUES (2, 'JONES', 'Mary', '1975-11-20 00:00:00', NULL, NULL);" &
                "INSERT INTO pathol VALUES (1, 'SMITH,John', '1960-04-02 00:00:00', '2123456781', 'D', '2026-03-05 00:00:00', 'Dr Ann Lee', 'FBC', 'Low Hb');" &
                "INSERT INTO pathol VALUES (2, 'JONES,Mary', '1975-11-20 00:00:00', NULL, 'N', '2026-03-06 00:00:00', 'Dr Ann Lee', 'LFT', '');" &
                "INSERT INTO pathol VALUES (2, 'JONES,Mary', '1975-11-20 00:00:00', NULL, 'R', '2026-03-07 00:00:00', 'Dr Ann Lee', 'TSH', 'Call');")
            ' gsPath is the folder the version 2 search opens.
            gsPath = host.Folder
            Dim fromDate As New Date(2026, 3, 5)

            ' Version 2 queries carry dates as {m/d/yyyy} literals, month first.
            Assert.Equal("{3/5/2026}", sBuildDBDate(fromDate))
            ' Version 2 calls take no configuration argument. A window of from-day to the next day
            ' returns the D and N rows.
            Assert.Equal("FBC,LFT", Tests(populatePathDS(fromDate, fromDate.AddDays(1), False, False, False)))
            Assert.Equal("FBC", Tests(populatePathDS(fromDate, fromDate.AddDays(2), True, True, False)))
            Assert.Equal("TSH", Tests(populatePathDS(fromDate.AddDays(1), Nothing, False, False, True)))
            ' The phone number comes from the patients table, joined by patient number.
            Dim row As DataRow = populatePathDS(fromDate, fromDate, False, False, False).Tables(0).Rows(0)
            Assert.Equal("0298765432", row("phone"))
            Assert.Equal(New Date(2026, 3, 5), row("checkdate"))
        End Using
    End Sub

    <Fact>
    Public Sub PatientNotesAreReadReplacedAndClearedOfPathologyComments()
        Using host As New TestHost(True, "Main surgery")
            TestHost.AddVersion3Patients(host.Database(1))

            ' Notes are looked up by patient ID as a string, together with the configuration.
            Assert.Equal("Allergic to penicillin", GetPatientNote("1", 1))
            ' The new text replaces the whole note.
            updatePatientNotes("1", "Allergic to penicillin" & vbNewLine & "#Check Patient Surname#", 1)
            Assert.Equal("Allergic to penicillin" & vbNewLine & "#Check Patient Surname#", GetPatientNote("1", 1))

            ' Only patients whose notes hold a #…# block are listed. The surnames are sorted so
            ' the comparison does not depend on row order.
            Dim comments As DataTable = getPathologyComments(1).Tables("Comments")
            Assert.Equal({"SMITH", "JONES"}, comments.Rows.Cast(Of DataRow)().Select(Function(r) CStr(r("Surname"))).OrderByDescending(Function(s) s).ToArray())

            ' Strips the #…# blocks from every note in the configuration, after which no note is
            ' listed.
            RemoveExistingPathologyPatientNotes(1)
            Assert.Equal("Allergic to penicillin", GetPatientNote("1", 1))
            Assert.Equal("Prefers mornings", GetPatientNote("2", 1))
            Assert.Equal(0, getPathologyComments(1).Tables("Comments").Rows.Count)
        End Using
    End Sub

    <Fact>
    Public Sub AFailedSearchRaisesError2000()
        Using host As New TestHost(True, "Main surgery")
            ' With the file gone, opening fails, because the connection requires an existing file.
            File.Delete(host.Database(1))
            Dim e As Exception = Assert.ThrowsAny(Of Exception)(Sub() populatePathDS(Nothing, Nothing, True, False, False, 1))
            ' Err.Number is still 2000 after the throw, so the search sets that error before the
            ' exception leaves it.
            Assert.Equal(2000, Err.Number)
            Assert.Contains("SQL Error in Populate Dataset", e.Message)
        End Using
    End Sub
End Class
