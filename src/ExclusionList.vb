''' <summary>
''' Full key paths that CleanKey's walk skips with their subtrees. Entries are kept lowered, as
''' IsIgnoredKey lowers the path it asks about, so an entry matches whatever its case.
''' </summary>
Public NotInheritable Class ExclusionList

    Private entries As New ArrayList

    Public Sub Add(ByVal pKeyName As String)
        Me.entries.Add(pKeyName.ToLower)
    End Sub

    Public Sub Clear()
        Me.entries.Clear()
    End Sub

    Public Function IsExcluded(ByVal pKeyName As String) As Boolean
        Return Me.entries.Contains(pKeyName.ToLower)
    End Function

End Class
