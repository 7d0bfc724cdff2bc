''' <summary>
''' Fits forms laid out for VGA (640x480) to the screen.
''' </summary>
Public Module SizeOfForms
    Private Const LAYOUT_WIDTH As Integer = 640
    Private Const LAYOUT_HEIGHT As Integer = 480

    ''' <summary>
    ''' Scales the control's location and size from the VGA layout to the primary screen, e.g. at
    ''' 320x240 a 100x40 button becomes 50x20.
    ''' </summary>
    Public Function LocAndSize(ByVal ctrl As Control) As Control
        Dim screenSize As Size = Screen.PrimaryScreen.Bounds.Size
        ctrl.Location = New Point(ctrl.Left * screenSize.Width \ LAYOUT_WIDTH, ctrl.Top * screenSize.Height \ LAYOUT_HEIGHT)
        ctrl.Size = New Size(ctrl.Width * screenSize.Width \ LAYOUT_WIDTH, ctrl.Height * screenSize.Height \ LAYOUT_HEIGHT)
        Return ctrl
    End Function
End Module
