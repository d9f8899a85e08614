''' <summary>
''' The section a pass is in and what it is looking at, as OnStatusChanged hands them on.
''' </summary>
Public NotInheritable Class ProgressEventArgs
    Inherits EventArgs

    Public ReadOnly Property Section As String
    Public ReadOnly Property Status As String

    Public Sub New(ByVal pSection As String, ByVal pStatus As String)
        Me.Section = pSection
        Me.Status = pStatus
    End Sub

End Class
