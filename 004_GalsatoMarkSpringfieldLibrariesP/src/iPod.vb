' Identifies the portable player mounted at a given drive path and exposes its hardware and
' firmware details as read-only properties. The constructor builds a lookup table of model
' numbers, family names and serial-suffix codes. It then parses the device's SysInfo text file,
' storing known keys and matching the model number against the table to set the type. While the
' type is still unknown it falls back to the serial number reported by the helper service, matched
' by its last three characters, and then to the mere presence of an iTunesSD file. The shared
' GetiPodName and IsiPodServiceRunning need no instance, and the second gates the service query
' made during construction.
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

''' <summary>
''' All detection runs inside New, and nothing outside the constructor's path writes the backing
''' fields, so every property is fixed once the object exists.
''' </summary>
Public Class iPod
    ''' <summary>
    ''' Drive path exactly as passed in, for example "E:\"; file paths are built by plain
    ''' concatenation, so it must end in a separator for "iPod_Control\..." to land under the root.
    ''' </summary>
    Private iPodDrive As String
    ''' <summary>
    ''' Built per instance in New, with four string columns. Lookups scan the rows in the order they
    ''' were added and stop at the first match, so row order settles any case where more than one
    ''' row would match.
    ''' </summary>
    Private iPodModels As DataTable
    ''' <summary>
    ''' Win32 volume query used only by GetiPodName as its last name source; each buffer's capacity
    ''' is passed as its size, and only the volume-name buffer is read afterwards.
    ''' </summary>
    <DllImport("kernel32.dll")> _
    Private Shared Function GetVolumeInformation( _
     ByVal PathName As String, _
     ByVal VolumeNameBuffer As System.Text.StringBuilder, _
     ByVal VolumeNameSize As UInt32, _
     ByRef VolumeSerialNumber As UInt32, _
     ByRef MaximumComponentLength As UInt32, _
     ByRef FileSystemFlags As UInt32, _
     ByVal FileSystemNameBuffer As System.Text.StringBuilder, _
     ByVal FileSystemNameSize As UInt32 _
    ) As Long

    End Function
#Region "Enumerations"
    ''' <summary>
    ''' iPodUnknown, the first member, is the field's starting value and the value the constructor
    ''' tests before each fallback. SetiPodType is the only mapping from the table's family strings
    ''' to these members, apart from the direct iPodshuffle assignment in the iTunesSD case.
    ''' </summary>
    Public Enum iPodTypes
        iPodUnknown
        iPodNoScreen
        iPodNoNotes
        iPodWithNotes
        iPodWithTouch
        iPodNoTouch
        iPod1G
        iPod2G
        iPod3G
        iPod4G
        iPod4GColor
        iPod5GWhite
        iPod5GBlack
        iPodU2
        iPodU2Color
        iPodU2Video
        iPodphoto
        iPodshuffle
        iPodshuffle2GSilver
        iPodshuffle2GPink
        iPodshuffle2GGreen
        iPodshuffle2GBlue
        iPodshuffle2GOrange
        iPodminiBlue
        iPodminiGold
        iPodminiGreen
        iPodminiPink
        iPodminiSilver
        iPodnanoBlack
        iPodnanoWhite
        iPodnano2GBlue
        iPodnano2GGreen
        iPodnano2GPink
        iPodnano2GSilver
        iPodnano2GBlack
        iPodnano2GPRODUCTRED
        iPodTouch
    End Enum
#End Region
#Region "Private data members"
    ''' <summary>
    ''' Any path that sets a known type here stops the later fallbacks in New, since each one runs
    ''' only while this still equals iPodUnknown.
    ''' </summary>
    Private _iPodType As iPodTypes = iPodTypes.iPodUnknown
    ''' <summary>
    ''' These fields hold the text after the colon of the matching SysInfo line, with hex values
    ''' swapped for their bracketed text, and stay Nothing when the line is absent; a repeated key
    ''' keeps its last value.
    ''' </summary>
    Private _BoardHwName As String
    ''' <summary>
    ''' Set from ModelNumStr, but overwritten with the table's model column when the serial-number
    ''' fallback finds a row.
    ''' </summary>
    Private _ModelNumber As String
    ''' <summary>
    ''' Set from pszSerialNumber, or replaced by the serial from the helper service whenever that
    ''' fallback returns a non-empty string.
    ''' </summary>
    Private _SerialNumber As String
    Private _FirewireGuid As String
    Private _HddFirmwareRevision As String
    Private _RegionCode As String
    Private _PolicyFlags As String

    ''' <summary>
    ''' Filled from the lower-case keys of SysInfo; keys are matched exactly as spelled in the
    ''' Select Case in New.
    ''' </summary>
    Private _BuildId As String
    Private _BoardHwRev As String
    Private _BoardHwSwInterfaceRev As String
    Private _BootLoaderImageRev As String
    Private _DiskModeImageRev As String
    Private _DiagImageRev As String
    Private _OSImageRev As String
#End Region
#Region "Public properties"
    ''' <summary>
    ''' Returns the full path given to the constructor, not just a letter.
    ''' </summary>
    Public ReadOnly Property iPodDriveLetter() As String
        Get
            Return iPodDrive
        End Get
    End Property
    Public ReadOnly Property iPodType() As iPodTypes
        Get
            Return _iPodType
        End Get
    End Property
    Public ReadOnly Property BoardHwName() As String
        Get
            Return _BoardHwName
        End Get
    End Property
    Public ReadOnly Property ModelNumber() As String
        Get
            Return _ModelNumber
        End Get
    End Property
    Public ReadOnly Property SerialNumber() As String
        Get
            Return _SerialNumber
        End Get
    End Property
    Public ReadOnly Property FirewireGuid() As String
        Get
            Return _FirewireGuid
        End Get
    End Property
    Public ReadOnly Property HddFirmwareRevision() As String
        Get
            Return _HddFirmwareRevision
        End Get
    End Property
    Public ReadOnly Property RegionCode() As String
        Get
            Return _RegionCode
        End Get
    End Property
    Public ReadOnly Property PolicyFlags() As String
        Get
            Return _PolicyFlags
        End Get
    End Property
    Public ReadOnly Property BuildId() As String
        Get
            Return _BuildId
        End Get
    End Property
    Public ReadOnly Property BoardHwRev() As String
        Get
            Return _BoardHwRev
        End Get
    End Property
    Public ReadOnly Property BoardHwSwInterfaceRev() As String
        Get
            Return _BoardHwSwInterfaceRev
        End Get
    End Property
    Public ReadOnly Property BootLoaderImageRev() As String
        Get
            Return _BootLoaderImageRev
        End Get
    End Property
    Public ReadOnly Property DiskModeImageRev() As String
        Get
            Return _DiskModeImageRev
        End Get
    End Property
    Public ReadOnly Property DiagImageRev() As String
        Get
            Return _DiagImageRev
        End Get
    End Property
    Public ReadOnly Property OSImageRev() As String
        Get
            Return _OSImageRev
        End Get
    End Property
#End Region
    ''' <summary>
    ''' Order matters here: the table must be filled before parsing, because a ModelNumStr line is
    ''' matched against it as soon as it is read.
    ''' </summary>
    Public Sub New(ByVal iPodDriveLetter As String)
        iPodModels = New DataTable
        ' All columns are strings, so matching below is plain substring search rather than numeric
        ' comparison.
        iPodModels.Columns.Add("model", Type.GetType("System.String"))
        iPodModels.Columns.Add("ipodtype", Type.GetType("System.String"))
        iPodModels.Columns.Add("capacity", Type.GetType("System.String"))
        iPodModels.Columns.Add("serialcodes", Type.GetType("System.String"))
        ' A row matches a model number when its model text occurs anywhere inside the ModelNumStr
        ' value, e.g. "M9800" contains "9800" and gives "mini-silver". The serialcodes column
        ' strings several three-character codes together and is searched the same way, so "S41" is
        ' found in "S41S4C". Rows with an empty code string can match only by model.
        With iPodModels.Rows
            .Add("8513", "1G", "5GB", "")
            .Add("8696", "1G", "5GB", "")
            .Add("8697", "1G", "5GB", "")
            .Add("8541", "1G", "5GB", "MJ2")
            .Add("8709", "1G", "10GB", "")
            .Add("8738", "2G", "20GB", "MMC")
            .Add("8741", "2G", "20GB", "MMF")
            .Add("8737", "2G", "10GB", "MMB")
            .Add("8740", "2G", "10GB", "")
            .Add("1019", "2G", "10GB", "")
            .Add("9245", "3G", "40GB", "PNU")
            .Add("8948", "3G", "30GB", "NLYNM7")
            .Add("9244", "3G", "20GB", "PQ5PNT")
            .Add("9460", "3G", "15GB", "QQF")
            .Add("8946", "3G", "15GB", "NLW")
            .Add("1040", "3G", "15GB", "")
            .Add("8976", "3G", "10GB", "NRH")
            .Add("PE435", "4G", "20GB", "0381235WD1HFS2731NJQCC6P6V8BFZ6HGWH2Y79G5WZF8FKLRZD9BF1K71FMN02WXV53J0RR522LW7QB6Q2V8PTG1S6TQRD37VG13325D2D1K3H0M26GLH8FR0NMCTDFV2DN3TC1F53L5140YR02VW02YPS80YDPSJPLQFV9LF371330G32M1CM3923Y4SZX1GKD0875JYH7FCV7NZ0X42L31VG580QNKGM2J9HH4M6MP8Q4Q6Z0P0L7XPS1TJSFC3MMWD1Y")
            .Add("PE436", "4G", "40GB", "3J94JN10DFW42Y61V8MQXG1RFS29LCLG65639HP8R57KBY3T0L20R9GXXCG1MG908HJ2Y5H3BR2F3X41J0TW0PT6HLNF45ZJW7GLL5PTX")
            .Add("9268", "4G", "40GB", "PQ7Q8V")
            .Add("9282", "4G", "20GB", "PS9Q8U")
            .Add("9787", "U2", "20GB", "S2X")
            .Add("A079", "4G Color", "20GB", "TDUTDS")
            .Add("A127", "U2 Color", "20GB", "TM2")
            .Add("9829", "photo", "30GB", "SAYSB0")
            .Add("9830", "photo", "60GB", "SAZSB1")
            .Add("PS492", "photo", "30GB", "7P2GKX0WQMFXFZNX2RXS9B83N682ZBZ202C7WBRXK6VTBM050JHCCPMKSVZYVWT1J5F8S2VXGTV7KSDGX0RQ7NK")
            .Add("PS493", "photo", "60GB", "02XLM80VH010011LBYQWX3T5QQN")
            .Add("9586", "photo", "60GB", "R5RR5T")
            .Add("9585", "photo", "40GB", "R5QR5S")
            .Add("9160", "mini-silver", "4GB", "PFWPRC")
            .Add("9437", "mini-gold", "4GB", "QKMQKR")
            .Add("9436", "mini-blue", "4GB", "QKLQKQ")
            .Add("9435", "mini-pink", "4GB", "QKKQKP")
            .Add("9434", "mini-green", "4GB", "QKJQKN")
            .Add("PW753", "mini-silver", "4GB", "35Z5391J0DSPDV3TGW16H85KFWNKRS8FDGH31HL6VWX8GTJJPB0DBN1ZFJY2GXQHWW")
            .Add("9800", "mini-silver", "4GB", "S41S4C")
            .Add("9802", "mini-blue", "4GB", "S43S4E")
            .Add("9804", "mini-pink", "4GB", "S45S4G")
            .Add("9806", "mini-green", "4GB", "S47S4J")
            .Add("9801", "mini-silver", "6GB", "S42S4D")
            .Add("9803", "mini-blue", "6GB", "S44S4F")
            .Add("9805", "mini-pink", "6GB", "S46S4H")
            .Add("9807", "mini-green", "6GB", "S48S4K")
            .Add("PX762", "mini-silver", "6GB", "XLT99T9MMTTSFVTNT00B3")
            .Add("9725", "shuffle", "1GB", "RSA")
            .Add("9724", "shuffle", "512MB", "RS9TSX")
            .Add("PX766", "shuffle", "1GB", "")
            .Add("PX765", "shuffle", "512MB", "")
            .Add("A002", "5G-white", "30GB", "SZ9SZTWUCWECWEGWU9")
            .Add("A146", "5G-black", "30GB", "TXKTXMWEEWEJWEH")
            .Add("A003", "5G-white", "60GB", "SZUSZAWED")
            .Add("A147", "5G-black", "60GB", "TXLTXNWEKWEF")
            .Add("A664", "U2 video", "30GB", "W9G")
            .Add("A452", "U2 video", "30GB", "V9V")
            .Add("A148", "5G-white", "30GB", "")
            .Add("A253", "5G-white", "30GB", "U99")
            .Add("A350", "nano-white", "1GB", "UNAUNB")
            .Add("A352", "nano-black", "1GB", "UPRUPS")
            .Add("A004", "nano-white", "2GB", "SZBSZV")
            .Add("A099", "nano-black", "2GB", "TJTTJU")
            .Add("A005", "nano-white", "4GB", "SZCSZW")
            .Add("A107", "nano-black", "4GB", "TK2TK3")
            .Add("A448", "5G-white", "80GB", "V9PV9Q")
            .Add("A450", "5G-black", "80GB", "V9SV9RV95V96")
            .Add("A444", "5G-white", "30GB", "V9KV9L")
            .Add("A446", "5G-black", "30GB", "V9MV9NGB2")
            .Add("A497", "nano2G-black", "8GB", "VQTVQU")
            .Add("A489", "nano2G-pink", "4GB", "VQKVQL")
            .Add("A428", "nano2G-blue", "4GB", "VBWV8WV8X")
            .Add("A487", "nano2G-green", "4GB", "VQHVQJ")
            .Add("A426", "nano2G-silver", "4GB", "V8TV8U")
            .Add("A477", "nano2G-silver", "2GB", "VQ5VQ6")
            .Add("A725", "nano2G-PRODUCTRED", "4GB", "WL2WL3")
            .Add("A899", "nano2G-PRODUCTRED", "8GB", "X9BX9A")
            .Add("A564", "shuffle2G-silver", "1GB", "VTEVTF")
            .Add("A948", "shuffle2G-pink", "1GB", "XQS")
            .Add("A952", "shuffle2G-green", "1GB", "XQY")
            .Add("A950", "shuffle2G-blue", "1GB", "XQV")
            .Add("A954", "shuffle2G-orange", "1GB", "XR1")
        End With

        Dim bracketText As String
        Dim sysinfofile As String
        Dim lstrLine As String
        Dim loc As Integer
        ' Stored before the length check, so iPodDriveLetter reports the argument even when
        ' detection is skipped; a Nothing argument fails at the Length test below.
        iPodDrive=iPodDriveLetter
        Dim mystring As String
        Dim mydata As String
        Dim myfile As System.IO.StreamReader
        Dim modeltype As String
        ' An empty path skips all three detection steps, leaving the type iPodUnknown and every
        ' other field Nothing.
        If iPodDrive.Length > 0 Then
            ' With "E:\" this gives "E:\iPod_Control\Device\SysInfo".
            sysinfofile = iPodDrive & "iPod_Control\Device\SysInfo"
            If System.IO.File.Exists(sysinfofile) Then
                Try
                    myfile = New System.IO.StreamReader(sysinfofile)
                    ' Peek returns -1 only at end of stream, so every line is read, including a
                    ' last line without a line break.
                    While myfile.Peek >= 0
                        lstrLine = myfile.ReadLine
                        ' Blank lines are skipped; any other line must contain a colon.
                        If lstrLine.Length > 0 Then
                            ' A non-blank line without a colon gives -1 here, so Substring(0, -1)
                            ' throws; the catch below reports it and parsing ends, leaving fields
                            ' on later lines unset.
                            loc = lstrLine.IndexOf(":")
                            ' Key is everything before the first colon and value everything after
                            ' it, both trimmed; "ModelNumStr: M9800" yields "ModelNumStr" and
                            ' "M9800", and any further colons stay in the value.
                            mystring = lstrLine.Substring(0, loc).Trim
                            mydata = lstrLine.Substring(loc + 1).Trim
                            ' A value holding "(" and a ")" is split: the part before "(" stays in
                            ' mydata untrimmed, and the text between "(" and the next ")" goes to
                            ' bracketText. For "0x1F (abc)" this gives "0x1F " and "abc".
                            If mydata.IndexOf("(") > -1 AndAlso mydata.IndexOf(")") > 0 Then
                                loc = mydata.IndexOf("(")
                                bracketText = mydata.Substring(loc + 1)
                                mydata = mydata.Substring(0, loc)
                                loc = bracketText.IndexOf(")")
                                bracketText = bracketText.Substring(0, loc)
                            Else
                                ' Without brackets bracketText mirrors the value, so the hex test
                                ' below leaves it unchanged.
                                bracketText = mydata
                            End If
                            ' Hex-prefixed values are replaced by their bracketed text, so "0x1F
                            ' (abc)" is stored as "abc"; other bracketed values keep only the part
                            ' before "(" with its trailing space, e.g. "abc (def)" becomes "abc ".
                            If mydata.StartsWith("0x") Then
                                mydata = bracketText
                            End If
                            ' Unrecognised keys fall through every case and are ignored.
                            Select Case mystring
                                Case "BoardHwName"
                                    _BoardHwName = mydata
                                Case "pszSerialNumber"
                                    _SerialNumber = mydata
                                Case "ModelNumStr"
                                    _ModelNumber = mydata
                                    ' Reset for each ModelNumStr line, so a line that matches no
                                    ' row sends "" to SetiPodType, which resets the type to
                                    ' iPodUnknown and lets the fallbacks run.
                                    modeltype = ""
                                    For Each rowdata As DataRow In iPodModels.Rows
                                        ' Reads _ModelNumber through its property, just assigned
                                        ' above; an empty value matches no row.
                                        If ModelNumber.IndexOf(rowdata("model").ToString) > -1 Then
                                            modeltype = rowdata("ipodtype").ToString
                                            Exit For
                                        End If
                                    Next
                                    ' Every family string in the table has a case in SetiPodType,
                                    ' so a matched row always yields a known type.
                                    Me.SetiPodType(modeltype)
                                Case "FirewireGuid"
                                    _FirewireGuid = mydata
                                Case "HddFirmwareRev"
                                    _HddFirmwareRevision = mydata
                                Case "RegionCode"
                                    _RegionCode = mydata
                                Case "PolicyFlags"
                                    _PolicyFlags = mydata
                                Case "buildID"
                                    _BuildId = mydata
                                Case "boardHwRev"
                                    _BoardHwRev = mydata
                                Case "boardHwSwInterfaceRev"
                                    _BoardHwSwInterfaceRev = mydata
                                Case "bootLoaderImageRev"
                                    _BootLoaderImageRev = mydata
                                Case "diskModeImageRev"
                                    _DiskModeImageRev = mydata
                                Case "diagImageRev"
                                    _DiagImageRev = mydata
                                Case "osImageRev"
                                    _OSImageRev = mydata
                            End Select
                        End If
                    End While
                Catch ex As Exception
                    ' The error is shown with the application's product name as caption; fields
                    ' filled before the failure keep their values, and detection continues with
                    ' the fallbacks.
                    MessageBox.Show(ex.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Finally
                    ' myfile is still Nothing when opening the file itself failed.
                    If myfile IsNot Nothing Then myfile.Close()
                End Try
            End If
            ' First fallback: runs when SysInfo is missing, unreadable or named no known model.
            If _iPodType = iPodTypes.iPodUnknown Then
                Try
                    Dim SerialNumber As String = GetiPodSerialNumberFromiTunes(iPodDriveLetter)
                    If SerialNumber.Length > 0 Then
                        ' Only the last three characters are used, e.g. a serial ending in "S41"
                        ' gives "S41"; a serial of fewer than three characters makes Substring
                        ' throw, which the catch reports.
                        Dim SerialCode As String = SerialNumber.Substring(SerialNumber.Length - 3)
                        ' LookupiPodType may also overwrite _ModelNumber; when it finds nothing it
                        ' returns "", which SetiPodType turns back into iPodUnknown.
                        Dim myipodtype As String = LookupiPodType(SerialCode)
                        SetiPodType(myipodtype)
                        ' The serial is kept even when no row matched its code.
                        _SerialNumber = SerialNumber
                    End If
                Catch ex As Exception
                    MessageBox.Show(ex.Message)
                End Try
            End If
            ' Last fallback: an iTunesSD file marks the device as a plain iPodshuffle, without the
            ' colour or generation the table would give.
            If _iPodType = iPodTypes.iPodUnknown Then
                sysinfofile = iPodDrive & "\iPod_Control\iTunes\iTunesSD"
                If System.IO.File.Exists(sysinfofile) Then
                    _iPodType = iPodTypes.iPodshuffle
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Asks the helper service for the device's checkpoint data and extracts the SerialNumber
    ''' string from it. Returns "" when the service is not running, no device has this drive letter,
    ''' the key is missing or has no string value, or the outer Try fails.
    ''' </summary>
    Private Function GetiPodSerialNumberFromiTunes(ByVal iPodDriveLetter As String) As String
        ' Stays "" unless the parse at the end finds the key followed by both string tags.
        Dim SerialNumber As String = ""
        Dim localSettings As New SettingsDB()
        Try
            ' Skips all COM work unless one of the two service names reports Running.
            If IsiPodServiceRunning() Then
                Dim gotDrive As String = ""
                Dim found As Boolean = False
                Dim ok As Boolean
                ' The whole login and device scan is repeated while an attempt ends in a non-COM
                ' exception. A COMException leaves ok True, so the loop ends and "" is returned,
                ' since the serial is assigned only as the last step of an attempt.
                Do
                    ok = True
                    Try
                        Dim iTunesService As New iPodServiceInterop.ItunesServiceClass()
                        Dim Identifier As UInteger
                        ' The identifier that Login fills in is what GetItunesDevices takes next.
                        iTunesService.Login(1024, "iTunes Helper", Nothing, Identifier)
                        Dim Devices As iPodServiceInterop.ItunesDevices
                        iTunesService.GetItunesDevices(Identifier, Devices)
                        Dim DeviceID As Integer
                        ' The inner loop body runs once before its test, so the device
                        ' FindFirstDevice returns is always checked; the scan stops at a
                        ' drive-letter match or when DeviceID comes back as 0.
                        Devices.FindFirstDevice(DeviceID)
                        Do
                            Devices.GetDriveLetter(DeviceID, gotDrive)
                            ' Only the first character of the path is compared, so "E:\" is
                            ' matched against a reported drive letter "E".
                            If gotDrive = iPodDriveLetter.Substring(0, 1) Then
                                found = True
                            Else
                                Devices.FindNextDevice(DeviceID)
                            End If
                        Loop Until found Or DeviceID = 0
                        ' When no device matched, SerialNumber stays "".
                        If found Then
                            Dim Checkpointinfo As String = ""
                            Dim DeviceData() As SByte
                            Dim y As Integer
                            Dim polls As Integer = 0
                            ' The data is polled afresh, a tenth of a second apart, until it holds the
                            ' key; missing data counts as empty, and after ten polls the serial number
                            ' stays "".
                            Do
                                ' The first poll runs at once, so ten polls include nine waits,
                                ' about 0.9 s in total before giving up.
                                If polls > 0 Then Threading.Thread.Sleep(100)
                                polls += 1
                                ' Cleared on each pass, so characters from an earlier poll never
                                ' mix into the new data.
                                Checkpointinfo = ""
                                Devices.GetCheckpointData(DeviceID, DeviceData)
                                ' A Nothing array is treated as empty, leaving the text "" for
                                ' this poll.
                                For Each sb As SByte In If(DeviceData, New SByte() {})
                                    If sb <> 0 Then
                                        ' Zero bytes are dropped and every other byte becomes one
                                        ' character; a negative byte is read as its unsigned value.
                                        Checkpointinfo &= Convert.ToChar(sb And &HFF).ToString
                                    End If
                                Next
                                Checkpointinfo = Checkpointinfo.Trim
                                ' y is recomputed from the newest data, so the loop test and the
                                ' parse below both see only the last poll.
                                y = Checkpointinfo.IndexOf("<key>SerialNumber</key>")
                            Loop While (Checkpointinfo.Length = 0 Or y = -1) And polls < 10
                            If y > -1 Then
                                ' Takes the first "<string>" anywhere after the key, so if the
                                ' key's own value is not a string element, the text of a later
                                ' string value is returned.
                                y = Checkpointinfo.IndexOf("<string>", y + 1)
                                If y > 0 Then
                                    Dim z As Integer = Checkpointinfo.IndexOf("</string>", y + 1)
                                    If z > 0 Then
                                        ' The 8 skips "<string>" itself: with the tag at 100 and
                                        ' "</string>" at 120, the value starts at 108 and is 12
                                        ' characters long.
                                        SerialNumber = Checkpointinfo.Substring(y + 8, z - y - 8)
                                    End If
                                End If
                            End If
                        End If
                    Catch com As COMException
                    Catch ex As Exception
                        ' ok False sends control back to a fresh login and device scan.
                        ok = False
                    End Try
                Loop Until ok
            End If
        Catch ex As Exception
        End Try
        ' Also "" after any failure, since the outer Catch swallows everything.
        Return SerialNumber
    End Function
    ''' <summary>
    ''' Returns the family of the first row whose serialcodes contains SerialCode, and as a side
    ''' effect sets _ModelNumber to that row's model. For "S41" it returns "mini-silver" and sets
    ''' "9800". With no match it returns "" and leaves _ModelNumber as it was.
    ''' </summary>
    Private Function LookupiPodType(ByVal SerialCode As String) As String
        Dim myresult As String = ""
        Try
            For Each rowdata As DataRow In iPodModels.Rows
                ' Row values are converted to strings here; a conversion failure or any other
                ' exception makes the result "".
                Dim codes As String = rowdata("serialcodes")
                If codes.IndexOf(SerialCode) > -1 Then
                    myresult = rowdata("ipodtype")
                    _ModelNumber = rowdata("model")
                    Exit For
                End If
            Next
        Catch ex As Exception
            myresult = ""
        End Try
        Return myresult
    End Function
    ''' <summary>
    ''' Maps a family string from the table to an enum member by exact match. It always assigns, so
    ''' a later call replaces an earlier result, and "" or any unlisted string resets the type to
    ''' iPodUnknown.
    ''' </summary>
    Private Sub SetiPodType(ByVal iPodType As String) 'shuffle,photo,nano,4G,mini-blue,mini-pink,
        Try
            Select Case iPodType
                Case "U2 video"
                    _iPodType = iPodTypes.iPodU2Video
                Case "shuffle2G-orange"
                    _iPodType = iPodTypes.iPodshuffle2GOrange
                Case "shuffle2G-blue"
                    _iPodType = iPodTypes.iPodshuffle2GBlue
                Case "shuffle2G-green"
                    _iPodType = iPodTypes.iPodshuffle2GGreen
                Case "shuffle2G-pink"
                    _iPodType = iPodTypes.iPodshuffle2GPink
                Case "shuffle2G-silver"
                    _iPodType = iPodTypes.iPodshuffle2GSilver
                Case "nano2G-PRODUCTRED"
                    _iPodType = iPodTypes.iPodnano2GPRODUCTRED
                Case "nano2G-black"
                    _iPodType = iPodTypes.iPodnano2GBlack
                Case "nano2G-pink"
                    _iPodType = iPodTypes.iPodnano2GPink
                Case "nano2G-blue"
                    _iPodType = iPodTypes.iPodnano2GBlue
                Case "nano2G-green"
                    _iPodType = iPodTypes.iPodnano2GGreen
                Case "nano2G-silver"
                    _iPodType = iPodTypes.iPodnano2GSilver
                Case "nano-white"
                    _iPodType = iPodTypes.iPodnanoWhite
                Case "nano-black"
                    _iPodType = iPodTypes.iPodnanoBlack
                Case "shuffle"
                    _iPodType = iPodTypes.iPodshuffle
                Case "U2"
                    _iPodType = iPodTypes.iPodU2
                Case "U2 Color"
                    _iPodType = iPodTypes.iPodU2Color
                Case "photo"
                    _iPodType = iPodTypes.iPodphoto
                Case "4G"
                    _iPodType = iPodTypes.iPod4G
                Case "4G Color"
                    _iPodType = iPodTypes.iPod4GColor
                Case "5G-black"
                    _iPodType = iPodTypes.iPod5GBlack
                Case "5G-white"
                    _iPodType = iPodTypes.iPod5GWhite
                Case "mini-silver"
                    _iPodType = iPodTypes.iPodminiSilver
                Case "mini-gold"
                    _iPodType = iPodTypes.iPodminiGold
                Case "mini-green"
                    _iPodType = iPodTypes.iPodminiGreen
                Case "mini-pink"
                    _iPodType = iPodTypes.iPodminiPink
                Case "mini-blue"
                    _iPodType = iPodTypes.iPodminiBlue
                Case "3G"
                    _iPodType = iPodTypes.iPod3G
                Case "2G"
                    _iPodType = iPodTypes.iPod2G
                Case "1G"
                    _iPodType = iPodTypes.iPod1G
                Case Else
                    _iPodType = iPodTypes.iPodUnknown
            End Select
        Catch ex As Exception
            _iPodType = iPodTypes.iPodUnknown
        End Try
    End Sub
    ''' <summary>
    ''' Shared, so it works from a path alone. It tries three name sources in turn, each only when
    ''' the previous one failed: the DeviceInfo file, the first row of the playlist table, and the
    ''' volume label. An empty path returns "".
    ''' </summary>
    Public Overloads Shared Function GetiPodName(ByVal iPodDriveLetter As String) As String
        Dim myresult As String = ""
        Try
            If iPodDriveLetter.Length > 0 Then
                ' Same root-relative layout as in New, so the path needs its trailing separator.
                Dim sysinfofile As String = iPodDriveLetter & "iPod_Control\iTunes\DeviceInfo"
                Dim found As Boolean = False
                If System.IO.File.Exists(sysinfofile) Then
                    Dim myfile As System.IO.FileStream = Nothing
                    Try
                        ' A FileStream opened with only a FileMode requests read and write access.
                        ' If opening or reading fails, the file is closed, the error is swallowed and
                        ' the next source is tried.
                        myfile = New System.IO.FileStream(sysinfofile, System.IO.FileMode.Open)
                        ' Encoding.Unicode is little-endian UTF-16, so each character read takes
                        ' two bytes.
                        Dim binfile As New System.IO.BinaryReader(myfile, System.Text.Encoding.Unicode)
                        ' The length prefix is a little-endian 16-bit count of characters: leading
                        ' bytes 04 00 give 4, and ReadChars then consumes 8 bytes. A shorter file
                        ' yields fewer characters rather than an error.
                        Dim stringlength As Integer = binfile.ReadUInt16
                        Dim DeviceName As String = New String(binfile.ReadChars(stringlength))
                        ' Closing the reader closes the stream as well, so the following Close has
                        ' nothing left to do.
                        binfile.Close()
                        myfile.Close()
                        myresult = DeviceName
                        ' Set even for a zero-length name, so an empty DeviceInfo name returns ""
                        ' without trying the other sources.
                        found = True
                    Catch
                        If myfile IsNot Nothing Then myfile.Close()
                    End Try
                End If
                If Not found Then
                    Try
                        ' Any exception from building the database or reading row 0 is swallowed
                        ' and found stays False, falling through to the volume label.
                        Dim db As New iTunesDB(iPodDriveLetter)
                        Dim dt As DataTable = db.GetPlaylistTable
                        ' The "name" field of row 0 in the playlist table supplies the device
                        ' name.
                        myresult = dt.Rows(0)("name")
                        found = True
                    Catch
                    End Try
                End If
                If Not found Then ' get device name information if you can
                    ' Buffers of 50 and 25 characters; each one's capacity is passed as its size,
                    ' so the call knows how much it may write.
                    Dim volName As New System.Text.StringBuilder(50)
                    Dim fSysName As New System.Text.StringBuilder(25)
                    Dim serNum As UInt32 = 0
                    Dim maxCompLen As UInt32 = 0
                    Dim fSysFlags As UInt32
                    ' Only volName is read after the call; whatever it holds becomes the name, so
                    ' the result is "" if nothing was written into it.
                    GetVolumeInformation(iPodDriveLetter, volName, Convert.ToUInt32(volName.Capacity), serNum, _
                                         maxCompLen, fSysFlags, fSysName, Convert.ToUInt32(fSysName.Capacity))
                    myresult = volName.ToString
                End If
            End If
        Catch ex As Exception
            ' Only errors escaping the inner handlers reach here, such as a Nothing path failing
            ' the Length test; the name found so far is still returned.
            MessageBox.Show(ex.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
        Return myresult
    End Function
    ''' <summary>
    ''' True only when the service reports Running; a stopped, paused or pending service gives
    ''' False.
    ''' </summary>
    Public Overloads Shared Function IsiPodServiceRunning() As Boolean
        Dim myresult As Boolean = False
        Try
            Dim ipodservice As New System.ServiceProcess.ServiceController()
            ' "." names the local machine.
            ipodservice.MachineName = "."
            ipodservice.ServiceName = "iPodService"
            ' Reading Status raises InvalidOperationException when no service of this name exists,
            ' which leads to the second name below.
            myresult = (ipodservice.Status = ServiceProcess.ServiceControllerStatus.Running)
        Catch notfound As InvalidOperationException
            Try
                Dim oldipodservice As New System.ServiceProcess.ServiceController()
                oldipodservice.MachineName = "."
                ' Alternate service name with a space; any failure here, including its absence,
                ' gives False.
                oldipodservice.ServiceName = "iPod Service"
                myresult = (oldipodservice.Status = ServiceProcess.ServiceControllerStatus.Running)
            Catch ex As Exception
                myresult = False
            End Try
        Catch ex As Exception
            ' Other exceptions from the first lookup give False without trying the second name.
            myresult = False
        End Try
        Return myresult
    End Function
End Class
