' Stand-in for the program's hidden string pool. It holds none of the real strings and decodes
' nothing: each key answers a placeholder that names the key, so the same key always gives the
' same text and two keys never do. A job that needs a real pooled value fails where it reads one.
Namespace StringTable
    Public NotInheritable Class StringPool
        Public Shared Function [Get](key As Integer) As String
            Return "[StringPool " & key & "]"
        End Function

        Public Shared Function GetString(key As Integer) As String
            Return [Get](key)
        End Function
    End Class
End Namespace
