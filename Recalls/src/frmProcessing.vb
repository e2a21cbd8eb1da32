''' <summary>
''' The modal progress dialog shown while the search runs; frmMain closes it when the worker
''' finishes.
''' </summary>
Public Class frmProcessing
    Inherits System.Windows.Forms.Form

    Friend WithEvents lblProcessing As System.Windows.Forms.Label

    Public Sub New()
        MyBase.New()
        lblProcessing = New System.Windows.Forms.Label()
        lblProcessing.Dock = DockStyle.Fill
        lblProcessing.TextAlign = ContentAlignment.MiddleCenter
        Controls.Add(lblProcessing)
        ClientSize = New Size(240, 64)
        FormBorderStyle = FormBorderStyle.FixedDialog
        ControlBox = False
        ShowInTaskbar = False
        Text = "Result Recalls"
    End Sub

    Public WriteOnly Property ProcessingLabel() As String
        Set(ByVal Value As String)
            lblProcessing.Text = Value
        End Set
    End Property
End Class
