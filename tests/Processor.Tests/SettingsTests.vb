''' <summary>
''' Saves application settings to the registry and reads them back into module fields, then checks
''' the validation of a date range and a data folder. The retrieval returns True only once the
''' Timestamp and TimestampHash values are stored. Every test uses a fresh TestHost, so no settings
''' carry over between tests.
''' </summary>
<Collection("Processor")>
Public Class SettingsTests

    <Fact>
    Public Sub SettingsAreSavedAndRetrievedAndNeedTheInstallDate()
        Using host As New TestHost(True, "Main surgery")
            ' Set before retrieval, so its surviving value shows that an unsaved setting leaves
            ' its field alone.
            m_CheckDOB = True
            SaveApplicationSetting("ApplicationSettings", "To", "practice@example.test")
            SaveApplicationSetting("ApplicationSettings", "SendEmail", True)
            SaveApplicationSetting("ApplicationSettings", "ConfigurationID", 2)
            SaveApplicationSetting("ApplicationSettings", "FromDate", "5/03/2026")
            ' Both licence names are saved, and the LicenceKey value is the one that ends up in
            ' m_LicenceKey.
            SaveApplicationSetting("ApplicationSettings", "LicKey", "old")
            SaveApplicationSetting("ApplicationSettings", "LicenceKey", "new")

            ' Without the timestamp values the retrieval returns False, yet the other fields are
            ' still loaded.
            Assert.False(RetrieveAllApplicationSettings())
            Assert.Equal("practice@example.test", gsTo)
            Assert.True(gSendEmail)
            Assert.Equal(2, m_ConfigurationID)
            Assert.Equal(New Date(2026, 3, 5), gFromDate)
            Assert.Equal("new", m_LicenceKey)
            ' A check that was never saved keeps its default.
            Assert.True(m_CheckDOB)

            ' Timestamp is an OLE Automation date, so 46000.5 reads back as that day at noon.
            SaveApplicationSetting("ApplicationSettings", "Timestamp", "46000.5")
            SaveApplicationSetting("ApplicationSettings", "TimestampHash", "0")
            Assert.True(RetrieveAllApplicationSettings())
            Assert.Equal(Date.FromOADate(46000.5), m_installDate)
        End Using
    End Sub

    <Fact>
    Public Sub SettingsAreValidWithDatesInOrderAndADatabase()
        Using host As New TestHost(False)
            ' Two Nothing dates pass. A from-date after the to-date fails, and so does a folder
            ' that does not exist.
            Assert.True(validateSettings(#3/5/2026#, #3/6/2026#, host.Folder))
            Assert.True(validateSettings(Nothing, Nothing, host.Folder))
            Assert.False(validateSettings(#3/6/2026#, #3/5/2026#, host.Folder))
            Assert.False(validateSettings(#3/5/2026#, #3/6/2026#, Path.Combine(host.Folder, "missing")))
        End Using
        Using host As New TestHost(True, "Main surgery")
            ' On a version 3 host the folder argument may be empty.
            Assert.True(validateSettings(#3/5/2026#, #3/6/2026#, ""))
        End Using
    End Sub
End Class
