' Reads pathology results and patient billing notes from one of two database layouts, and writes
' those notes back. populatePathDS asks MDW.MDW whether version 3 is installed and routes to
' populatePathDSMDW3, which queries a SQL Server catalog over SQLOLEDB, or to populatePathDSMDW2,
' which queries tables through the VFPOLEDB provider. Both routes build the WHERE clause from date
' and notation flags and set gDateSelectionComment as a side effect. The note methods use only the
' version 3 connection string. Every failure is published through ExceptionManager and then
' re-raised as error 2000.
Imports System.Data.OleDb
Imports Microsoft.ApplicationBlocks.ExceptionManagement

Public Module SQL

    ''' <summary>
    ''' FromDate and ToDate equal Nothing (Date.MinValue) when unset, and the builders treat that as
    ''' "no bound". ConfigurationId only reaches the version 3 route, and its default of 0 selects
    ''' the MDW default database path.
    ''' </summary>
    Public Function populatePathDS(ByVal FromDate As Date, ByVal ToDate As Date, ByVal IncludeDiscuss As Boolean, ByVal IncludeSeeComments As Boolean, ByVal IncludeUrgent As Boolean, Optional ByVal ConfigurationId As Integer = 0) As DataSet
        Dim objMDW As New MDW.MDW
        Try
            If objMDW.isV3Installed Then
                Return populatePathDSMDW3(FromDate, ToDate, IncludeDiscuss, IncludeSeeComments, IncludeUrgent, ConfigurationId)
            Else
                Return populatePathDSMDW2(FromDate, ToDate, IncludeDiscuss, IncludeSeeComments, IncludeUrgent)
            End If
        Catch ex As Exception
            Call ExceptionManager.Publish(ex)
            ' Err.Raise throws, so callers get error 2000 carrying the original message, and the
            ' exception is already logged.
            Err.Raise(2000, "PopulateDS", "SQL Error in Populate Dataset - " & ex.Message())
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' Returns one "Comments" table of patients whose billing GENERAL_NOTES contain pathology
    ''' markers. RemoveExistingPathologyPatientNotes uses the same filter.
    ''' </summary>
    Public Function getPathologyComments(ByVal configurationId As Integer) As DataSet

        Dim oleDbConn As OleDbConnection
        Dim oleDBAdapt As OleDbDataAdapter
        Dim dsPath As DataSet
        Dim sSQL As String


        'setup a connection
        oleDbConn = New OleDbConnection
        'create a dataset
        dsPath = New DataSet
        sSQL = ""
        Try
            sSQL = "SELECT CM_PATIENT.SURNAME AS Surname, CM_PATIENT.FIRST_NAME AS Firstname, CM_PATIENT.DOB AS [D.O.B.], CM_PATIENT.MEDICARE_NO AS [Medicare #], "
            sSQL &= "PS_PATIENT_BILLING.GENERAL_NOTES AS Comments "
            sSQL &= "FROM  PS_PATIENT_BILLING INNER JOIN "
            sSQL &= "CM_PATIENT ON PS_PATIENT_BILLING.PATIENT_ID = CM_PATIENT.PATIENT_ID "
            ' In SQL Server LIKE, '#' is a literal, so '%#%#%' matches notes with at least two '#'
            ' characters anywhere, e.g. "abc #x# def".
            sSQL &= "WHERE (PS_PATIENT_BILLING.GENERAL_NOTES LIKE '%#%#%')"
            oleDbConn.ConnectionString = sbuildMDW3ConnectionString(configurationId)

            'create an adapter on the connection
            oleDBAdapt = New OleDbDataAdapter(sSQL, oleDbConn)
            oleDbConn.ConnectionString = sbuildMDW3ConnectionString(configurationId)

            'load data set
            oleDBAdapt.Fill(dsPath, "Comments")
            Return dsPath
        Catch ex As Exception

            'log exception and update
            Call ExceptionManager.Publish(ex)
            Err.Raise(2000, "PopulateDSMD3", "SQL Error in Populate Dataset - " & ex.Message())
        Finally
            'close connection
            oleDbConn.Close()
        End Try
        Return dsPath
    End Function



    ''' <summary>
    ''' Each selected notation adds an OR branch and the date bounds are ANDed to it. The result
    ''' goes into a "Pathol" table whose aliases match the column names returned by the version 2
    ''' query.
    ''' </summary>
    Private Function populatePathDSMDW3(ByVal FromDate As Date, ByVal ToDate As Date, ByVal IncludeDiscuss As Boolean, ByVal IncludeSeeComments As Boolean, ByVal IncludeUrgent As Boolean, ByVal configurationid As Integer) As DataSet
        ' populates path ds if MDW version 3 is being used to store
        ' data
        Dim oleDbConn As OleDbConnection
        Dim oleDBAdapt As OleDbDataAdapter
        Dim dsPath As DataSet
        Dim masterSelect As String
        Dim dateSelect As String
        Dim notationSet As String
        masterSelect = ""
        dateSelect = ""
        notationSet = ""


        'setup a connection
        oleDbConn = New OleDbConnection
        'create a dataset
        dsPath = New DataSet

        Try
            ' Comparing a Date with Nothing tests for Date.MinValue, the value an unset date
            ' carries.
            If FromDate <> Nothing Then
                ' CStr formats the date in the current culture, while Convert style 103 parses the
                ' text as dd/mm/yyyy, so the two must agree for the bound to be right.
                dateSelect = "(MD_PATHOLOGY.CHECKED_DATE >= Convert(DateTime, '" & CStr(FromDate) & "', 103)  )"
                gDateSelectionComment = " For tests checked from " & FromDate.ToShortDateString
            End If
            If ToDate <> Nothing Then
                If dateSelect = "" Then
                    dateSelect = "(MD_PATHOLOGY.CHECKED_DATE <= Convert(DateTime, '" & CStr(ToDate) & "', 103) )"
                    gDateSelectionComment = " For tests checked up to " & ToDate.ToShortDateString
                Else
                    dateSelect &= " AND "
                    dateSelect &= "(MD_PATHOLOGY.CHECKED_DATE <= Convert(DateTime, '" & CStr(ToDate) & "', 103) )"
                    ' When both bounds are set, the comment covers the whole range. Each branch
                    ' overwrites gDateSelectionComment, so the last matching branch wins.
                    gDateSelectionComment = " For tests checked from " & FromDate.ToShortDateString & " up to " & ToDate.ToShortDateString
                End If
            End If

            'if no date set or include all then create sql for yesterday
            If dateSelect = "" Then
                ' With no bounds, the query falls back to an exact match on yesterday's date, so
                ' dateSelect is never empty past this point.
                dateSelect = "(MD_PATHOLOGY.CHECKED_DATE = convert(DateTime, '" & DateTime.Now.AddDays(-1).ToShortDateString & "', 103) )"
                gDateSelectionComment = " For tests checked yesterday (" & DateTime.Now.AddDays(-1).ToShortDateString & ")"
            End If
            'determine what results to include in results selection
            If IncludeDiscuss = True Then
                notationSet = " (MD_PATHOLOGY.NOTATION_CODE = 'D' ) "
            End If
            If IncludeSeeComments = True Then
                If notationSet = "" Then
                    ' NOT LIKE '' with no wildcard keeps only 'N' rows with a non-empty COMMENT.
                    notationSet = " (MD_PATHOLOGY.NOTATION_CODE = 'N' and MD_PATHOLOGY.COMMENT NOT LIKE '' ) "
                Else
                    notationSet = "(" & notationSet & " OR (MD_PATHOLOGY.NOTATION_CODE = 'N' AND MD_PATHOLOGY.COMMENT NOT LIKE '' ) ) "
                End If
            End If
            If IncludeUrgent = True Then
                If notationSet = "" Then
                    notationSet = " (MD_PATHOLOGY.NOTATION_CODE = 'R') "
                Else
                    ' Wraps the earlier branches so that ORs group correctly. For example, Discuss
                    ' plus Urgent gives "( (D) or (R) )", and the AND with the dates then applies
                    ' to both.
                    notationSet = "(" & notationSet & "or (MD_PATHOLOGY.NOTATION_CODE = 'R') )"
                End If
            End If

            'sql that gets all pathology reports based on constraints added
            masterSelect = "SELECT MD_PATHOLOGY.Patient_NAME as PathologyPatient_name, CM_PATIENT.SURNAME as MDSurname, CM_PATIENT.FIRST_NAME as MDFirstName,CM_PATIENT.MEDICARE_NO as PracsoftMedicareNumber, MD_PATHOLOGY.MEDICARE_NO PathologyMedicareNumber, CM_PATIENT.DOB as MDDOB, MD_PATHOLOGY.DOB as DOB, MD_PATHOLOGY.NOTATION_CODE AS notation, MD_PATHOLOGY.CHECKED_DATE AS checkDate, MD_PATHOLOGY.PATIENT_ID AS ur_id, MD_PATHOLOGY.PATIENT_NAME as patname, MD_PATHOLOGY.CHECKED_BY_NAME AS checkedby, CM_PATIENT.PHONE_HOME as phone, MD_PATHOLOGY.TEST_NAME AS testname, MD_PATHOLOGY.COMMENT AS comment "
            ' The statement ends in "WHERE ", which is safe because dateSelect is always set
            ' above. If no notation flag is set, only the date condition follows.
            masterSelect &= "FROM MD_PATHOLOGY INNER JOIN CM_PATIENT ON MD_PATHOLOGY.PATIENT_ID = CM_PATIENT.PATIENT_ID WHERE "
            If notationSet <> "" Then
                masterSelect = masterSelect & notationSet
            End If
            If dateSelect <> "" Then
                If notationSet <> "" Then
                    masterSelect &= " AND "
                End If
                masterSelect = masterSelect & dateSelect
            End If
            'sort by date
            masterSelect &= " ORDER BY MD_PATHOLOGY.CHECKED_DATE "

            oleDBAdapt = New OleDbDataAdapter(masterSelect, oleDbConn)
            'set the connection string
            oleDbConn.ConnectionString = sbuildMDW3ConnectionString(configurationid)
            'load data set
            oleDBAdapt.Fill(dsPath, "Pathol")
            Return dsPath
        Catch ex As Exception

            'log exception and update
            Call ExceptionManager.Publish(ex)
            Err.Raise(2000, "PopulateDSMD3", "SQL Error in Populate Dataset - " & ex.Message())
        Finally
            'close connection
            oleDbConn.Close()
        End Try
        Return dsPath
    End Function

    ''' <summary>
    ''' Same filter logic as the version 3 builder, with date literals from sBuildDBDate,
    ''' double-quoted string literals, and a connection to the gsPath data source.
    ''' </summary>
    Private Function populatePathDSMDW2(ByVal FromDate As Date, ByVal ToDate As Date, ByVal IncludeDiscuss As Boolean, ByVal IncludeSeeComments As Boolean, ByVal IncludeUrgent As Boolean) As DataSet
        ' populates datset using MDW version 2
        Dim oleDbConn As OleDbConnection
        Dim oleDBAdapt As OleDbDataAdapter
        Dim dsPath As DataSet
        Dim masterSelect As String
        Dim dateSelect As String
        Dim notationSet As String
        masterSelect = ""
        dateSelect = ""
        notationSet = ""


        'setup a connection
        oleDbConn = New OleDbConnection
        'create a dataset
        dsPath = New DataSet

        Try
            Console.WriteLine("In populate path ds mdw2")

            If FromDate <> Nothing Then
                ' sBuildDBDate turns the date into a braces-wrapped month/day/year literal that
                ' can be compared with checkDate directly.
                dateSelect = "(CheckDate >= " & sBuildDBDate(FromDate) & " )"
                gDateSelectionComment = " For tests checked from " & FromDate.ToShortDateString
            End If
            If ToDate <> Nothing Then
                If dateSelect = "" Then
                    dateSelect = "(checkDate <= " & sBuildDBDate(ToDate) & " )"
                    gDateSelectionComment = " For tests checked up to " & ToDate.ToShortDateString
                Else
                    dateSelect &= " AND "
                    dateSelect &= "(checkDate <= " & sBuildDBDate(ToDate) & " )"
                    gDateSelectionComment = " For tests checked from " & FromDate.ToShortDateString & " up to " & ToDate.ToShortDateString
                End If
            End If

            'if no date set or include all then create sql for yesterday
            If dateSelect = "" Then
                dateSelect = "(checkDate = " & sBuildDBDate(DateTime.Now.AddDays(-1)) & " )"
                gDateSelectionComment = " For tests checked yesterday (" & DateTime.Now.AddDays(-1).ToShortDateString & ")"
            End If
            'determine what results to include in results selection
            If IncludeDiscuss = True Then
                notationSet = " (Notation = ""D"" ) "
            End If
            If IncludeSeeComments = True Then
                If notationSet = "" Then
                    notationSet = " (Notation = ""N"" and Comment <> """" ) "
                Else
                    notationSet = "(" & notationSet & " OR (Notation = ""N"" and Comment <> """" ) ) "
                End If
            End If
            If IncludeUrgent = True Then
                If notationSet = "" Then
                    notationSet = " (Notation = ""R"") "
                Else
                    notationSet = "(" & notationSet & "or (Notation = ""R"") )"
                End If
            End If

            'sql that gets all pathology reports based on constraints added
            masterSelect = "SELECT  patients.DOB as MDDOB, pathol.DOB as DOB, pathol.patname as PathologyPatient_name, patients.SURNAME as MDSurname, patients.FIRSTNAME as MDFirstName, patients.mc_no as PracsoftMedicareNumber, pathol.mc_NO PathologyMedicareNumber, * from Pathol, patients  WHERE  (pathol.ur_no = patients.ur_no) "
            If notationSet <> "" Then
                masterSelect &= "AND " & notationSet
            End If
            If dateSelect <> "" Then
                masterSelect &= "AND " & dateSelect
            End If
            masterSelect &= " ORDER BY checkdate "
            ' Writes the final SQL to the console so the generated filter can be inspected.
            Console.WriteLine(masterSelect)

            oleDBAdapt = New OleDbDataAdapter(masterSelect, oleDbConn)
            'set the connection string
            oleDbConn.ConnectionString = sBuildConnectionString()
            'load data set
            oleDBAdapt.Fill(dsPath, "Pathol")
            Return dsPath
        Catch ex As Exception

            'log exception and update
            Call ExceptionManager.Publish(ex)
            Err.Raise(2000, "PopulateDSMDW2", "SQL Error in Populate Dataset - " & ex.Message())
        Finally
            'close connection
            oleDbConn.Close()
        End Try
        Return dsPath
    End Function


    ''' <summary>
    ''' Populates the comment datset using the current MDW database
    ''' </summary>
    ''' <returns>datset</returns>
    ''' <remarks>This functions determines which settings should be used to populate the
    ''' dataset based on user settings selected. IE date
    ''' </remarks>
    Public Function populatePathDS() As DataSet
        ' Uses the globally held date range, notation flags and configuration id, so those must be
        ' set before this call.
        Return populatePathDS(gFromDate, gToDate, gIncludeDiscussItems, gIncludeSeeCommentsItems, gIncludeUrgentItems, m_ConfigurationID)
    End Function

    Public Function sBuildConnectionString(ByVal dbName As String) As String
        Dim strConnect As String

        ' Builds a VFPOLEDB connection string whose Data Source is the gsPath folder.
        strConnect = "Provider=VFPOLEDB.1;Data Source=" & gsPath & ";" _
               & "Mode=Share Deny None;Extended Properties="";" _
               & "User ID="";Mask Password=False;" _
               & "Cache Authentication=False;" _
               & "Encrypt Password=False;" _
               & "Collating Sequence=MACHINE;" _
               & "DSN="""""

        Return strConnect
    End Function

    Public Function sCurrentDatabase() As String
        ' Joins the folder gsPath with the file name gsDatabase, e.g. folder "C:\data" and name
        ' "x.dbc" give "C:\data\x.dbc".
        Return IO.Path.Combine(gsPath, gsDatabase)
    End Function

    ''' <summary>
    ''' Builds the connection string based on the mdw database setup
    ''' </summary>
    ''' <returns>connection string</returns>
    ''' <remarks>Uses all defaults of MDW class to connect</remarks>
    Public Function sbuildMDW3ConnectionString(configurationId As Integer) As String
        Dim objMDW As New MDW.MDW
        Dim objHcn As New HCN.HCN
        Dim sConnectionString As String
        Dim dbPath As String


        'if a configuration id was passed in, go get the mdw database path for the specified hcn database
        'otherwise default to the previously selected
        If configurationId > 0 Then
            dbPath = objHcn.HCNDbPath(configurationId)
        Else
            dbPath = objMDW.MDDbPath
        End If

        'setup connection string
        sConnectionString = "Provider=SQLOLEDB.1;Integrated Security=SSPI;Persist Security Info=False;Initial Catalog=HCN;Data Source=" & dbPath
        sConnectionString = sConnectionString & ";Use Procedure for Prepare=1;Auto Translate=True;Packet Size=4096;Use Encryption for Data=False;Tag with column collation when possible=False"
        Return sConnectionString
    End Function


    Public Function sBuildConnectionString() As String
        ' Passes the combined database path on. The string that is built still takes its Data
        ' Source from gsPath.
        Return sBuildConnectionString(sCurrentDatabase)
    End Function

    Public Function sBuildDBDate(ByVal dbDate As Date) As String
        Dim dateString As String
        Dim M As Integer
        Dim D As Integer
        Dim Y As Integer

        ' An unset date becomes the literal NULL rather than a braces-wrapped date.
        If dbDate = Nothing Then
            dateString = "NULL"
        Else
            Y = dbDate.Year
            M = dbDate.Month
            D = dbDate.Day
            ' Month comes first and values are not zero-padded, e.g. day 5 of month 3 in year Y
            ' gives "{3/5/Y}".
            dateString = "{" & M.ToString & "/" & D.ToString & "/" & Y.ToString & "}"
        End If

        Return dateString

    End Function

    ''' <summary>
    ''' Overwrites the whole GENERAL_NOTES value for one patient. It opens and closes its own
    ''' connection, so it can be called while another reader is open.
    ''' </summary>
    Public Sub updatePatientNotes(ByVal patientId As String, ByVal patientNote As String, ByVal configurationid As Integer)
        '   receives a new comment, and updates the general notes field within
        '   practice to replace with existing one

        Dim oleDbConn As OleDbConnection

        Dim masterSelect As String
        masterSelect = ""
        Dim updateCommand As OleDbCommand

        updateCommand = New OleDbCommand

        'setup a connection
        oleDbConn = New OleDbConnection
        Try
            masterSelect = "UPDATE  PS_PATIENT_BILLING SET GENERAL_NOTES = ? WHERE(PATIENT_ID = ?)"
            oleDbConn.ConnectionString = sbuildMDW3ConnectionString(configurationid)
            'open connection
            oleDbConn.Open()
            'prepare command
            updateCommand.CommandText = masterSelect
            updateCommand.Connection = oleDbConn
            updateCommand.CommandType = CommandType.Text
            ' OLE DB matches '?' placeholders by position, so the note must be added before the
            ' patient id to line up with SET and then WHERE.
            updateCommand.Parameters.AddWithValue("?", patientNote)
            updateCommand.Parameters.AddWithValue("?", patientId)
            updateCommand.ExecuteNonQuery()
            'close connection
            oleDbConn.Close()

        Catch ex As Exception

            'log exception and update
            Call ExceptionManager.Publish(ex)
            Err.Raise(2000, "UpdatePatientNotes", "SQL Error in Update Patient Notes - " & ex.Message())
        Finally
            'close connection
            oleDbConn.Close()
        End Try
    End Sub

    ''' <summary>
    ''' returns existing patient notes
    ''' </summary>
    ''' <returns>string</returns>
    ''' <remarks></remarks>
    Public Function GetPatientNote(ByVal patientId As String, ByVal configurationid As Integer) As String
        Dim oleDbConn As OleDbConnection

        Dim masterSelect As String


        masterSelect = ""
        Dim updateCommand As OleDbCommand
        Dim reader As OleDbDataReader
        updateCommand = New OleDbCommand

        'setup a connection
        oleDbConn = New OleDbConnection
        Try
            ' Reads the first matching billing row on a connection opened just for this call.
            masterSelect = "SELECT general_notes FROM PS_PATIENT_BILLING WHERE PATIENT_ID = ?"

            oleDbConn.ConnectionString = sbuildMDW3ConnectionString(configurationid)
            'open connection
            oleDbConn.Open()
            'prepare command
            updateCommand.CommandText = masterSelect
            updateCommand.Connection = oleDbConn
            updateCommand.CommandType = CommandType.Text
            updateCommand.Parameters.AddWithValue("?", patientId)
            reader = updateCommand.ExecuteReader()
            ' The result of Read is not checked, so when no row exists the column access throws.
            ' The handler then logs that and raises error 2000, and the same happens with a NULL
            ' note, because CStr cannot convert DBNull.
            reader.Read()
            Return CStr(reader("General_Notes"))

        Catch ex As Exception
            'log exception and update
            Call ExceptionManager.Publish(ex)
            Err.Raise(2000, "GetPatientNote", "SQL Error in GetPatientNote - " & ex.Message())
        Finally
            'close connection
            oleDbConn.Close()
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' For every billing note matching the '#...#' marker pattern, passes the note through
    ''' RemoveExistingPathologyNote and writes the result back with updatePatientNotes.
    ''' </summary>
    Public Sub RemoveExistingPathologyPatientNotes(ByVal configurationid As Integer)
        Dim oleDbConn As OleDbConnection

        Dim masterSelect As String
        Dim existingNote As String
        Dim newNote As String
        masterSelect = ""
        Dim command As OleDbCommand
        command = New OleDbCommand
        Dim reader As OleDbDataReader
        newNote = ""

        'setup a connection
        oleDbConn = New OleDbConnection

        Try
            ' Uses the same marker filter as getPathologyComments, so both methods act on the same
            ' set of rows.
            masterSelect = "SELECT patient_id, general_notes FROM PS_PATIENT_BILLING WHERE  (GENERAL_NOTES LIKE '%#%#%')"

            'open the connection
            oleDbConn.ConnectionString = sbuildMDW3ConnectionString(configurationid)
            oleDbConn.Open()

            'prepare command
            command.CommandText = masterSelect
            command.Connection = oleDbConn
            command.CommandType = CommandType.Text
            reader = command.ExecuteReader()
            ' Rows are streamed while each update runs on a second connection that
            ' updatePatientNotes opens. The reader's connection stays open until the Finally
            ' block.
            While (reader.Read())
                existingNote = CStr(reader("General_Notes"))
                newNote = RemoveExistingPathologyNote(existingNote)
                'replace existing note
                updatePatientNotes(CStr(reader("patient_id")), newNote, configurationid)
            End While

        Catch ex As Exception

            'log exception and update
            Call ExceptionManager.Publish(ex)
            Err.Raise(2000, "GetPatientNote", "SQL Error in GetPatientNote - " & ex.Message())
        Finally
            'close connection
            oleDbConn.Close()
        End Try
    End Sub


End Module
