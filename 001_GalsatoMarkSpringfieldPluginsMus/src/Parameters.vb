' A Windows Forms dialog that gathers export options for a table of songs: whether to transfer to
' iTunes and a destination folder, both read from and saved to a settings store under the "Export
' Music" section. On load it adds up the song sizes to get the bytes needed, then asks the OS for
' free space on the destination drive and colors the available-space label against that total. The
' space check runs again when the destination box loses focus, after browsing, and on Transfer,
' which warns when space is short and saves settings only if the user goes ahead. SongTable must
' be set before the form loads, because loading walks its rows.
Imports System.Runtime.InteropServices

Public Class Parameters
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Private textRes As System.Resources.ResourceManager = New System.Resources.ResourceManager("Galsato.Mark.Springfield.Plugins.MusicTransferPlugin.AppText", System.Reflection.Assembly.GetExecutingAssembly)
    ''' <summary>
    ''' Bytes needed, set only at load; the label color compares against this value, while Transfer
    ''' computes its own fresh total.
    ''' </summary>
    Private requiredSpace As Long

    ''' <summary>
    ''' The Win32 call returns nonzero on success and fills the first ByRef argument with the bytes
    ''' available to the caller.
    ''' </summary>
    <DllImport("kernel32.dll", EntryPoint:="GetDiskFreeSpaceEx", CharSet:=CharSet.Auto)> _
    Public Shared Function GetDiskFreeSpaceEx(ByVal dirName As String, ByRef freeBytesAvailableToCaller As Long, ByRef totalNumberOfBytes As Long, ByRef totalNumberOfFreeBytes As Long) As Boolean
    End Function

    Private _SongTable As DataTable
    Public Property SongTable() As DataTable
        Get
            Return _SongTable
        End Get
        Set(ByVal Value As DataTable)
            _SongTable = Value
        End Set
    End Property

    Private Sub Parameters_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim dB As New Galsato.Mark.Springfield.Libraries.PluginLibrary.SettingsDB()
        Me.requiredSpace = Me.GetRequiredSpace
        Dim transfer As String = dB.GetSetting("Export Music", "TransferToiTunes", "true")
        ' Convert.ToBoolean accepts only "True" or "False" text, in any case, and throws on
        ' anything else.
        Me.chkTransferToiTunes.Checked = Convert.ToBoolean(transfer)
        Me.txtDestination.Text = dB.GetSetting("Export Music", "TransferDestination", "C:\" & Windows.Forms.Application.ProductName)
        ' Must come after GetRequiredSpace, because the label color compares against
        ' requiredSpace.
        Me.GetAvailableSpace()
    End Sub

    'Get Space required
    Private Function GetRequiredSpace() As Long
        Dim songSize As Long = 0
        For Each dr As DataRow In Me.SongTable.Rows
            songSize += Long.Parse(dr("size").ToString)
        Next
        ' Bytes become MB by two divisions by 1024, so 5,242,880 bytes with 3 rows shows "5.00 MB
        ' (3 songs)".
        Dim reqSpace As Double = songSize / 1024 / 1024
        Dim numSongs As Integer = Me.SongTable.Rows.Count
        Me.lblRequiredSpace.Text = reqSpace.ToString("#,##0.00") + " MB" & _
        " (" & numSongs.ToString & " " & Me.textRes.GetString("TXT_SONGS") & ")"
        ' Returns raw bytes, not the MB figure shown.
        Return songSize
    End Function

    'Get Available Space
    'returns bytes available
    Private Function GetAvailableSpace() As Long
        Dim unknownDrive As Boolean = False
        Dim spaceAvailable As Long = 0
        Dim destPath As String = Me.txtDestination.Text.Trim

        ' Only paths with a drive letter such as "D:\Music" are queried, as "D:". Any other path
        ' skips the query and leaves unknownDrive False with 0 bytes, which shows "0.00 MB" in
        ' red.
        If destPath.Length > 1 Then
            If destPath.Substring(1, 1) = ":" Then
                Dim driveName As String = destPath.Substring(0, 2)
                Try
                    Dim bytesAvailable, totalBytes, totalFree As Int64
                    ' A failed call, like an exception from it, shows the drive as unknown.
                    Dim ret As Integer = CInt(Parameters.GetDiskFreeSpaceEx(driveName, bytesAvailable, totalBytes, totalFree))
                    ' Throwing on a zero return sends a failed call into the same Catch as an
                    ' exception.
                    If ret = 0 Then Throw New System.IO.DriveNotFoundException(driveName)
                    spaceAvailable = bytesAvailable
                Catch ex As Exception
                    ' MaxValue makes any required size look affordable, so Transfer shows no space
                    ' warning for an unknown drive.
                    spaceAvailable = Int64.MaxValue
                    unknownDrive = True
                End Try
            End If
        End If

        If unknownDrive = False Then
            Dim spaceAvailableMB As Double = spaceAvailable / 1024 / 1024
            Me.lblAvailableSpace.Text = spaceAvailableMB.ToString("#,##0.00") + " MB"
            ' Strictly greater: equal space shows red, which matches Transfer warning when
            ' available <= required.
            If spaceAvailable > Me.requiredSpace Then
                Me.lblAvailableSpace.ForeColor = Color.Green
            Else
                Me.lblAvailableSpace.ForeColor = Color.Red
            End If
        Else
            Me.lblAvailableSpace.Text = "<" & Me.textRes.GetString("TXT_UNKNOWN") & ">"
            Me.lblAvailableSpace.ForeColor = Color.Black
        End If

        Return spaceAvailable

    End Function

    'flush settings for later retrieval
    Private Sub SaveSettings()
        Dim dB As New Galsato.Mark.Springfield.Libraries.PluginLibrary.SettingsDB()
        dB.SetSetting("Export Music", "TransferDestination", Me.txtDestination.Text.Trim)
        dB.SetSetting("Export Music", "TransferToiTunes", Me.chkTransferToiTunes.Checked.ToString)

    End Sub

    Private Sub txtDestination_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtDestination.Leave
        Me.GetAvailableSpace()
    End Sub

    Private Sub btnBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowse.Click
        Me.dlgBrowse.Description = Me.textRes.GetString("MSG_BROWSE_DIALOG")
        Me.dlgBrowse.SelectedPath = Me.txtDestination.Text.Trim
        Dim res As DialogResult = Me.dlgBrowse.ShowDialog
        ' Any result other than Cancel takes the selected path.
        If Not res = Windows.Forms.DialogResult.Cancel Then
            Me.txtDestination.Text = Me.dlgBrowse.SelectedPath
            Me.GetAvailableSpace()
        End If
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' Setting DialogResult lets the caller of ShowDialog see Cancel; no settings are saved on
        ' this path.
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub btnAdvanced_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAdvanced.Click
        Dim advSelection As Advanced = New Advanced()
        ' NewRow gives a detached row with the table's columns, so Advanced sees the schema
        ' without the table changing.
        advSelection.SongTableSampleRow = Me.SongTable.NewRow
        advSelection.ShowDialog()
    End Sub

    Private Sub btnTransfer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTransfer.Click
        If Me.txtDestination.Text.Trim.Length > 0 Then
            Me.Cursor = Cursors.WaitCursor
            ' Recomputing both values also refreshes both labels before the comparison.
            Dim reqSpace As Long = Me.GetRequiredSpace
            Dim newSpace As Long = Me.GetAvailableSpace
            Dim res1 As DialogResult = DialogResult.Yes
            If newSpace <= reqSpace Then
                ' The resource text's {0} is replaced by a line break; No is the default button.
                res1 = MessageBox.Show(String.Format(Me.textRes.GetString("MSG_NOT_ENOUGH_SPACE"), Environment.NewLine), _
                Application.ProductName, _
                MessageBoxButtons.YesNo, _
                MessageBoxIcon.Warning, _
                MessageBoxDefaultButton.Button2)
            End If

            ' If the user answers No, the form stays open and only the cursor is reset.
            If res1 = DialogResult.Yes Then
                Me.Cursor = Cursors.Default
                Me.SaveSettings()
                Me.DialogResult = Windows.Forms.DialogResult.OK
                Me.Close()
            End If
            Me.Cursor = Cursors.Default
        Else
            ' Reached when the destination is empty or only whitespace.
            MessageBox.Show(Me.textRes.GetString("MSG_DEST_NOT_SET"), _
            Application.ProductName, _
            MessageBoxButtons.OK, _
            MessageBoxIcon.Information)
        End If
    End Sub

    Private Sub label2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles label2.Click

    End Sub
End Class
