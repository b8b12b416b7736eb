''' <summary>
''' Login dialog whose OK button checks the user-name and log-level boxes, saves My.Settings and
''' clears DialogIsCancelled only when both pass. Cancel, or a failed check, leaves
''' DialogIsCancelled True for the caller to read after the form closes. The log-level box accepts
''' only a single digit typed from the keyboard.
''' </summary>
Public Class F_VerkDbLogin
    ''' <summary>
    ''' Starts True, so closing the form any way other than a successful OK reports the dialog as
    ''' cancelled.
    ''' </summary>
    Public DialogIsCancelled As Boolean = True
    ''' <summary>
    ''' Each read shows a message box for the first check that fails. The user name must be
    ''' non-empty without trimming. The log level must be non-blank.
    ''' </summary>
    Public ReadOnly Property DialogResultOK() As Boolean
        Get
            DialogResultOK = True
            If DialogResultOK = True AndAlso TXT_HMapVerkDB_UserName.Text.Length > 0 Then
                DialogResultOK = True
            Else
                DialogResultOK = False
                MsgBox("Kein Username angegeben, Abbruch", MsgBoxStyle.Critical)
            End If
            If DialogResultOK = True AndAlso TXT_DbLogLevel.Text.Trim.Length > 0 Then
                DialogResultOK = True
            ElseIf DialogResultOK = True Then
                DialogResultOK = False
                MsgBox("Kein Logging-Level angegeben, Abbruch", MsgBoxStyle.Critical)
            End If

        End Get
    End Property

    Private Sub TXT_DbLogLevel_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TXT_DbLogLevel.KeyPress
        '*** is DbLogLevel = 0 through 9 ?
        If ("0123456789".IndexOf(e.KeyChar) >= 0) Then
            ' Replacing the whole text keeps the field to one digit, e.g. typing 3 then 7 leaves
            ' "7". Every key is marked handled, so nothing else is typed, Backspace included.
            TXT_DbLogLevel.Text = e.KeyChar
            e.Handled = True
        Else
            e.Handled = True
        End If
    End Sub

    Private Sub CMD_Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CMD_Cancel.Click
        DialogIsCancelled = True
    End Sub

    Private Sub CMD_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CMD_OK.Click
        ' Each read of the property re-runs the checks and may show a message box, so it is read
        ' once here.
        If DialogResultOK = True Then
            My.Settings.Save()
            DialogIsCancelled = False
        Else
            DialogIsCancelled = True
        End If

    End Sub

End Class
