''' <summary>
''' The patients whose notes hold pathology comments, in the configuration chosen on the Setup
''' tab.
''' </summary>
Public Class frmViewPathologyComments
    Inherits System.Windows.Forms.Form

    Friend WithEvents dgComments As System.Windows.Forms.DataGridView

    Public Sub New()
        MyBase.New()
        dgComments = New System.Windows.Forms.DataGridView()
        dgComments.Dock = DockStyle.Fill
        ' The grid only displays the query result, so editing and the blank new-row line are
        ' turned off.
        dgComments.ReadOnly = True
        dgComments.AllowUserToAddRows = False
        Controls.Add(dgComments)
        ClientSize = New Size(640, 400)
        StartPosition = FormStartPosition.CenterParent
        Text = "Pathology Comments"
    End Sub

    Private Sub frmViewPathologyComments_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' The configuration is read from the main form when this window loads, so later
            ' changes on the Setup tab need the window reopened. If the query fails, error 2000 is
            ' shown here and the grid stays empty.
            dgComments.DataSource = getPathologyComments(mainForm.UcConfigurations1.SelectedConfigurationID).Tables("Comments")
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
End Class
