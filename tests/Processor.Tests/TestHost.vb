''' <summary>
''' A stand-in host for one test: its registry (the tests run with MONO_REGISTRY_PATH pointing at
''' a registry of their own), databases made from stubs/schema.sql, and a working folder holding
''' the report template, which becomes the current directory.
''' </summary>
Public NotInheritable Class TestHost
    Implements IDisposable

    ''' <summary>
    ''' These are the registry keys the code under test reads. All three are deleted on setup and
    ''' again in Dispose, so no test sees another test's values.
    ''' </summary>
    Public Const HcnKey As String = "Software\Health Communication Network"
    Public Const V2Key As String = "Software\Medical Director for Windows"
    Public Const SettingsKey As String = "Software\Cynoren Computing\MD Result Recalls"
    ''' <summary>
    ''' Each host gets a temporary folder with a unique name, which is deleted in Dispose.
    ''' </summary>
    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "recalls-tests-" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' Captured when the host is built, so Dispose can restore the current directory that New
    ''' changes.
    ''' </summary>
    Private ReadOnly m_previousDirectory As String = Environment.CurrentDirectory

    ''' <summary>Version 3 with one configuration a database; version 2 with gsPath's folder.</summary>
    Public Sub New(ByVal v3 As Boolean, ParamArray ByVal configurations() As String)
        Directory.CreateDirectory(Folder)
        ' The keys are cleared before writing, so values left by an earlier run are not read.
        ClearRegistry()
        Dim binFolder As String = Path.GetDirectoryName(GetType(TestHost).Assembly.Location)
        ' The template is copied from the test build folder. The working folder becomes the
        ' current directory, so relative file names resolve there.
        File.Copy(Path.Combine(binFolder, "report template.htm"), Path.Combine(Folder, "report template.htm"))
        Environment.CurrentDirectory = Folder
        If v3 Then
            ' Configurations are numbered from 1, and configuration i's Server is Database(i). The
            ' top-level Server is configuration 1's file.
            SetValue(HcnKey & "\Medical Director\path", "executable", Folder)
            SetValue(HcnKey & "\Database", "Server", Database(1))
            For i As Integer = 1 To configurations.Length
                SetValue(HcnKey & "\Configurations\" & i, "Description", configurations(i - 1))
                SetValue(HcnKey & "\Configurations\" & i, "Server", Database(i))
                CreateDatabase(Database(i))
            Next
        Else
            ' Version 2 records only a folder. OleDbConnection.Open adds VfpFileName to it, so the
            ' file name here must match that constant.
            SetValue(V2Key & "\Path", "mdwpath", Folder)
            CreateDatabase(Path.Combine(Folder, "mdw2.sqlite"))
        End If
    End Sub

    ''' <summary>
    ''' Worked out once per run, in the text form that date columns store, so seeded rows compare as
    ''' dates.
    ''' </summary>
    Private Shared ReadOnly Yesterday As String = Date.Today.AddDays(-1).ToString("yyyy-MM-dd 00:00:00")

    ''' <summary>Five patients and their results, on 5 to 10 March 2026 and yesterday.</summary>
    Public Shared Sub AddVersion3Patients(ByVal database As String)
        ' Each row serves a rule. Notes are plain, hold an old # block, or are empty. The
        ' pathology rows cover a full mismatch, differences the checks ignore, a placeholder DOB,
        ' an unknown notation code, a later date, and yesterday's result for runs with no dates
        ' saved.
        TestHost.Execute(database,
            "INSERT INTO CM_PATIENT VALUES (1, 'SMITH', 'John', '1960-04-02 00:00:00', '2123456781 1', '0298765432');" &
            "INSERT INTO CM_PATIENT VALUES (2, 'JONES', 'Mary', '1975-11-20 00:00:00', '3123456789', '0299990000');" &
            "INSERT INTO CM_PATIENT VALUES (3, 'MAC DONALD', 'Ann', '1980-01-01 00:00:00', '4123456789', NULL);" &
            "INSERT INTO CM_PATIENT VALUES (4, 'BROWN', 'Peter', '1990-05-05 00:00:00', NULL, NULL);" &
            "INSERT INTO CM_PATIENT VALUES (5, 'GREEN', 'Zoe', '1970-07-07 00:00:00', NULL, NULL);" &
            "INSERT INTO PS_PATIENT_BILLING VALUES (1, 'Allergic to penicillin');" &
            "INSERT INTO PS_PATIENT_BILLING VALUES (2, 'Prefers mornings #Check Patient DOB. Old#');" &
            "INSERT INTO PS_PATIENT_BILLING VALUES (3, '');" &
            "INSERT INTO MD_PATHOLOGY VALUES (1, 1, 'SMITH,John', '1960-04-02 00:00:00', '2123456781', 'R', '2026-03-05 00:00:00', 'Dr. John A. Brown', 'FBC', 'Low Hb');" &
            "INSERT INTO MD_PATHOLOGY VALUES (2, 2, 'JONES,Maree', '1975-11-21 00:00:00', '3999999999', 'D', '2026-03-05 09:30:00', 'Dr Ann Lee', 'LFT', 'Raised ALT');" &
            "INSERT INTO MD_PATHOLOGY VALUES (3, 3, 'MACDONALD,Ann Marie', '1980-01-01 00:00:00', '4123456780', 'N', '2026-03-06 00:00:00', 'Dr Ann Lee', 'TSH', 'Repeat in 6 weeks');" &
            "INSERT INTO MD_PATHOLOGY VALUES (4, 4, 'BROWN,Peter', '1990-05-05 00:00:00', NULL, 'N', '2026-03-06 00:00:00', 'Dr Ann Lee', 'UEC', '');" &
            "INSERT INTO MD_PATHOLOGY VALUES (5, 5, 'GREEN,Zoe', '1800-01-01 00:00:00', NULL, 'X', '2026-03-06 00:00:00', 'Dr Ann Lee', 'ESR', 'Normal');" &
            "INSERT INTO MD_PATHOLOGY VALUES (6, 1, 'SMITH,John', '1960-04-02 00:00:00', NULL, 'D', '2026-03-10 00:00:00', 'Dr Ann Lee', 'INR', 'High');" &
            "INSERT INTO MD_PATHOLOGY VALUES (7, 4, 'BROWN,Peter', '1990-05-05 00:00:00', NULL, 'R', '" & Yesterday & "', 'Dr Ann Lee', 'K', 'High');")
    End Sub

    ''' <summary>
    ''' Configuration n maps to hcn&lt;n&gt;.sqlite in the host folder.
    ''' </summary>
    Public Function Database(ByVal configuration As Integer) As String
        Return Path.Combine(Folder, "hcn" & configuration & ".sqlite")
    End Function

    Public Shared Sub SetValue(ByVal key As String, ByVal name As String, ByVal value As Object)
        ' CreateSubKey opens the key or creates it, so values can be written under keys that do
        ' not exist yet.
        Using k As RegistryKey = Registry.LocalMachine.CreateSubKey(key)
            k.SetValue(name, value)
        End Using
    End Sub

    Public Shared Function GetValue(ByVal key As String, ByVal name As String) As Object
        Using k As RegistryKey = Registry.LocalMachine.OpenSubKey(key)
            ' A missing key returns Nothing instead of throwing.
            Return If(k Is Nothing, Nothing, k.GetValue(name))
        End Using
    End Function

    Private Sub CreateDatabase(ByVal file As String)
        ' The schema file is read from beside the test assembly and run as a single
        ' multi-statement command.
        Execute(file, IO.File.ReadAllText(Path.Combine(Path.GetDirectoryName(GetType(TestHost).Assembly.Location), "schema.sql")))
    End Sub

    ''' <summary>
    ''' No FailIfMissing option is given, so a missing file is created. The connection closes before
    ''' the code under test opens the file.
    ''' </summary>
    Public Shared Sub Execute(ByVal file As String, ByVal sql As String)
        Using connection As New SqliteConnection("Data Source=" & file)
            connection.Open()
            Using command As New SqliteCommand(sql, connection)
                command.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Returns the first column of the first row, on its own short-lived connection.
    ''' </summary>
    Public Shared Function Scalar(ByVal file As String, ByVal sql As String) As Object
        Using connection As New SqliteConnection("Data Source=" & file)
            connection.Open()
            Using command As New SqliteCommand(sql, connection)
                Return command.ExecuteScalar()
            End Using
        End Using
    End Function

    Private Shared Sub ClearRegistry()
        ' False makes deleting an absent key a no-op.
        Registry.LocalMachine.DeleteSubKeyTree(HcnKey, False)
        Registry.LocalMachine.DeleteSubKeyTree(V2Key, False)
        Registry.LocalMachine.DeleteSubKeyTree(SettingsKey, False)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Undoes New: the directory is restored first, then the keys are cleared and the folder is
        ' removed.
        Environment.CurrentDirectory = m_previousDirectory
        ClearRegistry()
        Directory.Delete(Folder, True)
    End Sub
End Class
