' The login dialog and the on-screen keyboard share the keyboard; they run one after another.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class LoginTests

    <Fact>
    Public Sub CheckLogin_NoPasswordSet_LetsInWithoutDialog()
        ' The config file shipped beside the tests has an empty password. With it, CheckLogin lets
        ' the user in without opening a dialog.
        Dim shippedConfig As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "BelreDex.xml")
        ' The result is an empty string rather than Nothing, because the attribute exists but is
        ' empty.
        Assert.Equal("", ConfigSettings.ReadConfigSetting(shippedConfig, "Login", "User", "Password"))
        Assert.True(PasswordInputDialog.CheckLogin())
        Assert.Empty(Application.OpenForms.OfType(Of PasswordInputDialog)())
    End Sub

    <Fact>
    Public Sub ReadConfigSetting_GivesTheAttributeOrNothing()
        Dim file As String = Path.GetTempFileName()
        ' The setting is addressed as section Login, element User and attribute Password.
        IO.File.WriteAllText(file, "<BelreDex><Login><User Password=""1234""/></Login></BelreDex>")
        Assert.Equal("1234", ConfigSettings.ReadConfigSetting(file, "Login", "User", "Password"))
        ' A missing attribute, a missing element and, further down, a deleted file all give
        ' Nothing.
        Assert.Null(ConfigSettings.ReadConfigSetting(file, "Login", "User", "Name"))
        Assert.Null(ConfigSettings.ReadConfigSetting(file, "Login", "Admin", "Password"))
        IO.File.Delete(file)
        Assert.Null(ConfigSettings.ReadConfigSetting(file, "Login", "User", "Password"))
    End Sub

    <Fact>
    Public Sub PasswordDialog_KeepsAWrongEntryAndAcceptsTheRightOne()
        ' The Shown handler drives the dialog from inside its modal loop. ShowModal takes the
        ' expected password and returns 1 when it is accepted and 0 on cancel.
        Using dialog As New PasswordInputDialog()
            AddHandler dialog.Shown, Sub()
                                         ' 381 is the dialog's VGA width, scaled to the screen as
                                         ' SizeOfForms does it. For example, on a 320-wide screen,
                                         ' 381 * 320 \ 640 = 190.
                                         Assert.Equal(381 * Screen.PrimaryScreen.Bounds.Width \ 640, dialog.Width)
                                         dialog.tbInput.Text = "99"
                                         dialog.btnOk.PerformClick()
                                         Assert.Equal("Invalid password.", dialog.lbStatus.Text)
                                         ' A wrong entry stays selected, so the next typing
                                         ' replaces it. Editing the text clears the status.
                                         Assert.Equal("99", dialog.tbInput.SelectedText)
                                         Assert.True(dialog.Visible)
                                         dialog.tbInput.Text = "1234"
                                         Assert.Equal("", dialog.lbStatus.Text)
                                         dialog.btnOk.PerformClick()
                                     End Sub
            Assert.Equal(1, dialog.ShowModal("1234"))
        End Using
    End Sub

    <Fact>
    Public Sub PasswordDialog_CancelDeniesTheLogin()
        Using dialog As New PasswordInputDialog()
            AddHandler dialog.Shown, Sub() dialog.btnCancel.PerformClick()
            Assert.Equal(0, dialog.ShowModal("1234"))
        End Using
    End Sub

    <Fact>
    Public Sub OnScreenKeyboard_ShowsOverTheLowerHalfAndHides()
        Using form As New Form()
            form.Show()
            OnScreenKeyboard.Enable(form)
            ' Enable creates a single KeyboardPro form, which the test finds by its type among the
            ' open forms.
            Dim keyboard As Resco.Controls.KeyboardPro.KeyboardPro = Application.OpenForms.OfType(Of Resco.Controls.KeyboardPro.KeyboardPro)().Single()
            Dim area As Rectangle = Screen.PrimaryScreen.WorkingArea
            Assert.True(keyboard.Visible)
            ' The keyboard covers the lower half of the working area at full width.
            Assert.Equal(New Rectangle(0, area.Height \ 2, area.Width, area.Height \ 2), keyboard.Bounds)
            OnScreenKeyboard.Disable()
            Assert.False(keyboard.Visible)
            OnScreenKeyboard.CleanUp()
            Assert.True(keyboard.IsDisposed)

            ' The system input panel: coredll's SipShowIM in place of the keyboard.
            OnScreenKeyboard.UseWindowsSystemKeyboard()
            ' In system-keyboard mode no KeyboardPro form is made. These calls must simply
            ' succeed.
            OnScreenKeyboard.Enable(form)
            OnScreenKeyboard.Disable()
            OnScreenKeyboard.ShowSystemKeyboard()
            OnScreenKeyboard.HideSystemKeyboard()
            Assert.Empty(Application.OpenForms.OfType(Of Resco.Controls.KeyboardPro.KeyboardPro)())
        End Using
    End Sub

End Class
