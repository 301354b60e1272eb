Imports System.Xml.Linq

''' <summary>
''' Settings by section and key, kept across runs in Settings.xml in the user's application-data
''' folder: &lt;settings&gt;&lt;setting section="..." key="..."&gt;value&lt;/setting&gt;&lt;/settings&gt;.
''' </summary>
Public Class SettingsDB
    Private ReadOnly SettingsFile As String = IO.Path.Combine(Application.UserAppDataPath, "Settings.xml")
    Private ReadOnly Settings As XElement

    Public Sub New()
        Settings = If(IO.File.Exists(SettingsFile), XElement.Load(SettingsFile), <settings/>)
    End Sub

    Private Function Find(ByVal Section As String, ByVal Key As String) As XElement
        Return Settings.Elements("setting").FirstOrDefault(Function(s) s.@section = Section AndAlso s.@key = Key)
    End Function

    ''' <summary>The stored value, or DefaultValue when the key is not set.</summary>
    Public Function GetSetting(ByVal Section As String, ByVal Key As String, ByVal DefaultValue As String) As String
        Dim setting As XElement = Find(Section, Key)
        Return If(setting Is Nothing, DefaultValue, setting.Value)
    End Function

    Public Sub SetSetting(ByVal Section As String, ByVal Key As String, ByVal Value As String)
        Dim setting As XElement = Find(Section, Key)
        If setting Is Nothing Then
            setting = <setting section=<%= Section %> key=<%= Key %>/>
            Settings.Add(setting)
        End If
        setting.Value = Value
        Settings.Save(SettingsFile)
    End Sub
End Class
