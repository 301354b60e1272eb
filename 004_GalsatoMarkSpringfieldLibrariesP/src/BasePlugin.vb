''' <summary>
''' The control every plug-in inherits. The host sets the device and licence properties, calls
''' iPodChanged and CustomButton1Clicked, and shows the message and progress events.
''' </summary>
Public Class BasePlugin
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Raised only through the protected On methods below, so a plug-in reports its work and the
    ''' host decides how to show it.
    ''' </summary>
    Public Event MessageStart(ByVal Title As String, ByVal Message As String, ByVal DisplayCancelButton As Boolean)
    Public Event MessageUpdate(ByVal Message As String)
    Public Event MessageStop()
    Public Event ProgressStart(ByVal Title As String, ByVal Message As String, ByVal Minimum As Integer, ByVal Maximum As Integer, ByVal Value As Integer, ByVal DisplayCancelButton As Boolean)
    Public Event ProgressUpdate(ByVal Message As String, ByVal Value As Integer)
    Public Event ProgressStop()

    ''' <summary>
    ''' Set by the plug-in to describe itself; the host shown here reads only RequiresCustomButton1
    ''' and CustomButton1Icon.
    ''' </summary>
    Public Property ApplicationVersionRequired As String
    Public Property CustomButton1Icon As Icon
    Public Property PluginIcon As Icon
    Public Property LoadByDefault As Boolean
    Public Property RequiresCustomButton1 As Boolean
    Public Property RequiresiPod As Boolean
    Public Property WorksWithShuffle As Boolean

    ''' <summary>The device's folder, ending with a separator.</summary>
    Public Property iPodDrive As String
    Public Property iPodMounted As Boolean
    Public Property iPod As SharePodLib.IPod
    Public Property iPodType As PluginLibrary.iPod.iPodTypes
    Public Property iPodTouch As Manzana.iPhone
    Public Property IsTrialVersion As Boolean
    Public Property IsRegisteredVersion As Boolean
    Public Property IsBeta As Boolean
    ''' <summary>
    ''' Set True by the host's Cancel button; the plug-in must poll it during its work, since
    ''' nothing here stops the work.
    ''' </summary>
    Public Property ProgressCancelled As Boolean

    ''' <summary>
    ''' Empty by default; a plug-in overrides it to reread the device after the host changes the
    ''' device properties.
    ''' </summary>
    Public Overridable Sub iPodChanged()
    End Sub

    Public Overridable Sub CustomButton1Clicked()
    End Sub

    Protected Sub OnMessageStart(ByVal Title As String, ByVal Message As String, ByVal DisplayCancelButton As Boolean)
        RaiseEvent MessageStart(Title, Message, DisplayCancelButton)
    End Sub

    Protected Sub OnMessageUpdate(ByVal Message As String)
        RaiseEvent MessageUpdate(Message)
    End Sub

    Protected Sub OnMessageStop()
        RaiseEvent MessageStop()
    End Sub

    Protected Sub OnProgressStart(ByVal Title As String, ByVal Message As String, ByVal Minimum As Integer, ByVal Maximum As Integer, ByVal Value As Integer, ByVal DisplayCancelButton As Boolean)
        ' Cleared before the event so that a cancel left over from an earlier operation does not
        ' stop this one.
        ProgressCancelled = False
        RaiseEvent ProgressStart(Title, Message, Minimum, Maximum, Value, DisplayCancelButton)
    End Sub

    Protected Sub OnProgressUpdate(ByVal Message As String, ByVal Value As Integer)
        RaiseEvent ProgressUpdate(Message, Value)
    End Sub

    Protected Sub OnProgressStop()
        ' ProgressCancelled is left as it is; only the next OnProgressStart clears it.
        RaiseEvent ProgressStop()
    End Sub
End Class
