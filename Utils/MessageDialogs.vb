''' <summary>
''' Wraps MessageBox.Show and picks the buttons and icon for each kind of message, with one caption
''' shared through SetCaption. Until SetCaption runs, that caption is Nothing, so call it at
''' start-up before any dialog is shown. Every method returns the DialogResult so callers can branch
''' on the button the user pressed.
''' </summary>
Public Module MessageDialogs
    Private m_messageBoxCaption As String
    Public Sub SetCaption(ByVal sMessageBoxCaption As String)
        m_messageBoxCaption = sMessageBoxCaption
    End Sub

    Public Function ShowQuestion(ByVal sMessage As String) As DialogResult
        Return MessageBox.Show(sMessage, m_messageBoxCaption, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
    End Function
    Public Function ShowQuestionOwned(ByVal sMessage As String, ByVal owner As Form) As DialogResult
        ' With an owner, the box is modal to that form rather than to whichever window is
        ' currently active.
        Return MessageBox.Show(owner, sMessage, m_messageBoxCaption, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
    End Function
    Public Function ShowQuestionWithButtons(ByVal sMessage As String, ByVal buttons As MessageBoxButtons) As DialogResult
        ' Only the buttons vary here, so a caller that passes YesNoCancel must also handle Cancel.
        Return MessageBox.Show(sMessage, m_messageBoxCaption, buttons, MessageBoxIcon.Question)
    End Function
    Public Function ShowInformation(ByVal sMessage As String) As DialogResult
        Return MessageBox.Show(sMessage, m_messageBoxCaption, MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Function
    Public Function ShowInformationWithCaption(ByVal sMessage As String, ByVal sCaption As String) As DialogResult
        ' This is the one method that ignores the shared caption.
        Return MessageBox.Show(sMessage, sCaption, MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Function
    Public Function ShowWarning(ByVal sMessage As String) As DialogResult
        Return MessageBox.Show(sMessage, m_messageBoxCaption, MessageBoxButtons.OK, MessageBoxIcon.Warning)
    End Function
    Public Function ShowError(ByVal sMessage As String) As DialogResult
        Return MessageBox.Show(sMessage, m_messageBoxCaption, MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Function
End Module
