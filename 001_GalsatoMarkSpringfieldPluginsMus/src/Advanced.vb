Imports Galsato.Mark.Springfield.Libraries.PluginLibrary

''' <summary>
''' The advanced transfer settings that TransferSongs reads from section "Export Music": the file
''' and folder name patterns, and the split into "Disk N" folders of a given size. A sample path is
''' shown for SongTableSampleRow. The settings are saved on OK only.
''' </summary>
Public Class Advanced
    Inherits System.Windows.Forms.Form

    Private settings As New SettingsDB

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Private _SongTableSampleRow As DataRow
    Public Property SongTableSampleRow() As DataRow
        Get
            Return _SongTableSampleRow
        End Get
        Set(ByVal Value As DataRow)
            _SongTableSampleRow = Value
        End Set
    End Property

    Private Sub Advanced_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.txtFilename.Text = settings.GetSetting("Export Music", "TransferCustomFilename", "%a - %s")
        Me.txtDirectory.Text = settings.GetSetting("Export Music", "TransferCustomDirectory", "%g\%a\%b")
        Me.chkOrgBySize.Checked = Convert.ToBoolean(settings.GetSetting("Export Music", "TransferOrgBySize", "false"))
        Me.nudOrgSize.Value = Convert.ToDecimal(settings.GetSetting("Export Music", "TransferOrgSize", "681984000"))
        Me.ShowSample()
    End Sub

    Private Sub ShowSample() Handles txtFilename.Leave, txtDirectory.Leave
        If Me.SongTableSampleRow IsNot Nothing Then
            Dim destination As String = settings.GetSetting("Export Music", "TransferDestination", "C:\" & Application.ProductName)
            Using transfer As New MusicTransfer
                Me.lblSample.Text = transfer.EncodePathFileName(Me.SongTableSampleRow, destination, Me.txtFilename.Text, Me.txtDirectory.Text, True)
            End Using
        End If
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        settings.SetSetting("Export Music", "TransferCustomFilename", Me.txtFilename.Text)
        settings.SetSetting("Export Music", "TransferCustomDirectory", Me.txtDirectory.Text)
        settings.SetSetting("Export Music", "TransferOrgBySize", Me.chkOrgBySize.Checked.ToString)
        settings.SetSetting("Export Music", "TransferOrgSize", Me.nudOrgSize.Value.ToString)
    End Sub
End Class
