<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MusicTransfer
    Inherits Galsato.Mark.Springfield.Libraries.PluginLibrary.BasePlugin

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Control Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents sbcBrowser As Galsato.Mark.Springfield.Libraries.PluginLibrary.SongBrowserControl

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MusicTransfer))
        Me.sbcBrowser = New Galsato.Mark.Springfield.Libraries.PluginLibrary.SongBrowserControl
        Me.SuspendLayout()
        '
        'sbcBrowser
        '
        resources.ApplyResources(Me.sbcBrowser, "sbcBrowser")
        Me.sbcBrowser.iPod = Nothing
        Me.sbcBrowser.iPodDrive = Nothing
        Me.sbcBrowser.iPodMounted = False
        Me.sbcBrowser.isTouch = False
        Me.sbcBrowser.Name = "sbcBrowser"
        '
        'MusicTransfer
        '
        Me.ApplicationVersionRequired = "3.0.0.0"
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.sbcBrowser)
        Me.CustomButton1Icon = CType(resources.GetObject("$this.CustomButton1Icon"), System.Drawing.Icon)
        Me.LoadByDefault = True
        Me.Name = "MusicTransfer"
        Me.PluginIcon = CType(resources.GetObject("$this.PluginIcon"), System.Drawing.Icon)
        Me.RequiresCustomButton1 = True
        Me.RequiresiPod = True
        Me.WorksWithShuffle = True
        Me.ResumeLayout(False)

    End Sub

End Class
