''' <summary>
''' Runs an action on a WinForms timer, so that a test can act in the modal dialogs the code
''' under test opens and waits on.
''' </summary>
Public NotInheritable Class Ticker
    Implements IDisposable

    Private ReadOnly m_timer As New System.Windows.Forms.Timer() With {.Interval = 100}

    Public Sub New(ByVal onTick As Action(Of Form))
        AddHandler m_timer.Tick, Sub()
                                     For Each open As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                         If open.Modal Then onTick(open)
                                     Next
                                 End Sub
        m_timer.Start()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m_timer.Dispose()
    End Sub
End Class
