Namespace Licensing
''' <summary>
''' Holds one session's machine details, a free-form property table and a list of timed entries, and
''' moves them to and from XML; signature checks go through the attached license client.
''' </summary>
Friend NotInheritable Class SessionInfo
    ''' <summary>
    ''' Holds SessionEntry objects in the order they were added; ApplyEntry appends to the end and
    ''' searches from the end when closing, so the order matters.
    ''' </summary>
    Friend Entries As System.Collections.ArrayList
    ''' <summary>
    ''' Keys map to arbitrary values; WriteXml stores each value through ToString, so after ReadXml
    ''' the table holds strings only.
    ''' </summary>
    Friend PropertyTable As System.Collections.Hashtable
    ''' <summary>
    ''' Reset leaves this Nothing; within this class only ReadXml assigns it, with a fresh GUID
    ''' string, so it differs each time the same XML is loaded.
    ''' </summary>
    Friend Id As String
    Private mColorDepth As Integer
    Private mAppVersion As Single
    Private mFrameworkVersion As Single
    Private mUserName As String = String.Empty
    Private mOSVersion As String = String.Empty
    ''' <summary>
    ''' MinValue equals New DateTime, which is what Touch tests to decide whether the start time is
    ''' still unset.
    ''' </summary>
    Private mStartTime As System.DateTime = System.DateTime.MinValue
    Private mEndTime As System.DateTime = System.DateTime.MinValue
    ''' <summary>
    ''' Kept in step by the Client property setter and written as a root attribute by WriteXml.
    ''' </summary>
    Friend ChannelId As String = String.Empty
    Private mResolution As String = String.Empty
    Private mAppName As String = String.Empty

    Public Sub New()
        ' Every instance, including the one ReadXml builds, starts with the current machine's
        ' values before any are overwritten.
        Reset()
    End Sub

    Public ReadOnly Property EntryList() As System.Collections.ArrayList
        Get
            Return Entries
        End Get
    End Property
    Public ReadOnly Property SessionId() As String
        Get
            Return Id
        End Get
    End Property
    Public Property UserName() As String
        Get
            Return mUserName
        End Get
        Set(ByVal value As String)
            mUserName = value
        End Set
    End Property
    Public Property OSVersion() As String
        Get
            Return mOSVersion
        End Get
        Set(ByVal value As String)
            mOSVersion = value
        End Set
    End Property
    Public Property StartTime() As System.DateTime
        Get
            Return mStartTime
        End Get
        Set(ByVal value As System.DateTime)
            mStartTime = value
        End Set
    End Property
    Public Property EndTime() As System.DateTime
        Get
            Return mEndTime
        End Get
        Set(ByVal value As System.DateTime)
            mEndTime = value
        End Set
    End Property
    Public Property ColorDepth() As Integer
        Get
            Return mColorDepth
        End Get
        Set(ByVal value As Integer)
            mColorDepth = value
        End Set
    End Property
    Public Property Resolution() As String
        Get
            Return mResolution
        End Get
        Set(ByVal value As String)
            mResolution = value
        End Set
    End Property
    Public Property AppName() As String
        Get
            Return mAppName
        End Get
        Set(ByVal value As String)
            mAppName = value
        End Set
    End Property
    Public Property AppVersion() As Single
        Get
            Return mAppVersion
        End Get
        Set(ByVal value As Single)
            mAppVersion = value
        End Set
    End Property
    Public Property FrameworkVersion() As Single
        Get
            Return mFrameworkVersion
        End Get
        Set(ByVal value As Single)
            mFrameworkVersion = value
        End Set
    End Property

    Private Sub Reset()
        Dim oScrn As Rectangle
        ' Fresh collections here mean a new instance never shares entries or properties with
        ' another instance.
        Entries = New System.Collections.ArrayList
        PropertyTable = New System.Collections.Hashtable
        mOSVersion = System.Environment.OSVersion.ToString
        mUserName = System.Environment.UserName
        ' When the hash call returns bytes, the stored user name becomes their Base64 form; if it
        ' returns Nothing or an empty array, the plain Environment.UserName is kept.
        Dim aUser As Byte() = CryptoHelper.HashString(mUserName, 32771UI)
        If aUser IsNot Nothing AndAlso aUser.Length > 0 Then mUserName = Convert.ToBase64String(aUser)
        ' Display queries can throw; the empty Catch then leaves ColorDepth at 0 and Resolution
        ' empty, or keeps the color depth and leaves only Resolution empty if the failure comes
        ' from the screen bounds.
        Try
            mColorDepth = CInt(DisplayInfo.GetColorDepth())
            oScrn = System.Windows.Forms.Screen.PrimaryScreen.Bounds
            ' Width and height are joined by a fixed separator text, so 1920 and 1080 yield
            ' "1920", the separator, then "1080".
            mResolution = oScrn.Width.ToString() & EmbeddedText.ReadString(6293) & oScrn.Height.ToString()
        Catch
        End Try
        mFrameworkVersion = VersionToSingle(System.Environment.Version)

        Dim oAssy As System.Reflection.Assembly
        Dim oAName As System.Reflection.AssemblyName
        ' GetEntryAssembly can return Nothing when there is no managed entry point; the resulting
        ' exception is swallowed, leaving AppName empty and AppVersion 0.
        Try
            oAssy = System.Reflection.Assembly.GetEntryAssembly
            oAName = oAssy.GetName
            mAppName = oAName.Name
            mAppVersion = VersionToSingle(oAName.Version)
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' Packs major and minor into one Single: a minor below 10 becomes tenths, otherwise
    ''' hundredths. For example, 4.8 gives 4 + 8/10 = 4.8 and 4.12 gives 4 + 12/100 = 4.12. Build
    ''' and revision are dropped.
    ''' </summary>
    Private Function VersionToSingle(ByVal _Version As System.Version) As Single
        Dim dRet As Single = _Version.Major
        If _Version.Minor < 10 Then
            dRet += (_Version.Minor / 10.0F)
        Else
            dRet += (_Version.Minor / 100.0F)
        End If
        Return dRet
    End Function
    Public ReadOnly Property Properties() As System.Collections.IDictionary
        Get
            Return PropertyTable
        End Get
    End Property
#Region "Streaming Methods"
#Region "Serialization Methods"
    ''' <summary>
    ''' Writes one root element with the session values as attributes, then one child element per
    ''' table property and per entry, each entry holding its own property children. Returns True
    ''' only after the writer is flushed and closed; any exception yields False, and part of the XML
    ''' may already be in the stream.
    ''' </summary>
    Public Function WriteXml(ByVal _Stream As System.IO.Stream) As Boolean
        Try
            ' Updates EndTime, and StartTime if still unset, first so the written span reaches the
            ' moment of writing.
            Touch()
            Dim oSB As New System.Text.StringBuilder
            Dim oXSStr As New StreamBridge(_Stream)
            ' UTF8Encoding(False) writes no byte-order mark.
            Dim oXSW As System.Xml.XmlWriter = New System.Xml.XmlTextWriter(oXSStr, New System.Text.UTF8Encoding(False))
            oXSW.WriteStartElement(EmbeddedText.ReadString(6300))
            'Global values...
            oXSW.WriteAttributeString(EmbeddedText.ReadString(6323), mUserName)
            oXSW.WriteAttributeString(EmbeddedText.ReadString(6336), ChannelId)
            oXSW.WriteAttributeString(EmbeddedText.ReadString(6375), mOSVersion)
            ' Times are stored as raw tick counts formatted with the invariant culture so the text
            ' does not depend on the current locale; ColorDepth and both versions follow the same
            ' rule.
            oXSW.WriteAttributeString(EmbeddedText.ReadString(6380), StartTime.Ticks.ToString(System.Globalization.CultureInfo.InvariantCulture.NumberFormat))
            oXSW.WriteAttributeString(EmbeddedText.ReadString(6399), EndTime.Ticks.ToString(System.Globalization.CultureInfo.InvariantCulture.NumberFormat))
            oXSW.WriteAttributeString(EmbeddedText.ReadString(6414), ColorDepth.ToString(System.Globalization.CultureInfo.InvariantCulture.NumberFormat))
            oXSW.WriteAttributeString(EmbeddedText.ReadString(6439), Resolution)
            oXSW.WriteAttributeString(EmbeddedText.ReadString(6472), AppName)
            oXSW.WriteAttributeString(EmbeddedText.ReadString(6487), AppVersion.ToString(System.Globalization.CultureInfo.InvariantCulture.NumberFormat))
            oXSW.WriteAttributeString(EmbeddedText.ReadString(6508), FrameworkVersion.ToString(System.Globalization.CultureInfo.InvariantCulture.NumberFormat))
            For Each oDE As System.Collections.DictionaryEntry In PropertyTable
                oXSW.WriteStartElement(EmbeddedText.ReadString(6529))
                ' TryCast gives Nothing for a key that is not a String.
                oXSW.WriteAttributeString(EmbeddedText.ReadString(6538), TryCast(oDE.Key, String))
                ' A Nothing value is written as a fixed placeholder text, so the value attribute
                ' is always present here, unlike for entry properties below.
                oXSW.WriteAttributeString(EmbeddedText.ReadString(6547), If(oDE.Value IsNot Nothing, oDE.Value.ToString, EmbeddedText.ReadString(6558)))
                oXSW.WriteEndElement()
            Next
            For Each oProc As SessionEntry In EntryList
                oXSW.WriteStartElement(EmbeddedText.ReadString(6571))
                oXSW.WriteAttributeString(EmbeddedText.ReadString(6538), oProc.Name)
                oXSW.WriteAttributeString(EmbeddedText.ReadString(6380), oProc.StartTime.Ticks.ToString(System.Globalization.CultureInfo.InvariantCulture.NumberFormat))
                ' Reads the field directly; an entry still open carries ReferenceDate and is
                ' written with that date's ticks.
                oXSW.WriteAttributeString(EmbeddedText.ReadString(6399), oProc.mEndTime.Ticks.ToString(System.Globalization.CultureInfo.InvariantCulture.NumberFormat))
                If oProc.HasProperties Then
                    For Each oDE As System.Collections.DictionaryEntry In oProc.Properties
                        Dim sVal As String = Nothing
                        If oDE.Value IsNot Nothing Then sVal = oDE.Value.ToString
                        oXSW.WriteStartElement(EmbeddedText.ReadString(6529))
                        oXSW.WriteAttributeString(EmbeddedText.ReadString(6538), oDE.Key.ToString)
                        ' Entry properties with a Nothing value omit the value attribute, which
                        ' ReadXml turns back into Nothing.
                        If sVal IsNot Nothing Then oXSW.WriteAttributeString(EmbeddedText.ReadString(6547), sVal)
                        oXSW.WriteEndElement()
                    Next
                End If
                oXSW.WriteEndElement()
            Next
            oXSW.WriteEndElement()
            oXSW.Flush()
            oXSW.Close()
            Return True
        Catch
        End Try
        Return False
    End Function
#End Region
#Region "Deserialization Methods"
    ''' <summary>
    ''' Sentinel end time marking an entry as opened but not yet closed; ApplyEntry sets it and
    ''' later matches it by equality.
    ''' </summary>
    Friend Shared ReferenceDate As New System.DateTime(2020, 1, 1)
    ''' <summary>
    ''' Builds a new session from XML; the whole body sits inside the Try, so if parsing or any
    ''' later step throws, the result is Nothing.
    ''' </summary>
    Friend Shared Function ReadXml(ByVal _Stream As System.IO.Stream) As SessionInfo
        Try
            Dim oTS As New SessionInfo
            Dim oXSStr As New StreamBridge(_Stream)
            Dim oXSR As System.Xml.XmlTextReader = New System.Xml.XmlTextReader(oXSStr)
            ' Prohibiting DTD processing makes a document containing a DTD fail to parse, which
            ' ends in the Catch and a Nothing result.
            oXSR.DtdProcessing = System.Xml.DtdProcessing.Prohibit
            Dim oDoc As ElementNode = ElementNode.Parse(oXSR)
            Dim oTN As ElementNode = oDoc.RootElement
            'Global values...
            oTS.Id = System.Guid.NewGuid.ToString(EmbeddedText.ReadString(6586))
            ' Each attribute overwrites the value Reset took from the current machine; the second
            ' argument is used when the attribute is absent, e.g. FrameworkVersion falls back to
            ' 2.0 and EndTime to DateTime.MaxValue.
            oTS.mUserName = oTN.GetAttribute(EmbeddedText.ReadString(6323), String.Empty)
            oTS.ChannelId = oTN.GetAttribute(EmbeddedText.ReadString(6336), String.Empty)
            oTS.mOSVersion = oTN.GetAttribute(EmbeddedText.ReadString(6375), String.Empty)
            oTS.StartTime = oTN.GetAttribute(EmbeddedText.ReadString(6380), New System.DateTime)
            oTS.EndTime = oTN.GetAttribute(EmbeddedText.ReadString(6399), System.DateTime.MaxValue)
            oTS.ColorDepth = oTN.GetAttribute(EmbeddedText.ReadString(6414), 0)
            oTS.Resolution = oTN.GetAttribute(EmbeddedText.ReadString(6439), String.Empty)
            oTS.AppName = oTN.GetAttribute(EmbeddedText.ReadString(6472), String.Empty)
            oTS.AppVersion = oTN.GetAttribute(EmbeddedText.ReadString(6487), 0.0F)
            oTS.FrameworkVersion = oTN.GetAttribute(EmbeddedText.ReadString(6508), 2.0F)
            For Each oCN As ElementNode In oTN.Children
            Next
            ' Children are told apart by element name: entry elements become SessionEntry objects,
            ' property elements go to the session table, and any other name is ignored.
            For Each oCN As ElementNode In oTN.Children
                If oCN.Name = EmbeddedText.ReadString(6571) Then
                    Dim sID As String = oCN.GetAttribute(EmbeddedText.ReadString(6538), String.Empty)
                    ' A missing start or end time on an entry falls back to the current UTC time
                    ' at load.
                    Dim dtUse As System.DateTime = oCN.GetAttribute(EmbeddedText.ReadString(6380), System.DateTime.UtcNow)
                    Dim dtExp As System.DateTime = oCN.GetAttribute(EmbeddedText.ReadString(6399), System.DateTime.UtcNow)
                    Dim oCD As SessionEntry = New SessionEntry(sID, dtUse, dtExp)
                    ' Each loaded entry also gets a new GUID, so identifiers are not stable across
                    ' loads.
                    oCD.UniqueId = System.Guid.NewGuid.ToString(EmbeddedText.ReadString(6586))
                    If oCN.HasChildren Then
                        For Each oSN As ElementNode In oCN.Children
                            sID = oSN.GetAttribute(EmbeddedText.ReadString(6538), DirectCast(Nothing, String))
                            If sID IsNot Nothing Then
                                Dim sVal As String = oSN.GetAttribute(EmbeddedText.ReadString(6547), DirectCast(Nothing, String))
                                ' Assigning through Item means a repeated key keeps the last value
                                ' rather than throwing.
                                oCD.Properties.Item(sID) = sVal
                            End If
                        Next
                    End If
                    oTS.EntryList.Add(oCD)
                ElseIf oCN.Name = EmbeddedText.ReadString(6529) Then
                    Dim sID As String = oCN.GetAttribute(EmbeddedText.ReadString(6538), String.Empty)
                    Dim sVal As String = oCN.GetAttribute(EmbeddedText.ReadString(6547), String.Empty)
                    If sID IsNot Nothing Then oTS.PropertyTable.Item(sID) = sVal
                End If
            Next
            Return oTS
        Catch
        End Try
        Return Nothing
    End Function
#End Region
#End Region
    ''' <summary>
    ''' StartTime is set once, on the first call while it still equals the default date; EndTime
    ''' moves to now on every call.
    ''' </summary>
    Private Sub Touch()
        If StartTime = New System.DateTime Then StartTime = System.DateTime.UtcNow
        EndTime = System.DateTime.UtcNow
    End Sub
    ''' <summary>
    ''' Records a zero-length entry whose start and end are the same instant.
    ''' </summary>
    Public Function RecordInstant(ByVal _Key As String) As SessionEntry
        Return ApplyEntry(_Key, StateMode.Idle)
    End Function
    ''' <summary>
    ''' Starts an entry left open with ReferenceDate as its end until CloseEntry is called with the
    ''' same key.
    ''' </summary>
    Public Function OpenEntry(ByVal _Key As String) As SessionEntry
        Return ApplyEntry(_Key, StateMode.Active)
    End Function
    ''' <summary>
    ''' Closes the most recent open entry with this key and returns it, or Nothing if none is open.
    ''' </summary>
    Public Function CloseEntry(ByVal _Key As String) As SessionEntry
        Return ApplyEntry(_Key, StateMode.Paused)
    End Function
    ''' <summary>
    ''' Every mode calls Touch first, so the session end time advances even when no entry is found
    ''' to close.
    ''' </summary>
    Friend Function ApplyEntry(ByVal _Key As String, ByVal _Type As StateMode) As SessionEntry
        Dim dRet As SessionEntry = Nothing
        Dim dtUsed As System.DateTime
        Touch()
        dtUsed = System.DateTime.UtcNow
        If _Type = StateMode.Idle Then
            dRet = New SessionEntry(_Key, dtUsed, dtUsed)
            EntryList.Add(dRet)
        ElseIf _Type = StateMode.Active Then
            dRet = New SessionEntry(_Key, dtUsed, ReferenceDate)
            EntryList.Add(dRet)
        Else
            ' Scanning backwards picks the newest open entry; with two open entries named "Load",
            ' one close ends only the later one.
            For iInd As Integer = EntryList.Count - 1 To 0 Step -1
                Dim oCD As SessionEntry = TryCast(EntryList(iInd), SessionEntry)
                If oCD.mEndTime = ReferenceDate AndAlso oCD.Name = _Key Then
                    oCD.mEndTime = dtUsed
                    dRet = oCD
                    Exit For
                End If
            Next
        End If
        Return dRet
    End Function
#Region "Account Properties"
    Friend ChannelClient As LicenseClient
    Public Property Client() As LicenseClient
        Get
            Return ChannelClient
        End Get
        Set(ByVal value As LicenseClient)
            ChannelClient = value
            If ChannelClient IsNot Nothing Then
                ' Caches the client's channel as text so WriteXml can emit it without reading the
                ' client.
                ChannelId = ChannelClient.Channel.ToString
            Else
                ChannelId = String.Empty
            End If
        End Set
    End Property
#End Region
    Public Function VerifyFile(ByVal sPath As String) As Boolean
        Using oFS As IO.FileStream = IO.File.OpenRead(sPath)
            Return VerifyStream(oFS)
        End Using
    End Function
    Public Function VerifyStream(ByVal _Stream As System.IO.Stream) As Boolean
        ' The buffer is sized from Length, which needs a seekable stream; a zero-length stream
        ' gives an empty array, and a stream not at its start reads fewer bytes than the buffer
        ' holds.
        Dim aData(CInt(_Stream.Length) - 1) As Byte
        ' A single Read may return fewer bytes than requested; that case gives False rather than a
        ' retry.
        If _Stream.Read(aData, 0, aData.Length) = aData.Length Then Return CheckSignature(aData)
        Return False
    End Function
    ''' <summary>
    ''' Both counters are reset on entry. Every file matching the fixed prefix plus _Type adds one
    ''' to _Invalid; those that pass VerifyFile also add one to _Valid and are deleted. An exception
    ''' from verifying stops the loop and propagates.
    ''' </summary>
    Public Sub PurgeInvalidFiles(ByVal _Path As String, ByVal _Type As String, ByRef _Valid As Integer, ByRef _Invalid As Integer)
        _Valid = 0 : _Invalid = 0
        If IO.Directory.Exists(_Path) Then
            Dim aFiles() As String = IO.Directory.GetFiles(_Path, EmbeddedText.ReadString(6589) & _Type)
            For Each sFile As String In aFiles
                _Invalid += 1
                If VerifyFile(sFile) Then
                    _Valid += 1
                    IO.File.Delete(sFile)
                End If
            Next
        End If
    End Sub
    Public Function ExportSigned() As Boolean
        ' Requires a client with a non-empty token before anything is written; both checks throw
        ' instead of returning False.
        If ChannelClient Is Nothing Then Throw New InvalidOperationException(EmbeddedText.ReadString(6592))
        If ByteUtil.IsEmpty(ChannelClient.Token) Then Throw New InvalidOperationException(EmbeddedText.ReadString(6663))
        Dim oStream As New IO.MemoryStream
        If WriteXml(oStream) Then
            Dim aData() As Byte = oStream.ToArray
            ' The serialized bytes are checked in memory; nothing is written to disk here.
            Return CheckSignature(aData)
        End If
        Return False
    End Function
    Public Function VerifyBytes(ByVal _Data() As Byte) As Boolean
        Return CheckSignature(_Data)
    End Function
    ''' <summary>
    ''' Sends the data as Base64 together with the client's admin contact through
    ''' ChannelClient.SendRequest, then parses the reply as an integer and compares it with the byte
    ''' count. A match returns True and a mismatch throws, so this never returns False; a
    ''' non-numeric reply makes Integer.Parse throw, and a Nothing client fails when its members are
    ''' read.
    ''' </summary>
    Friend Function CheckSignature(ByVal _Data() As Byte) As Boolean
        Dim sB64 As String = Convert.ToBase64String(_Data)
        Dim aKeys() As String = New String() {EmbeddedText.ReadString(6762), EmbeddedText.ReadString(6781)}
        Dim aVals() As String = New String() {sB64, ChannelClient.AdminContact}
        Dim sHash As String = ChannelClient.SendRequest(EmbeddedText.ReadString(6814), aKeys, aVals)
        Dim iCheck As Integer = Integer.Parse(sHash)
        If iCheck <> _Data.Length Then Throw New Exception(String.Format(EmbeddedText.ReadString(6845), _Data.Length, iCheck))
        Return True
    End Function
End Class
End Namespace
