''' <summary>
''' Schedules the overnight run as a daily task of the Windows Task Scheduler, through
''' schtasks.exe: /Create with the task's XML, /Delete, and /Query /XML to read it back.
''' </summary>
Partial Public Class ucSchedule

    ''' <summary>
    ''' StartBoundary is looked up in this namespace; it has to match the xmlns written in
    ''' taskDefinition, or the read-back finds nothing.
    ''' </summary>
    Private Const TaskNamespace As String = "http://schemas.microsoft.com/windows/2004/02/mit/task"
    Private m_HelpProvider As System.Windows.Forms.HelpProvider
    ''' <summary>
    ''' True once the scheduler has been read, on Load or on the first save, so the state is read
    ''' only once.
    ''' </summary>
    Private m_isLoaded As Boolean = False

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' The default start is 02:00 today, and the picker stays disabled until the run is ticked.
        dtStartTime.Value = Date.Today.AddHours(2)
        dtStartTime.Enabled = False
    End Sub

    Public Property TaskApplicationName As String
    Public Property TaskComment As String
    Public Property TaskCreator As String
    Public Property TaskName As String
    Public Property TaskParameters As String
    Public Property TaskWorkingDirectory As String

    ' PROPERTY TO SET external helpProvider ( it can be changed any time )
    Public Property HelpProvider() As System.Windows.Forms.HelpProvider
        Get
            Return m_HelpProvider
        End Get
        Set(ByVal Value As System.Windows.Forms.HelpProvider)
            m_HelpProvider = Value
            ' Setting Nothing keeps the current provider.
            If Not IsNothing(m_HelpProvider) Then
                ' The help strings move to the new provider with it.
                For Each c As Control In New Control() {ckScheduled, dtStartTime}
                    ' Help is turned off on the old provider so only the new one answers for these
                    ' controls.
                    HelpProvider1.SetShowHelp(c, False)
                    m_HelpProvider.SetHelpString(c, HelpProvider1.GetHelpString(c))
                    m_HelpProvider.SetShowHelp(c, True)
                Next
                ' Later assignments copy their strings from this provider, since HelpProvider1 now
                ' refers to it.
                HelpProvider1 = m_HelpProvider
            End If
        End Set
    End Property

    Private Sub ucSchedule_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Not m_isLoaded Then loadTaskSettings()
    End Sub

    Private Sub ckScheduled_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ckScheduled.CheckedChanged
        dtStartTime.Enabled = ckScheduled.Checked
    End Sub

    ''' <summary>
    ''' Shows whether the task is scheduled and its start time, as the scheduler holds it.
    ''' </summary>
    Private Sub loadTaskSettings()
        ' Without a task name nothing is queried and m_isLoaded stays False, so the next Load or
        ' save tries again.
        If IsNothing(TaskName) Then Exit Sub
        Dim output As String = ""
        ' An exit code of 0 means the task exists, and the output then holds its XML definition.
        Dim scheduled As Boolean = runSchtasks("/Query /TN " & quoted(TaskName) & " /XML", output) = 0
        If scheduled Then
            Dim task As XDocument = XDocument.Parse(output.Trim())
            Dim start As XElement = task.Descendants(XName.Get("StartBoundary", TaskNamespace)).FirstOrDefault()
            If Not IsNothing(start) Then
                ' Only the time of day is kept and placed on today, e.g. a boundary ending
                ' T02:30:00 shows as 02:30.
                dtStartTime.Value = Date.Today.Add(Date.Parse(start.Value, Globalization.CultureInfo.InvariantCulture).TimeOfDay)
            End If
        End If
        ' Setting the tick raises CheckedChanged, which enables or disables the picker to match.
        ckScheduled.Checked = scheduled
        m_isLoaded = True
    End Sub

    ''' <summary>
    ''' Creates or replaces the daily task, or deletes it when the run is unticked. A failure
    ''' raises.
    ''' </summary>
    Public Sub saveTaskSettings()
        ' Reads the scheduler first if Load has not run.
        If Not m_isLoaded Then loadTaskSettings()
        Dim output As String = ""
        If ckScheduled.Checked Then
            ' The definition goes through a temporary file because /Create reads it from a path;
            ' it is deleted in Finally, even when schtasks fails or the exception is raised.
            Dim file As String = IO.Path.GetTempFileName()
            Try
                IO.File.WriteAllText(file, taskDefinition().ToString(), System.Text.Encoding.Unicode)
                ' /F replaces an existing task of the same name, so a new time is saved without
                ' deleting first.
                If runSchtasks("/Create /TN " & quoted(TaskName) & " /XML " & quoted(file) & " /F", output) <> 0 Then
                    Throw New ApplicationException("Unable to schedule " & TaskName & ". " & output)
                End If
            Finally
                IO.File.Delete(file)
            End Try
        ElseIf runSchtasks("/Query /TN " & quoted(TaskName), output) = 0 Then
            If runSchtasks("/Delete /TN " & quoted(TaskName) & " /F", output) <> 0 Then
                Throw New ApplicationException("Unable to remove " & TaskName & ". " & output)
            End If
        End If
    End Sub

    Private Function taskDefinition() As XDocument
        ' Today's date plus the picker's time gives the first run; the daily interval repeats it
        ' from then on.
        Dim startTime As Date = Date.Today.Add(dtStartTime.Value.TimeOfDay)
        Return <?xml version="1.0" encoding="UTF-16"?>
               <Task version="1.2" xmlns="http://schemas.microsoft.com/windows/2004/02/mit/task">
                   <RegistrationInfo>
                       <Author><%= TaskCreator %></Author>
                       <Description><%= TaskComment %></Description>
                   </RegistrationInfo>
                   <Triggers>
                       <CalendarTrigger>
                           <StartBoundary><%= startTime.ToString("yyyy-MM-ddTHH:mm:ss") %></StartBoundary>
                           <Enabled>true</Enabled>
                           <ScheduleByDay>
                               <DaysInterval>1</DaysInterval>
                           </ScheduleByDay>
                       </CalendarTrigger>
                   </Triggers>
                   <Actions Context="Author">
                       <Exec>
                           <Command><%= IO.Path.Combine(TaskWorkingDirectory, TaskApplicationName) %></Command>
                           <Arguments><%= TaskParameters %></Arguments>
                           <WorkingDirectory><%= TaskWorkingDirectory %></WorkingDirectory>
                       </Exec>
                   </Actions>
               </Task>
    End Function

    ''' <summary>
    ''' The quotes keep a name with spaces, e.g. MD Result Recalls, as one schtasks argument.
    ''' </summary>
    Private Shared Function quoted(ByVal text As String) As String
        Return """" & text & """"
    End Function

    ''' <summary>
    ''' Returns the exit code of schtasks, with its standard output and error joined into output for
    ''' the callers' checks and messages.
    ''' </summary>
    Private Shared Function runSchtasks(ByVal arguments As String, ByRef output As String) As Integer
        Dim start As New ProcessStartInfo("schtasks.exe", arguments)
        start.UseShellExecute = False
        start.CreateNoWindow = True
        start.RedirectStandardOutput = True
        start.RedirectStandardError = True
        Using schtasks As Process = Process.Start(start)
            ' Both streams are read to the end before waiting for exit.
            output = schtasks.StandardOutput.ReadToEnd() & schtasks.StandardError.ReadToEnd()
            schtasks.WaitForExit()
            Return schtasks.ExitCode
        End Using
    End Function
End Class
