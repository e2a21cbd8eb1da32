Namespace My
    Partial Friend Class MyApplication
        ' Under Mono, a main form that closes itself in Load (as frmMain does when the trial has
        ' expired) fails afterwards on its disposed window; the program is ending by then.
        Private Sub MyApplication_UnhandledException(ByVal sender As Object, ByVal e As Global.Microsoft.VisualBasic.ApplicationServices.UnhandledExceptionEventArgs) Handles Me.UnhandledException
            e.ExitApplication = True
            If MainForm IsNot Nothing AndAlso Not MainForm.IsDisposed Then
                Console.Error.WriteLine(e.Exception.ToString())
            End If
        End Sub
    End Class
End Namespace
