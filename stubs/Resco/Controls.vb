' Stand-in for Resco's CommonControls and OutlookControls: plain Windows Forms controls with the
' properties that the designer file sets.
Public Enum RescoBorderStyle
    None = 0
    Flat = 1
    Raised = 2
    Rounded = 3
End Enum

Namespace CommonControls

    Public Class TouchTextBox
        Inherits TextBox
    End Class

End Namespace

Namespace OutlookControls

    Public Enum FillDirection
        Vertical = 0
        Horizontal = 1
    End Enum

    ''' <summary>The designer's gradient; the stand-in paints no gradient.</summary>
    Public Class GradientColor
        Public Sub New(ByVal startColor As Color, ByVal middleColor1 As Color, ByVal middleColor2 As Color, ByVal endColor As Color, ByVal startPercent As Integer, ByVal endPercent As Integer, ByVal direction As FillDirection)
        End Sub
    End Class

    Public Class ImageButton
        Inherits Button
        Implements System.ComponentModel.ISupportInitialize

        Public Enum ButtonType
            Normal = 0
            Flat = 1
            Rounded = 2
        End Enum

        ''' <summary>
        ''' These three properties are only stored. This stub draws a plain Windows Forms button
        ''' whatever they hold, unlike the Resco control, whose border and corners follow them.
        ''' </summary>
        Public Property BorderCornerSize As Integer
        Public Shadows Property BorderStyle As RescoBorderStyle
        Public Property ButtonStyle As ButtonType

        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
            SuspendLayout()
        End Sub

        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
            ResumeLayout()
        End Sub
    End Class

    ''' <summary>A panel that, when ShowTitle, draws a title bar above its content.</summary>
    Public Class ToolTip
        Inherits Control

        Private titleTextValue As String = ""
        Private titleHeightValue As Integer
        Private titleFontValue As Font = New Font("Tahoma", 10.0!, FontStyle.Bold)

        Public Property ShowTitle As Boolean
        Public Property TitleBackColor As Color = SystemColors.ActiveCaption
        Public Property TitleForeColor As Color = SystemColors.ActiveCaptionText
        Public Property GradientBackColor As GradientColor

        Public Property TitleText As String
            Get
                Return titleTextValue
            End Get
            Set(ByVal value As String)
                titleTextValue = value
                Invalidate()
            End Set
        End Property

        Public Property TitleHeight As Integer
            Get
                Return titleHeightValue
            End Get
            Set(ByVal value As Integer)
                titleHeightValue = value
                Invalidate()
            End Set
        End Property

        Public Property TitleFont As Font
            Get
                Return titleFontValue
            End Get
            Set(ByVal value As Font)
                titleFontValue = value
                Invalidate()
            End Set
        End Property

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            If ShowTitle Then
                Dim titleBar As New Rectangle(0, 0, Width, TitleHeight)
                Using back As New SolidBrush(TitleBackColor), fore As New SolidBrush(TitleForeColor)
                    e.Graphics.FillRectangle(back, titleBar)
                    e.Graphics.DrawString(TitleText, TitleFont, fore, New RectangleF(4, 0, Width - 4, TitleHeight), New StringFormat() With {.LineAlignment = StringAlignment.Center})
                End Using
            End If
        End Sub
    End Class

End Namespace
