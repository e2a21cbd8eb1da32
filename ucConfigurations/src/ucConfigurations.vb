' Loads configuration descriptions from an HCNConfiguration into cbDatabases when the control
' loads, and tracks the chosen configuration number in m_currentID, which setID sets directly or a
' selection change looks up by description.
Partial Public Class ucConfigurations

    Private hcn As New HCN.HCNConfiguration()
    Private m_currentID As Integer

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Public ReadOnly Property SelectedConfigurationID() As Integer
        Get
            Return m_currentID
        End Get
    End Property
    Public ReadOnly Property SelectedConfigurationDescription() As String
        Get
            Return hcn.Description(m_currentID)
        End Get
    End Property
    Public Sub setID(ByVal ID As Integer)
        m_currentID = ID
        ' A selection change here raises SelectedIndexChanged, which sets m_currentID again from
        ' the description.
        cbDatabases.SelectedItem = hcn.Description(ID)
    End Sub
    Private Sub ucConfigurations_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If hcn.ConfigurationCount > 0 Then
            ' Items are added for numbers 1 to ConfigurationCount, so index 0 holds configuration
            ' 1.
            For i As Integer = 1 To hcn.ConfigurationCount
                cbDatabases.Items.Add(hcn.Description(i))
            Next
        End If
    End Sub

    Private Sub cbDatabases_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbDatabases.SelectedIndexChanged
        m_currentID = hcn.ConfigurationNumber(CStr(cbDatabases.SelectedItem))
    End Sub
End Class
