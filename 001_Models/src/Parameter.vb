Public Class Parameter

    Private Const ParameterPattern = "^@.*$"

    ''' <summary>
    ''' Both start empty instead of Nothing.
    ''' </summary>
    Public Sub New()
        Name = String.Empty
        Value = String.Empty
    End Sub

    Public Property Name As String
    Public Property Value As String

    Public Shared Function IsParameter(value As String) As Boolean
        ' Regex throws on Nothing, so Nothing and "" return False first.
        If String.IsNullOrEmpty(value) Then Return False
        Return System.Text.RegularExpressions.Regex.IsMatch(value, ParameterPattern)
    End Function

    Public Shared Function RemoveParameterCharacter(value As String) As String
        ' A value that does not match comes back unchanged. Nothing throws ArgumentNullException.
        Return System.Text.RegularExpressions.Regex.Replace(value, "^@(.*)$", "$1")
    End Function

End Class
