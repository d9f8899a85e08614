' Stand-in for the program's hidden-string decoder: it decodes nothing and gives the number back as text.
Public NotInheritable Class StringDecoder

    Public Shared Function Decode(ByVal pId As Integer) As String
        Return pId.ToString
    End Function

End Class
