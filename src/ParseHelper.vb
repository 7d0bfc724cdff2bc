''' <summary>
''' Parses a string with Convert.ToInt32 and returns True with the value; on format, overflow or
''' cast errors it returns False with result 0, and other exceptions propagate.
''' </summary>
Public NotInheritable Class ParseHelper


    Public Shared Function TryParse(ByVal s As String, ByRef result As Integer) As Boolean
        Dim isSuccessfullyParsed As Boolean = False
        Try
            result = Convert.ToInt32(s)
            isSuccessfullyParsed = True
        Catch ex As InvalidCastException
            result = 0
        Catch ex As FormatException
            result = 0
        Catch ex As OverflowException
            result = 0
        End Try
        Return isSuccessfullyParsed
    End Function
End Class
