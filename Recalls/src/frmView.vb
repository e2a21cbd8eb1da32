''' <summary>
''' The results of a search, one report line a row; item 0 is the heading that Print repeats on
''' every page.
''' </summary>
Public Class frmView
    Inherits System.Windows.Forms.Form

    Friend WithEvents lbResults As System.Windows.Forms.ListBox
    Friend WithEvents pbPrint As System.Windows.Forms.Button
    Friend WithEvents pbClose As System.Windows.Forms.Button

    Public Sub New()
        MyBase.New()
        lbResults = New System.Windows.Forms.ListBox()
        pbPrint = New System.Windows.Forms.Button()
        pbClose = New System.Windows.Forms.Button()
        ' Courier New is fixed-width, so report lines built from padded text keep their columns
        ' aligned, and the horizontal scrollbar lets long lines be scrolled instead of cut off.
        lbResults.Font = New Font("Courier New", 8)
        lbResults.HorizontalScrollbar = True
        lbResults.SetBounds(8, 8, 776, 480)
        ' Anchoring all four sides makes the list grow and shrink with the form, while both
        ' buttons are anchored bottom-right and stay in that corner.
        lbResults.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        pbPrint.Text = "&Print"
        pbPrint.SetBounds(616, 496, 80, 24)
        pbPrint.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
        pbClose.Text = "&Close"
        pbClose.SetBounds(704, 496, 80, 24)
        pbClose.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
        ' With DialogResult set and CancelButton pointing at this button, a click or Escape closes
        ' the form when it is shown with ShowDialog, so no Click handler is needed.
        pbClose.DialogResult = DialogResult.Cancel
        ClientSize = New Size(792, 528)
        Controls.AddRange(New Control() {lbResults, pbPrint, pbClose})
        CancelButton = pbClose
        StartPosition = FormStartPosition.CenterParent
        Text = "Result Recalls"
    End Sub

    ' Prints the listed lines to the printer chosen on the Setup tab.
    Private Sub pbPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pbPrint.Click
        Try
            ' The ArrayList constructor copies the list items, so heading item 0 and every result
            ' line go to PrintReport in display order.
            PrintReport(New ArrayList(lbResults.Items), gsPrinter, 0, 0)
        Catch ex As Exception
            ' A print failure is published and reported, and the form stays open.
            Microsoft.ApplicationBlocks.ExceptionManagement.ExceptionManager.Publish(ex)
            MsgBox("Unable to print - " & ex.Message, MsgBoxStyle.Exclamation, "Print")
        End Try
    End Sub
End Class
