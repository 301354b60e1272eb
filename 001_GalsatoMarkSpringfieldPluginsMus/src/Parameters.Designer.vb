Partial Class Parameters
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Friend WithEvents btnAdvanced As System.Windows.Forms.Button
    Friend WithEvents chkTransferToiTunes As System.Windows.Forms.CheckBox
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnTransfer As System.Windows.Forms.Button
    Friend WithEvents grpSpaceInfo As System.Windows.Forms.GroupBox
    Friend WithEvents lblRequiredSpace As System.Windows.Forms.Label
    Friend WithEvents lblAvailableSpace As System.Windows.Forms.Label
    Friend WithEvents label4 As System.Windows.Forms.Label
    Friend WithEvents label3 As System.Windows.Forms.Label
    Friend WithEvents label2 As System.Windows.Forms.Label
    Friend WithEvents btnBrowse As System.Windows.Forms.Button
    Friend WithEvents txtDestination As System.Windows.Forms.TextBox
    Friend WithEvents label7 As System.Windows.Forms.Label
    Friend WithEvents dlgBrowse As System.Windows.Forms.FolderBrowserDialog
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Parameters))
        Me.btnAdvanced = New System.Windows.Forms.Button
        Me.chkTransferToiTunes = New System.Windows.Forms.CheckBox
        Me.btnCancel = New System.Windows.Forms.Button
        Me.btnTransfer = New System.Windows.Forms.Button
        Me.grpSpaceInfo = New System.Windows.Forms.GroupBox
        Me.lblRequiredSpace = New System.Windows.Forms.Label
        Me.lblAvailableSpace = New System.Windows.Forms.Label
        Me.label4 = New System.Windows.Forms.Label
        Me.label3 = New System.Windows.Forms.Label
        Me.label2 = New System.Windows.Forms.Label
        Me.btnBrowse = New System.Windows.Forms.Button
        Me.txtDestination = New System.Windows.Forms.TextBox
        Me.label7 = New System.Windows.Forms.Label
        Me.dlgBrowse = New System.Windows.Forms.FolderBrowserDialog
        Me.grpSpaceInfo.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnAdvanced
        '
        resources.ApplyResources(Me.btnAdvanced, "btnAdvanced")
        Me.btnAdvanced.Name = "btnAdvanced"
        '
        'chkTransferToiTunes
        '
        resources.ApplyResources(Me.chkTransferToiTunes, "chkTransferToiTunes")
        Me.chkTransferToiTunes.Name = "chkTransferToiTunes"
        '
        'btnCancel
        '
        resources.ApplyResources(Me.btnCancel, "btnCancel")
        Me.btnCancel.Name = "btnCancel"
        '
        'btnTransfer
        '
        resources.ApplyResources(Me.btnTransfer, "btnTransfer")
        Me.btnTransfer.Name = "btnTransfer"
        '
        'grpSpaceInfo
        '
        Me.grpSpaceInfo.Controls.Add(Me.lblRequiredSpace)
        Me.grpSpaceInfo.Controls.Add(Me.lblAvailableSpace)
        Me.grpSpaceInfo.Controls.Add(Me.label4)
        Me.grpSpaceInfo.Controls.Add(Me.label3)
        Me.grpSpaceInfo.FlatStyle = System.Windows.Forms.FlatStyle.System
        resources.ApplyResources(Me.grpSpaceInfo, "grpSpaceInfo")
        Me.grpSpaceInfo.Name = "grpSpaceInfo"
        Me.grpSpaceInfo.TabStop = False
        '
        'lblRequiredSpace
        '
        Me.lblRequiredSpace.BackColor = System.Drawing.Color.Transparent
        Me.lblRequiredSpace.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.lblRequiredSpace, "lblRequiredSpace")
        Me.lblRequiredSpace.Name = "lblRequiredSpace"
        '
        'lblAvailableSpace
        '
        Me.lblAvailableSpace.BackColor = System.Drawing.Color.Transparent
        Me.lblAvailableSpace.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.lblAvailableSpace, "lblAvailableSpace")
        Me.lblAvailableSpace.Name = "lblAvailableSpace"
        '
        'label4
        '
        resources.ApplyResources(Me.label4, "label4")
        Me.label4.BackColor = System.Drawing.Color.Transparent
        Me.label4.ForeColor = System.Drawing.Color.Black
        Me.label4.Name = "label4"
        '
        'label3
        '
        resources.ApplyResources(Me.label3, "label3")
        Me.label3.BackColor = System.Drawing.Color.Transparent
        Me.label3.ForeColor = System.Drawing.Color.Black
        Me.label3.Name = "label3"
        '
        'label2
        '
        Me.label2.BackColor = System.Drawing.Color.Transparent
        Me.label2.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.label2, "label2")
        Me.label2.Name = "label2"
        '
        'btnBrowse
        '
        resources.ApplyResources(Me.btnBrowse, "btnBrowse")
        Me.btnBrowse.Name = "btnBrowse"
        '
        'txtDestination
        '
        resources.ApplyResources(Me.txtDestination, "txtDestination")
        Me.txtDestination.Name = "txtDestination"
        '
        'label7
        '
        Me.label7.BackColor = System.Drawing.Color.Transparent
        Me.label7.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.label7, "label7")
        Me.label7.Name = "label7"
        '
        'Parameters
        '
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.btnAdvanced)
        Me.Controls.Add(Me.chkTransferToiTunes)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnTransfer)
        Me.Controls.Add(Me.grpSpaceInfo)
        Me.Controls.Add(Me.label2)
        Me.Controls.Add(Me.btnBrowse)
        Me.Controls.Add(Me.txtDestination)
        Me.Controls.Add(Me.label7)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Parameters"
        Me.grpSpaceInfo.ResumeLayout(False)
        Me.grpSpaceInfo.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

#End Region

End Class
