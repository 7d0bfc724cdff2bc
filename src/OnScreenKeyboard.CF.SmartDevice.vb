' Controls the on-screen keyboard. OnScreenKeyboard forwards each call to OnScreenKeyboardCF,
' which drives either a KeyboardPro control attached to a form or the system input panel through
' SipShowIM. The system panel is used after UseWindowsSystemKeyboard or a failed keyboard
' creation. The mode flag and the single keyboard instance are shared: the first Enable creates
' the keyboard and CleanUp releases it.
Imports Resco.Controls.KeyboardPro
Imports System.Runtime.InteropServices

Public Class OnScreenKeyboard
    Public Shared Sub UseWindowsSystemKeyboard()
        OnScreenKeyboardCF.UseWindowsSystemKeyboard()
    End Sub

    Public Shared Sub CleanUp()
        OnScreenKeyboardCF.CleanUp()
    End Sub

    Public Shared Sub Enable(ByVal fm As Form)
        OnScreenKeyboardCF.Enable(fm)
    End Sub

    Public Shared Sub Disable()
        OnScreenKeyboardCF.Disable()
    End Sub

    Public Shared Sub ShowSystemKeyboard()
        OnScreenKeyboardCF.ShowSystemKeyboard()
    End Sub

    Public Shared Sub HideSystemKeyboard()
        OnScreenKeyboardCF.HideSystemKeyboard()
    End Sub

    Public Shared Sub AddTabletInput(ByRef control As Control)
        'Under Windows Embedded Compact, this call has no effect.
        'See the OnScreenKeyboard.Win32.vb file.
    End Sub
End Class


Public Class OnScreenKeyboardCF
    Private Const SIP_OFF As Integer = 0
    Private Const SIP_ON As Integer = 1

    <DllImport("coredll.dll", EntryPoint:="SipShowIM")> _
    Private Shared Sub SipShowIM(ByVal dwFlag As Integer)
    End Sub

    ''' <summary>
    ''' Starts in KeyboardPro mode; UseWindowsSystemKeyboard or a failed constructor switches to the
    ''' system panel, and nothing here switches back.
    ''' </summary>
    Private Shared useRescoKb As Object = True
    Private Shared kb As KeyboardPro = Nothing


#Region "Public functions"
    Public Shared Sub UseWindowsSystemKeyboard()
        useRescoKb = False
    End Sub

    ''' <summary>
    ''' Hides and disposes the keyboard so the next Enable builds a new one; in system mode it also
    ''' closes the input panel.
    ''' </summary>
    Public Shared Sub CleanUp()
        If kb IsNot Nothing Then
            Disable()
            kb.Dispose()
            kb = Nothing
        End If

        If Not useRescoKb Then
            SipShowIM(SIP_OFF)
        End If
    End Sub


    Public Shared Sub Enable(ByVal fm As Form)

        If useRescoKb Then
            If kb Is Nothing Then
                'Max-Sensing
                Dim width As Integer = Screen.PrimaryScreen.WorkingArea.Width
                Dim height As Integer = Screen.PrimaryScreen.WorkingArea.Height

                ' Create KB
                Try
                    ' If the constructor succeeds but a Skin assignment throws, kb is kept and
                    ' KeyboardPro mode stays on; only a failed constructor switches to the system
                    ' panel.
                    kb = New KeyboardPro(fm)
                    kb.Skin = "StrictLayouts.vga"
                    ' Working areas under 480 pixels high get the plain StrictLayouts skin, and
                    ' taller ones the vga variant.
                    If height < 480 Then
                        kb.Skin = "StrictLayouts"
                    End If
                Catch ex As Exception
                    ' Without a keyboard the system input panel serves instead, also while the
                    ' message takes the focus.
                    If kb Is Nothing Then useRescoKb = False
                    MessageBox.Show(ex.Message, "error 1100", MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
                End Try

                ' Resize Input-Panel
                Dim kbWidth As Integer = width
                ' The keyboard covers the lower half of the working area; for example, a 640x480
                ' area gives bounds (0, 240, 640, 240).
                Dim kbHeight As Double = height / 2
                Dim x As Integer = 0
                Dim y As Double = height - kbHeight
                If kb IsNot Nothing Then kb.Bounds = New Rectangle(x, CInt(y), kbWidth, CInt(kbHeight))
            End If
        End If

        If useRescoKb Then
            ' Attach and show happen only while the keyboard is hidden, so calling Enable on a
            ' visible keyboard leaves it attached where it is, even for another form.
            If Not kb.Visible Then
                kb.Attach(fm)
                kb.Visible = True
            End If
        Else
            SipShowIM(SIP_ON) ' no error when already windowmanager applied
        End If
    End Sub


    Public Shared Sub Disable()
        If useRescoKb Then
            kb.Visible = False
        Else
            SipShowIM(SIP_OFF)
        End If
    End Sub

    ''' <summary>
    ''' Show and HideSystemKeyboard act only in KeyboardPro mode; in system mode, Enable and Disable
    ''' already drive the panel.
    ''' </summary>
    Public Shared Sub ShowSystemKeyboard()
        If useRescoKb Then
            SipShowIM(SIP_ON)
        End If
    End Sub

    Public Shared Sub HideSystemKeyboard()
        If useRescoKb Then
            SipShowIM(SIP_OFF)
        End If
    End Sub


#End Region

End Class
