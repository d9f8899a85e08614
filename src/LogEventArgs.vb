''' <summary>
''' One finding of RegistryScanner, as OnMissingReference hands it to the log handler.
''' </summary>
Public NotInheritable Class LogEventArgs
    Inherits EventArgs

    ''' <summary>
    ''' Each property is set once by the constructor and has no setter, so a finding cannot change
    ''' after it is raised. MainForm shows all six in this order as one row.
    ''' </summary>
    Public ReadOnly Property Root As String
    Public ReadOnly Property KeyName As String
    Public ReadOnly Property ValueName As String
    Public ReadOnly Property ValueData As String
    Public ReadOnly Property Description As String
    Public ReadOnly Property Kind As String

    Public Sub New(ByVal pRoot As String, ByVal pKeyName As String, ByVal pValueName As String, ByVal pValueData As String, ByVal pDescription As String, ByVal pKind As String)
        Me.Root = pRoot
        Me.KeyName = pKeyName
        Me.ValueName = pValueName
        Me.ValueData = pValueData
        Me.Description = pDescription
        Me.Kind = pKind
    End Sub

End Class
