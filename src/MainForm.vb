''' <summary>
''' The main window: exclusions, Scan, the findings and errors that RegistryScanner reports, and
''' its progress on the status line. Each pass runs on this thread, so DoEvents inside the passes
''' keeps the window repainting.
''' </summary>
Public Class MainForm
    Inherits Form

#Region " Fields "

    Private scanner As New RegistryScanner

    Private exclusionsBox As New TextBox With {.Multiline = True, .Dock = DockStyle.Top, .Height = 80}
    Private WithEvents scanButton As New Button With {.Text = "Scan", .Dock = DockStyle.Top}
    Private findingsList As New ListView With {.View = View.Details, .FullRowSelect = True, .Dock = DockStyle.Fill}
    Private errorList As New ListBox With {.Dock = DockStyle.Bottom, .Height = 120}
    Private statusLabel As New Label With {.Dock = DockStyle.Bottom}

#End Region

    Public Sub New()
        Me.Text = "Registry scanner"
        Me.Width = 900
        Me.Height = 600

        For Each header As String In New String() {"Root", "Key", "Value name", "Value data", "Description", "Kind"}
            Me.findingsList.Columns.Add(header, 140)
        Next

        ' Docked controls are laid out from the last added, so the filling list comes first.
        Me.Controls.AddRange(New Control() {Me.findingsList, Me.errorList, Me.statusLabel, Me.scanButton, Me.exclusionsBox})

        Me.scanner.AddLogHandler(New EventHandler(Of LogEventArgs)(AddressOf Me.OnFinding))
        Me.scanner.AddProgressHandler(New EventHandler(Of ProgressEventArgs)(AddressOf Me.OnProgress))
        Me.scanner.AddErrorHandler(New EventHandler(Of System.IO.ErrorEventArgs)(AddressOf Me.OnError))
    End Sub

#Region " Handlers "

    Private Sub OnFinding(ByVal sender As Object, ByVal e As LogEventArgs)
        Me.findingsList.Items.Add(New ListViewItem(New String() {e.Root, e.KeyName, e.ValueName, e.ValueData, e.Description, e.Kind}))
    End Sub

    Private Sub OnProgress(ByVal sender As Object, ByVal e As ProgressEventArgs)
        Me.statusLabel.Text = e.Section & ": " & e.Status
    End Sub

    Private Sub OnError(ByVal sender As Object, ByVal e As System.IO.ErrorEventArgs)
        Me.errorList.Items.Add(e.GetException.Message)
    End Sub

    ''' <summary>
    ''' Takes the exclusions from the box, one full key path a line, then runs every public pass in
    ''' turn.
    ''' </summary>
    Private Sub scanButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles scanButton.Click
        Me.scanButton.Enabled = False
        Me.findingsList.Items.Clear()
        Me.errorList.Items.Clear()
        Me.scanner.GetExclusions.Clear()

        For Each line As String In Me.exclusionsBox.Lines
            If line <> String.Empty Then
                Me.scanner.GetExclusions.Add(line)
            End If
        Next

        Me.scanner.RunCleanup()
        Me.scanner.CleanKey(Microsoft.Win32.Registry.CurrentUser, String.Empty)
        Me.scanner.CleanMachineValues()
        Me.scanner.CleanMissingFileValues()
        Me.scanner.CleanInvalidPathValues()
        Me.scanner.CleanUserSubKeys()
        Me.scanner.CleanOrphanedUserKeys()
        Me.scanner.CleanMachineSubKeys()
        Me.scanner.CleanZeroValues()
        Me.scanner.CleanUserStartupKeys()
        Me.scanner.CleanSpecialSubKeys()
        Me.scanner.CleanSubKeys()
        Me.scanner.CleanMachineKeyNames()
        Me.scanner.CleanUserKeyNames()

        Me.statusLabel.Text = Me.findingsList.Items.Count & " findings"
        Me.scanButton.Enabled = True
    End Sub

#End Region

End Class
