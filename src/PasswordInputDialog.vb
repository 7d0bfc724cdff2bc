' Asks for a login password in a modal dialog when the configuration supplies one, and reports
' whether access is granted. CheckLogin reads the configured password and only creates the dialog
' when it is non-empty, then calls ShowModal, which stores the expected password in pwd and resets
' RetValue before showing the form. The OK button and the Enter key, seen by both the KeyPress and
' KeyDown handlers, all go through onOk. RetValue becomes 1 only on an exact match, so any other
' way of closing yields 0.
Imports Resco.Controls
Imports Resco.Controls.CommonControls
Imports Resco.Controls.OutlookControls
Imports System.Windows.Forms
Imports System.Drawing

Public Class PasswordInputDialog

    ''' <summary>
    ''' Check only in the case if in the configuration file the Login - Password is provided.
    ''' </summary>
    ''' <returns>
    ''' True : Either no password was asked for or the password was correct.
    ''' False: The password was not correct.
    ''' </returns>
    ''' <remarks></remarks>
    Public Shared Function CheckLogin() As Boolean
        Dim cLoginPassword As String = ConfigSettings.ReadConfigSetting(configFilePath, "Login", "User", "Password")

        CheckLogin = False

        ' A missing or empty configured password skips the dialog entirely and grants access.
        If cLoginPassword Is Nothing Or cLoginPassword = "" Then
            CheckLogin = True
        Else
            Dim dlgPassInput As New PasswordInputDialog
            ' ShowModal returns 1 only after a matching entry, so Cancel or closing the window
            ' gives False.
            CheckLogin = (dlgPassInput.ShowModal(cLoginPassword) = 1)
            dlgPassInput.Dispose()
        End If
    End Function

    Private Sub PasswordInputDialog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        OnScreenKeyboard.AddTabletInput(Me.tbInput)

        SizeOfForms.LocAndSize(Me)

        Dim ctrl As Control
        For Each ctrl In Controls
            ctrl = SizeOfForms.LocAndSize(ctrl)
        Next

        Dim rect As Rectangle = Screen.PrimaryScreen.Bounds
        ' On screens under 480 pixels high the title bar is halved and the title and button fonts
        ' shrink by 7 points, e.g. a 16-point font becomes 9-point.
        If rect.Height < 480 Then
            TTPassword.TitleHeight = TTPassword.TitleHeight * 0.5
            Me.TTPassword.TitleFont = New Drawing.Font(TTPassword.TitleFont.Name, TTPassword.TitleFont.Size - 7, FontStyle.Regular)

            Dim fontB As Drawing.Font
            fontB = New Drawing.Font(Me.btnOk.Font.Name, Me.btnOk.Font.Size - 7, FontStyle.Bold)
            Me.btnOk.Font = fontB
            Me.btnCancel.Font = fontB
        End If

        'Center in the upper half, which the on-screen keyboard leaves free
        Me.Location = New Point((Screen.PrimaryScreen.WorkingArea.Width / 2) - (Me.Width / 2), ((Screen.PrimaryScreen.WorkingArea.Height / 2) - Me.Height) / 2)
    End Sub

    Dim RetValue As Integer
    Dim pwd As String

    Public Function ShowModal(ByVal password As String) As Integer
        Me.Text = ""
        ' Reset on each call so a reused dialog closed without a match still returns 0.
        RetValue = 0
        pwd = password
        Me.ShowDialog()
        Return RetValue
    End Function

    Private Sub onOk()
        ' Comparison is exact and case-sensitive against the stored password.
        If tbInput.Text = pwd Then
            RetValue = 1
            Me.Close()
        Else
            ' On a mismatch the dialog stays open, and selecting the text lets the next typing
            ' replace it.
            lbStatus.Text = "Invalid password."
            tbInput.SelectAll()
        End If
    End Sub
    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        onOk()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        RetValue = 0
        Me.Close()
    End Sub

    Private Sub PwdTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbInput.TextChanged
        ' Clears the error message as soon as the user edits the input.
        lbStatus.Text = ""
    End Sub

    Private Sub PwdTextBox_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles tbInput.KeyPress
        If e.KeyChar = ControlChars.Cr Then
            onOk()
        End If
    End Sub

    Private Sub OnKeyDownHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles tbInput.KeyDown
        'do validation of the given text here
        If e.KeyCode = Keys.Enter Then
            onOk()
        End If
    End Sub

    Private Sub PwdTextBox_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbInput.Click
        tbInput.SelectAll()
    End Sub

    Private Sub PwdTextBox_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbInput.GotFocus
        ' The on-screen keyboard is shown only while the password box has focus.
        OnScreenKeyboard.Enable(Me)
    End Sub

    Private Sub PwdTextBox_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbInput.LostFocus
        OnScreenKeyboard.Disable()
    End Sub

End Class
