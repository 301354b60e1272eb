''' <summary>
''' The short plug-in host: PluginHost.exe PLUGIN.dll DEVICEFOLDER [touch] creates the plug-in's
''' BasePlugin class for a device folder and shows it in a window with its custom button, and a
''' status line and progress bar fed by its message and progress events. It sets no licence flag.
''' </summary>
Public Module PluginHost
    ''' <summary>
    ''' Module state shared by the event handlers; each CreateWindow call replaces Plugin, and every
    ''' window reuses the three status controls.
    ''' </summary>
    Private Plugin As BasePlugin
    Private ReadOnly lblStatus As New Label With {.Dock = DockStyle.Fill}
    Private ReadOnly prgProgress As New ProgressBar With {.Dock = DockStyle.Right, .Width = 200, .Visible = False}
    Private ReadOnly btnCancel As New Button With {.Dock = DockStyle.Right, .Text = "Cancel", .Visible = False}

    Sub Main(ByVal args() As String)
        Application.Run(CreateWindow(args))
    End Sub

    ''' <summary>The window for the arguments PLUGIN.dll DEVICEFOLDER [touch].</summary>
    Public Function CreateWindow(ByVal args() As String) As Form
        ' Makes the path absolute with exactly one trailing separator, because the library appends
        ' "iPod_Control\..." directly. For example, both "D:\dev" and "D:\dev\" give "D:\dev\".
        Dim drive As String = IO.Path.GetFullPath(args(1)).TrimEnd(IO.Path.DirectorySeparatorChar) & IO.Path.DirectorySeparatorChar
        ' Takes the first type in the assembly that derives from BasePlugin; First throws when the
        ' assembly has none.
        Dim pluginType As Type = Reflection.Assembly.LoadFrom(args(0)).GetTypes.First(Function(t) t.IsSubclassOf(GetType(BasePlugin)))
        Plugin = CType(Activator.CreateInstance(pluginType), BasePlugin)
        Plugin.iPodDrive = drive
        ' Here, mounted means only that the folder exists.
        Plugin.iPodMounted = IO.Directory.Exists(drive)
        Plugin.iPod = New SharePodLib.IPod(drive)
        ' The third argument must be exactly "touch", case included.
        If args.Length > 2 AndAlso args(2) = "touch" Then
            Plugin.iPodType = iPod.iPodTypes.iPodTouch
            Plugin.iPodTouch = New Manzana.iPhone(drive)
        Else
            Plugin.iPodType = New iPod(drive).iPodType
        End If
        Plugin.Dock = DockStyle.Fill

        ' The button shows the plug-in control's Name and stays disabled unless the plug-in asks
        ' for it; its icon is used only in that case.
        Dim btnCustom As New Button With {.Dock = DockStyle.Top, .Height = 40, .Text = Plugin.Name, .Enabled = Plugin.RequiresCustomButton1}
        If Plugin.RequiresCustomButton1 AndAlso Plugin.CustomButton1Icon IsNot Nothing Then
            btnCustom.Image = Plugin.CustomButton1Icon.ToBitmap
            btnCustom.TextImageRelation = TextImageRelation.ImageBeforeText
        End If
        AddHandler btnCustom.Click, Sub() Plugin.CustomButton1Clicked()
        ' Cancel only sets the flag; stopping is up to the plug-in.
        AddHandler btnCancel.Click, Sub() Plugin.ProgressCancelled = True
        AddHandler Plugin.MessageStart, Sub(Title, Message, DisplayCancelButton) ShowStatus(Title & ": " & Message, DisplayCancelButton)
        AddHandler Plugin.MessageUpdate, Sub(Message) ShowStatus(Message, btnCancel.Visible)
        AddHandler Plugin.MessageStop, AddressOf ClearStatus
        AddHandler Plugin.ProgressStart,
            Sub(Title, Message, Minimum, Maximum, Value, DisplayCancelButton)
                prgProgress.Minimum = Minimum
                prgProgress.Maximum = Maximum
                prgProgress.Value = Value
                prgProgress.Visible = True
                ShowStatus(Title & ": " & Message, DisplayCancelButton)
            End Sub
        AddHandler Plugin.ProgressUpdate,
            Sub(Message, Value)
                ' Capped at Maximum, so a count of 12 against a Maximum of 10 shows a full bar.
                prgProgress.Value = Math.Min(Value, prgProgress.Maximum)
                ShowStatus(Message, btnCancel.Visible)
            End Sub
        AddHandler Plugin.ProgressStop, AddressOf ClearStatus

        Dim pnlStatus As New Panel With {.Dock = DockStyle.Bottom, .Height = 40}
        pnlStatus.Controls.AddRange(New Control() {lblStatus, prgProgress, btnCancel})
        Dim frmHost As New Form With {.Text = iPod.GetiPodName(drive), .Size = New Size(700, 500)}
        ' The plug-in is added first so that it is docked last and fills the space left between
        ' the top button and the bottom status panel.
        frmHost.Controls.AddRange(New Control() {Plugin, btnCustom, pnlStatus})
        Return frmHost
    End Function

    Private Sub ShowStatus(ByVal Text As String, ByVal DisplayCancelButton As Boolean)
        lblStatus.Text = Text
        btnCancel.Visible = DisplayCancelButton
        ' Repaints at once, since a plug-in may keep the UI thread busy between events.
        lblStatus.Refresh()
    End Sub

    Private Sub ClearStatus()
        prgProgress.Visible = False
        ' Used for both MessageStop and ProgressStop, so either one hides the progress bar and the
        ' Cancel button.
        ShowStatus("", False)
    End Sub
End Module
