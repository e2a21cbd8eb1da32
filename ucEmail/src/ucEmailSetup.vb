Imports System.Text.RegularExpressions

Partial Public Class ucEmailSetup
    Inherits System.Windows.Forms.UserControl

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    ' OPTIONS BEGIN
    '  OPTIONS ARE ALL CHECKED IN LOAD() 
    '   These variables contain the options
    Private m_BCC As String
    Private m_CC As String
    Private m_To As String
    Private m_From As String
    Private m_Subject As String
    Private m_SMTP As String
    Private m_EnableSend As Boolean
    ' This is a reference to an external helpProvider used by the outside module
    ' not a copy of info on the container in which this panel resides.
    Private m_HelpProvider As System.Windows.Forms.HelpProvider
    ' This should be true once the panel is created and ready to recieve events.
    Private m_isLoaded As Boolean = False
    'OPTIONS END


    'On an options change event this event is fired.
    Public Event OptionsChanged()
    ' Allow the label attached to the send check box to be variable.
    Private m_sendLabel As String = "Send nightly output via Email?"

    ' Property to change label on the CheckBox.
    Public Property SendCheckBoxLabel() As String
        Get
            Return m_sendLabel
        End Get

        Set(ByVal Value As String)
            m_sendLabel = Value
            ' Unlike the option properties, this reaches the control at once.
            ckSendByEmail.Text = Value
        End Set
    End Property


    ' PROPERTY TO SET external helpProvider ( it can be changed any time )
    Public Property HelpProvider() As System.Windows.Forms.HelpProvider
        Get
            Return m_HelpProvider
        End Get

        Set(ByVal Value As System.Windows.Forms.HelpProvider)
            m_HelpProvider = Value
            'set the internal controls helpprovider is the external changed 
            If Not IsNothing(m_HelpProvider) Then
                ' Nothing keeps the current internal provider. The help strings move to the new
                ' provider with it.
                For Each c As Control In New Control() {efTo, efFrom, efCC, efBCC, efSubject, efSMTP, ckSendByEmail}
                    HelpProvider1.SetShowHelp(c, False)
                    m_HelpProvider.SetHelpString(c, HelpProvider1.GetHelpString(c))
                    m_HelpProvider.SetShowHelp(c, True)
                Next
                HelpProvider1 = m_HelpProvider
            End If
        End Set
    End Property

    ' BEGIN OPTION PROPERTIES

    'blind Carbon copy address
    Public Property bcc() As String
        Get
            Return m_BCC
        End Get

        Set(ByVal Value As String)
            ' Copied into efBCC only in Load; setting it afterwards changes the stored value, not
            ' the box.
            m_BCC = Value
        End Set
    End Property


    ' Carbon copy
    Public Property cc() As String
        Get
            Return m_CC
        End Get

        Set(ByVal Value As String)
            m_CC = Value
        End Set
    End Property

    ' recipent address
    Public Property Recipient() As String
        Get
            Return m_To
        End Get

        Set(ByVal Value As String)
            m_To = Value
        End Set
    End Property

    ' sender address
    Public Property from() As String
        Get
            Return m_From
        End Get

        Set(ByVal Value As String)
            m_From = Value
        End Set
    End Property

    ' smtp server 
    Public Property SMTP() As String
        Get
            Return m_SMTP
        End Get

        Set(ByVal Value As String)
            m_SMTP = Value
        End Set
    End Property

    ' email subject
    Public Property Subject() As String
        Get
            Return m_Subject
        End Get

        Set(ByVal Value As String)
            m_Subject = Value
        End Set
    End Property

    ' send output via email
    Public Property EnableSend() As Boolean
        Get
            Return m_EnableSend
        End Get

        Set(ByVal Value As Boolean)
            ' Copied into ckSendByEmail only in Load; setting it afterwards neither ticks the box
            ' nor enables the fields.
            m_EnableSend = Value
        End Set
    End Property
    ' END OPTION PROPERTIES


    Private Sub ucEmailSetup_Load( _
        ByVal sender As System.Object, _
        ByVal e As System.EventArgs) _
        Handles MyBase.Load
        'set the values fo the cotnrol to the values found in the control registry
        efBCC.Text = m_BCC
        ' Each assignment fires its TextChanged handler, which writes the same value back without
        ' raising OptionsChanged.
        efCC.Text = m_CC
        efFrom.Text = m_From
        efTo.Text = m_To
        efSubject.Text = m_Subject
        ' CheckedChanged fires only if this changes the box, so an unchecked start never reaches
        ' enableControls there; the call at the end of Load covers that case.
        ckSendByEmail.Checked = m_EnableSend
        efSMTP.Text = m_SMTP

        ' set the internal controls helpprovider to the external one
        '  if it was set before this control was added to the collection
        If Not IsNothing(m_HelpProvider) Then
            HelpProvider1 = m_HelpProvider
        End If
        ' those changes that occured before now were just loads.
        ' now process only changes so that they can be saved for restore.
        m_isLoaded = True
        ' be sure checked or unchecked view is correct
        enableControls(m_EnableSend)

    End Sub

    ''' <summary>
    ''' Stops at the first failing check after showing its message. With sending off nothing is
    ''' checked, and SMTP is never checked.
    ''' </summary>
    Public Function saveSettings() As Boolean
        ' errorcheck
        If ckSendByEmail.Checked Then
            ' Whitespace-only text counts as supplied here; ValidEmail then rejects it for To and
            ' From, but not for Subject.
            If efTo.Text = "" _
                Or efFrom.Text = "" _
                    Or efSubject.Text = "" Then
                MsgBox( _
                    "Email recipient, sender and subject must be supplied if results are to be sent via email", _
                    MsgBoxStyle.Exclamation)
                Return False
            End If
            ' check email format
            If Not ValidEmail(efTo.Text) Then
                MsgBox( _
                    """" + efTo.Text + """ is not a valid email address.", _
                    MsgBoxStyle.Exclamation, _
                    "Invalid email address")
                Return False
            End If

            If Not ValidEmail(efFrom.Text) Then
                MsgBox( _
                    """" + efFrom.Text + """ is not a valid email address.", _
                    MsgBoxStyle.Exclamation, _
                    "Invalid email address")
                Return False
            End If

            ' An empty cc is allowed; only a non-empty one must pass ValidEmail.
            If Not efCC.Text = "" And Not ValidEmail(efCC.Text) Then
                MsgBox( _
                    """" + efCC.Text + """ is not a valid email address.", _
                    MsgBoxStyle.Exclamation, _
                    "Invalid email address")
                Return False
            End If

            If Not efBCC.Text = "" And Not ValidEmail(efBCC.Text) Then
                MsgBox( _
                    """" + efBCC.Text + """ is not a valid email address.", _
                    MsgBoxStyle.Exclamation, _
                    "Invalid email address")
                Return False
            End If
        End If
        ' no errors found in email options
        Return True
    End Function
    Private Sub optionsHaveChanged()
        'raise event
        If m_isLoaded Then
            ' Before Load completes, changes are initial loads, not user edits.
            RaiseEvent OptionsChanged()
        End If
    End Sub

    ''' <summary>
    ''' Store first so OptionsChanged listeners read the new EnableSend.
    ''' </summary>
    Private Sub ckSendByEmail_CheckedChanged_1( _
        ByVal sender As System.Object, _
        ByVal e As System.EventArgs) _
        Handles ckSendByEmail.CheckedChanged
        ' SAVE THE OPTION FIRST
        m_EnableSend = ckSendByEmail.Checked
        ' SET CONTROLS
        enableControls(m_EnableSend)
        ' Notify the Containier (probably state registry) of the options changes.
        optionsHaveChanged()
    End Sub

    ''' <summary>
    ''' ckSendByEmail itself is left enabled so sending can be switched back on.
    ''' </summary>
    Private Sub enableControls(ByVal enabled As Boolean)
        efBCC.Enabled = enabled
        efCC.Enabled = enabled
        efFrom.Enabled = enabled
        efSMTP.Enabled = enabled
        efSubject.Enabled = enabled
        efTo.Enabled = enabled
    End Sub
    ' TEXT CHANGED CHECKS ON ALL TEXT BOXES
    Private Sub efTo_TextChanged_1( _
        ByVal sender As System.Object, _
        ByVal e As System.EventArgs) _
        Handles efTo.TextChanged
        ' Load fills these boxes too, but optionsHaveChanged ignores those changes until
        ' m_isLoaded is set. m_To takes the new text first, so a listener reading Recipient sees it.
        ' save change
        m_To = sender.text
        optionsHaveChanged()
    End Sub

    Private Sub efCC_TextChanged_1( _
        ByVal sender As System.Object, _
        ByVal e As System.EventArgs) _
        Handles efCC.TextChanged
        ' Same order as efTo: during OptionsChanged, cc already returns the new text.
        ' save change
        m_CC = sender.text
        optionsHaveChanged()
    End Sub

    Private Sub efBCC_TextChanged_1( _
        ByVal sender As System.Object, _
        ByVal e As System.EventArgs) _
        Handles efBCC.TextChanged
        ' Same order as efTo: during OptionsChanged, bcc already returns the new text.
        ' save change
        m_BCC = sender.text
        optionsHaveChanged()
    End Sub


    Private Sub efFrom_TextChanged_1( _
        ByVal sender As System.Object, _
        ByVal e As System.EventArgs) _
        Handles efFrom.TextChanged
        ' Same order as efTo: during OptionsChanged, from already returns the new text.
        ' save change
        m_From = sender.text
        optionsHaveChanged()
    End Sub

    Private Sub efSubject_TextChanged_1( _
        ByVal sender As System.Object, _
        ByVal e As System.EventArgs) _
        Handles efSubject.TextChanged
        ' Same order as efTo: during OptionsChanged, Subject already returns the new text.
        ' save change
        m_Subject = sender.text
        optionsHaveChanged()
    End Sub

    Private Sub efSMTP_TextChanged_1( _
        ByVal sender As System.Object, _
        ByVal e As System.EventArgs) _
        Handles efSMTP.TextChanged
        ' Same order as efTo: during OptionsChanged, SMTP already returns the new text.
        ' save change
        m_SMTP = sender.text
        optionsHaveChanged()
    End Sub

    Public Function ValidEmail(ByVal strCheck As String) As Boolean
        Dim objRegEx As Regex = New Regex("^\S+@\S+\.\S+$")
        If objRegEx.IsMatch(strCheck) Then
            Return True
        Else
            Return False
        End If
    End Function


End Class
