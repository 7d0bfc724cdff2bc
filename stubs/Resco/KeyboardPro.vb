' Stand-in for Resco's KeyboardPro on-screen keyboard: while Visible it shows a blank keyboard
' area at its Bounds, in screen coordinates, above the attached form. It never takes the focus,
' so the focus stays in the box being typed into.
Namespace KeyboardPro

    Public Class KeyboardPro
        Inherits Form

        Public Property Skin As String

        Public Sub New(ByVal form As Form)
            FormBorderStyle = FormBorderStyle.None
            StartPosition = FormStartPosition.Manual
            ShowInTaskbar = False
            BackColor = SystemColors.ControlDark
            Attach(form)
        End Sub

        ''' <summary>Puts the keyboard above the form that receives its keys.</summary>
        Public Sub Attach(ByVal form As Form)
            TopMost = True
        End Sub

        Protected Overrides ReadOnly Property ShowWithoutActivation As Boolean
            Get
                Return True
            End Get
        End Property
    End Class

End Namespace
