''' <summary>
''' The main window and the state of its search, shared with the worker thread and the dialogs.
''' </summary>
Public Module variables
    Public mainForm As frmMain
    Public m_processingThread As Thread
    Public m_searching As Boolean
    Public m_searchAborted As Boolean
    Public m_FromDate As Date
    Public m_ToDate As Date
    Public m_includeDiscussItems As Boolean
    Public m_includeSeeCommentsItems As Boolean
    Public m_includeUrgentItems As Boolean
    Public m_body As String
End Module
