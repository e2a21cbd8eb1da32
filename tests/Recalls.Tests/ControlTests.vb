''' <summary>
''' The three setting panels on a window, as frmMain holds them.
''' </summary>
<Collection("Forms")>
Public Class ControlTests

    <Fact>
    Public Sub EmailSettingsAreCheckedOnlyWhenSending()
        Dim messages As Integer = 0
        ' The ticker closes every modal dialog that opens while the settings are checked and
        ' counts it, so each refused save is expected to show exactly one message.
        Using window As New Form(), email As New ucEmail.ucEmailSetup(), closer As New Ticker(Sub(dialog)
                                                                                                  messages += 1
                                                                                                  dialog.Close()
                                                                                              End Sub)
            email.Recipient = "doctor@example.test"
            email.from = "recalls@example.test"
            email.Subject = "Overnight recalls"
            email.EnableSend = True
            window.Controls.Add(email)
            window.Show()
            Dim box = Function(name As String) email.Controls.Find(name, True)(0)

            ' The control was filled with a valid recipient, sender, subject and sending on, so
            ' this save passes and shows nothing.
            Assert.True(email.saveSettings())
            ' A recipient that is not a full address has to fail the save; the next two cases fail
            ' on a bad CC and on an empty subject.
            box("efTo").Text = "doctor"
            Assert.False(email.saveSettings())
            box("efTo").Text = "doctor@example.test"
            box("efCC").Text = "nurse"
            Assert.False(email.saveSettings())
            box("efCC").Text = ""
            box("efSubject").Text = ""
            Assert.False(email.saveSettings())
            ' One message for each of the three refused saves.
            Assert.Equal(3, messages)

            ' With sending unticked the save passes even though the subject is still empty, which
            ' is what the test name claims.
            CType(box("ckSendByEmail"), CheckBox).Checked = False
            Assert.True(email.saveSettings())
            ' EnableSend follows the checkbox, while Recipient keeps the value typed earlier.
            Assert.False(email.EnableSend)
            Assert.Equal("doctor@example.test", email.Recipient)

            ' A container that saves on OptionsChanged reads the edit that raised it.
            Dim saved As String = ""
            ' The handler joins all six properties, so whichever box raised the event, its new
            ' value is found only if the property was updated before OptionsChanged fired.
            AddHandler email.OptionsChanged, Sub() saved = String.Join(" ", email.Recipient, email.cc, email.bcc, email.from, email.Subject, email.SMTP)
            For Each name As String In {"efTo", "efCC", "efBCC", "efFrom", "efSubject", "efSMTP"}
                box(name).Text = name & "@example.test"
                Assert.Contains(name & "@example.test", saved)
            Next
        End Using
    End Sub

    <Fact>
    Public Sub TheDatabaseSelectorListsTheHostsConfigurations()
        Using host As New TestHost(True, "Main surgery", "Branch"), window As New Form(), selector As New ucConfigurations.ucConfigurations()
            window.Controls.Add(selector)
            window.Show()
            Dim databases As ComboBox = CType(selector.Controls("cbDatabases"), ComboBox)

            Assert.Equal({"Main surgery", "Branch"}, databases.Items.Cast(Of String)().ToArray())
            databases.SelectedIndex = 1
            ' The second listed configuration, Branch, is expected to carry ID 2.
            Assert.Equal(2, selector.SelectedConfigurationID)
            Assert.Equal("Branch", selector.SelectedConfigurationDescription)
        End Using
    End Sub

    ''' <summary>
    ''' Both parts of the schedule test build the control with the same task settings, so the second
    ''' instance queries the task the first one created.
    ''' </summary>
    Private Shared Function NewSchedule(ByVal window As Form) As ucSchedule.ucSchedule
        Dim schedule As New ucSchedule.ucSchedule()
        schedule.TaskApplicationName = "RecallConsole.exe"
        schedule.TaskComment = "MD Result Recalls Overnight report"
        schedule.TaskCreator = "practice"
        schedule.TaskName = "MD Result Recalls"
        schedule.TaskParameters = ""
        schedule.TaskWorkingDirectory = "/opt/recalls"
        window.Controls.Add(schedule)
        ' Showing the form raises the control's Load, which reads the task's current state from
        ' the scheduler.
        window.Show()
        Return schedule
    End Function

    <Fact>
    Public Sub TheOvernightRunIsScheduledDailyReadBackAndRemoved()
        Dim task As String = Path.Combine(Environment.GetEnvironmentVariable("SCHTASKS_DIR"), "MD Result Recalls.xml")
        Using window As New Form()
            Dim schedule As ucSchedule.ucSchedule = NewSchedule(window)
            CType(schedule.Controls("ckScheduled"), CheckBox).Checked = True
            ' Today plus 2.5 hours is 02:30, which taskDefinition writes as a StartBoundary ending
            ' in T02:30:00.
            CType(schedule.Controls("dtStartTime"), DateTimePicker).Value = Date.Today.AddHours(2.5)
            schedule.saveTaskSettings()

            ' The definition is read as UTF-16, matching the encoding saveTaskSettings writes.
            Dim definition As String = File.ReadAllText(task, System.Text.Encoding.Unicode)
            Assert.Contains("T02:30:00</StartBoundary>", definition)
            Assert.Contains("<DaysInterval>1</DaysInterval>", definition)
            ' The command is the working directory combined with the application name.
            Assert.Contains("<Command>/opt/recalls/RecallConsole.exe</Command>", definition)
            Assert.Contains("<WorkingDirectory>/opt/recalls</WorkingDirectory>", definition)
            Assert.Contains("<Description>MD Result Recalls Overnight report</Description>", definition)
        End Using
        Using window As New Form()
            Dim schedule As ucSchedule.ucSchedule = NewSchedule(window)
            ' A fresh control reads the task back on Load, so the tick and 02:30 come from the
            ' scheduler, not from the first control.
            Assert.True(CType(schedule.Controls("ckScheduled"), CheckBox).Checked)
            Assert.Equal(New TimeSpan(2, 30, 0), CType(schedule.Controls("dtStartTime"), DateTimePicker).Value.TimeOfDay)

            CType(schedule.Controls("ckScheduled"), CheckBox).Checked = False
            schedule.saveTaskSettings()
            Assert.False(File.Exists(task))
            ' Removing again must not raise, because the query finds no task and the delete is
            ' skipped.
            schedule.saveTaskSettings()
        End Using
    End Sub
End Class

''' <summary>
''' Both form test classes share this collection so they run one at a time, since Ticker acts on
''' every open form and the tests share the task and settings.
''' </summary>
<CollectionDefinition("Forms", DisableParallelization:=True)>
Public Class FormsCollection
End Class
