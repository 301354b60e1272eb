Partial Public Class PlaylistTransfer
    Inherits Galsato.Mark.Springfield.Libraries.PluginLibrary.BasePlugin

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(PlaylistTransfer))
        Me.pnlButtons = New System.Windows.Forms.Panel
        Me.btnUnselectAll = New System.Windows.Forms.Button
        Me.btnSelectAll = New System.Windows.Forms.Button
        Me.colIndex = New System.Windows.Forms.ColumnHeader
        Me.colName = New System.Windows.Forms.ColumnHeader
        Me.lvwPlaylist = New System.Windows.Forms.ListView
        Me.pnlButtons.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlButtons
        '
        Me.pnlButtons.BackColor = System.Drawing.SystemColors.Window
        Me.pnlButtons.Controls.Add(Me.btnUnselectAll)
        Me.pnlButtons.Controls.Add(Me.btnSelectAll)
        resources.ApplyResources(Me.pnlButtons, "pnlButtons")
        Me.pnlButtons.Name = "pnlButtons"
        '
        'btnUnselectAll
        '
        resources.ApplyResources(Me.btnUnselectAll, "btnUnselectAll")
        Me.btnUnselectAll.Name = "btnUnselectAll"
        '
        'btnSelectAll
        '
        resources.ApplyResources(Me.btnSelectAll, "btnSelectAll")
        Me.btnSelectAll.Name = "btnSelectAll"
        '
        'colIndex
        '
        resources.ApplyResources(Me.colIndex, "colIndex")
        '
        'colName
        '
        resources.ApplyResources(Me.colName, "colName")
        '
        'lvwPlaylist
        '
        Me.lvwPlaylist.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lvwPlaylist.CheckBoxes = True
        Me.lvwPlaylist.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colName, Me.colIndex})
        resources.ApplyResources(Me.lvwPlaylist, "lvwPlaylist")
        Me.lvwPlaylist.FullRowSelect = True
        Me.lvwPlaylist.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.lvwPlaylist.Name = "lvwPlaylist"
        Me.lvwPlaylist.UseCompatibleStateImageBehavior = False
        Me.lvwPlaylist.View = System.Windows.Forms.View.Details
        '
        'PlaylistTransfer
        '
        Me.ApplicationVersionRequired = "3.0.0.0"
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.lvwPlaylist)
        Me.Controls.Add(Me.pnlButtons)
        Me.CustomButton1Icon = CType(resources.GetObject("$this.CustomButton1Icon"), System.Drawing.Icon)
        Me.LoadByDefault = True
        Me.Name = "PlaylistTransfer"
        Me.PluginIcon = CType(resources.GetObject("$this.PluginIcon"), System.Drawing.Icon)
        Me.RequiresCustomButton1 = True
        Me.RequiresiPod = True
        Me.pnlButtons.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents pnlButtons As System.Windows.Forms.Panel
    Friend WithEvents btnUnselectAll As System.Windows.Forms.Button
    Friend WithEvents btnSelectAll As System.Windows.Forms.Button
    Friend WithEvents colIndex As System.Windows.Forms.ColumnHeader
    Friend WithEvents colName As System.Windows.Forms.ColumnHeader
    Friend WithEvents lvwPlaylist As System.Windows.Forms.ListView

End Class
