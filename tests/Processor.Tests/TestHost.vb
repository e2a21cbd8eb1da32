Imports Microsoft.Win32
Imports Mono.Data.Sqlite

''' <summary>
''' A stand-in host for one test: its registry (the tests run with MONO_REGISTRY_PATH pointing at
''' a registry of their own), databases made from stubs/schema.sql, and a working folder holding
''' the report template, which becomes the current directory.
''' </summary>
Public NotInheritable Class TestHost
    Implements IDisposable

    Public Const HcnKey As String = "Software\Health Communication Network"
    Public Const V2Key As String = "Software\Medical Director for Windows"
    Public Const SettingsKey As String = "Software\Cynoren Computing\MD Result Recalls"
    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "recalls-tests-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly m_previousDirectory As String = Environment.CurrentDirectory

    ''' <summary>Version 3 with one configuration a database; version 2 with gsPath's folder.</summary>
    Public Sub New(ByVal v3 As Boolean, ParamArray ByVal configurations() As String)
        Directory.CreateDirectory(Folder)
        ClearRegistry()
        Dim binFolder As String = Path.GetDirectoryName(GetType(TestHost).Assembly.Location)
        File.Copy(Path.Combine(binFolder, "report template.htm"), Path.Combine(Folder, "report template.htm"))
        Environment.CurrentDirectory = Folder
        If v3 Then
            SetValue(HcnKey & "\Medical Director\path", "executable", Folder)
            SetValue(HcnKey & "\Database", "Server", Database(1))
            For i As Integer = 1 To configurations.Length
                SetValue(HcnKey & "\Configurations\" & i, "Description", configurations(i - 1))
                SetValue(HcnKey & "\Configurations\" & i, "Server", Database(i))
                CreateDatabase(Database(i))
            Next
        Else
            SetValue(V2Key & "\Path", "mdwpath", Folder)
            CreateDatabase(Path.Combine(Folder, "mdw2.sqlite"))
        End If
    End Sub

    Public Function Database(ByVal configuration As Integer) As String
        Return Path.Combine(Folder, "hcn" & configuration & ".sqlite")
    End Function

    Public Shared Sub SetValue(ByVal key As String, ByVal name As String, ByVal value As Object)
        Using k As RegistryKey = Registry.LocalMachine.CreateSubKey(key)
            k.SetValue(name, value)
        End Using
    End Sub

    Public Shared Function GetValue(ByVal key As String, ByVal name As String) As Object
        Using k As RegistryKey = Registry.LocalMachine.OpenSubKey(key)
            Return If(k Is Nothing, Nothing, k.GetValue(name))
        End Using
    End Function

    Private Sub CreateDatabase(ByVal file As String)
        Execute(file, IO.File.ReadAllText(Path.Combine(Path.GetDirectoryName(GetType(TestHost).Assembly.Location), "schema.sql")))
    End Sub

    Public Shared Sub Execute(ByVal file As String, ByVal sql As String)
        Using connection As New SqliteConnection("Data Source=" & file)
            connection.Open()
            Using command As New SqliteCommand(sql, connection)
                command.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    Public Shared Function Scalar(ByVal file As String, ByVal sql As String) As Object
        Using connection As New SqliteConnection("Data Source=" & file)
            connection.Open()
            Using command As New SqliteCommand(sql, connection)
                Return command.ExecuteScalar()
            End Using
        End Using
    End Function

    Private Shared Sub ClearRegistry()
        Registry.LocalMachine.DeleteSubKeyTree(HcnKey, False)
        Registry.LocalMachine.DeleteSubKeyTree(V2Key, False)
        Registry.LocalMachine.DeleteSubKeyTree(SettingsKey, False)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Environment.CurrentDirectory = m_previousDirectory
        ClearRegistry()
        Directory.Delete(Folder, True)
    End Sub
End Class
