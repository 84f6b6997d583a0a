Imports Licensing.ResourceStrings
Imports System.Xml
Imports System.Reflection
Imports System.IO
Imports System.Text
Imports System.Globalization

Namespace Licensing

    ''' <summary>
    ''' Provides information about this execution and its host.
    ''' </summary>
    ''' <remarks>
    ''' This class reports fingerprinting data for system and application, as well as information about licensing (usage).
    ''' </remarks>
    Friend Class UsageStore

        Friend EntryList As ArrayList
        Friend PropertyTable As Hashtable
        Friend Identifier As String

        Private ReportingRunLevel As Integer
        Private ReportingApplicationNETVersion As Single
        Private ReportingSystemVersion As Single
        Friend ClientInstance As ActivationRecord

        Private DateFirstLaunch As DateTime = DateTime.MinValue
        Private DateThisLaunch As DateTime = DateTime.MinValue
        Private ReportingOSVersion As String = String.Empty
        Private ReportingUserName As String = String.Empty
        Friend Source As String = String.Empty
        Private ReportingSystemDetails As String = String.Empty
        Private ReportingApplicationName As String = String.Empty

        Public Sub New()
            ResetState()
        End Sub

        ''' <summary>
        ''' Marks an entry as begun but not yet ended. Open entries are matched by equality with
        ''' this value, so changing it leaves entries written before the change unmatched.
        ''' </summary>
        Friend Shared OpenEndTime As DateTime = New DateTime(2020, 1, 1)

        Public ReadOnly Property Entries As ArrayList
            Get
                Return EntryList
            End Get
        End Property

        Public ReadOnly Property Id As String
            Get
                Return Identifier
            End Get
        End Property

        Public Property UserName As String
            Get
                Return ReportingUserName
            End Get
            Set(ByVal value As String)
                ReportingUserName = value
            End Set
        End Property

        Public Property OsVersion As String
            Get
                Return ReportingOSVersion
            End Get
            Set(ByVal value As String)
                ReportingOSVersion = value
            End Set
        End Property

        Public Property FirstSeen As DateTime
            Get
                Return DateFirstLaunch
            End Get
            Set(ByVal value As DateTime)
                DateFirstLaunch = value
            End Set
        End Property

        Public Property LastSeen As DateTime
            Get
                Return DateThisLaunch
            End Get
            Set(ByVal value As DateTime)
                DateThisLaunch = value
            End Set
        End Property

        Public Property ColorDepth As Integer
            Get
                Return ReportingRunLevel
            End Get
            Set(ByVal value As Integer)
                ReportingRunLevel = value
            End Set
        End Property

        Public Property ScreenSize As String
            Get
                Return ReportingSystemDetails
            End Get
            Set(ByVal value As String)
                ReportingSystemDetails = value
            End Set
        End Property

        Public Property AssemblyName As String
            Get
                Return ReportingApplicationName
            End Get
            Set(ByVal value As String)
                ReportingApplicationName = value
            End Set
        End Property

        Public Property AssemblyVersion As Single
            Get
                Return ReportingApplicationNETVersion
            End Get
            Set(ByVal value As Single)
                ReportingApplicationNETVersion = value
            End Set
        End Property

        Public Property RuntimeVersion As Single
            Get
                Return ReportingSystemVersion
            End Get
            Set(ByVal value As Single)
                ReportingSystemVersion = value
            End Set
        End Property

        ''' <summary>
        ''' Captures the current host and application values. Later assignments from Load replace
        ''' them.
        ''' </summary>
        Private Sub ResetState()
            EntryList = New ArrayList
            PropertyTable = New Hashtable

            ReportingOSVersion = Environment.OSVersion.ToString
            ReportingUserName = Environment.UserName
            Dim sUserBytes As Byte()
            ' The user name is kept only as a Base64 hash. If hashing yields nothing, the plain
            ' name stays.
            sUserBytes = CryptoHelper.ComputeHashFromString(ReportingUserName, &H8003UI)
            If Not sUserBytes Is Nothing Then
                If sUserBytes.Length > 0 Then
                    ReportingUserName = System.Convert.ToBase64String(sUserBytes)
                End If
            End If

            ' If the display cannot be queried, ColorDepth stays 0 and ScreenSize stays empty.
            Try
                Me.ReportingRunLevel = CInt(DisplayInfo.GetColorDepth())
                Dim b As System.Drawing.Rectangle = Screen.PrimaryScreen.Bounds
                ' Stored as width, a separator and height in one string.
                ReportingSystemDetails = b.Width.ToString & DecodeString(25458) & b.Height.ToString
            Catch
            End Try

            ReportingSystemVersion = CalcVersion(Environment.Version)
            Try
                ' GetEntryAssembly can return Nothing, and the exception is caught here. The name
                ' then stays empty and the version stays 0.
                Dim mas As Assembly = Assembly.GetEntryAssembly
                Dim an As System.Reflection.AssemblyName = mas.GetName()
                ReportingApplicationName = an.Name
                ReportingApplicationNETVersion = CalcVersion(an.Version)
            Catch
            End Try

        End Sub

        ''' <summary>
        ''' Folds a version into one number: Major plus Minor divided by 10 when Minor is at most
        ''' 10, else divided by 100. For example 4.8 gives 4.8 and 4.30 gives 4.3.
        ''' </summary>
        Private Function CalcVersion(ByVal v As Version) As Single
            Dim single1 As Single = v.Major
            If v.Minor <= 10 Then
                single1 += v.Minor / 10.0F
            Else
                single1 += v.Minor / 100.0F
            End If

            Return single1
        End Function

        Public ReadOnly Property Properties As IDictionary
            Get
                Return PropertyTable
            End Get
        End Property

        ''' <summary>
        ''' Returns False on any failure, and the stream may already hold part of the output. Times
        ''' are written as ticks and numbers in invariant culture so that Load reads them back the
        ''' same on any locale.
        ''' </summary>
        Public Function WriteTo(ByVal outStream As Stream) As Boolean

            Try
                ' Stamps FirstSeen once and LastSeen on every write before the attributes are
                ' emitted.
                Me.PrepareReport()

                Dim crypt As New WrappedStream(outStream)

                Dim xwout As New XmlTextWriter(crypt, New UTF8Encoding(False))

                xwout.WriteStartElement(DecodeString(25465))
                xwout.WriteAttributeString(DecodeString(25488), Me.ReportingUserName)
                xwout.WriteAttributeString(DecodeString(25501), Me.Source)
                xwout.WriteAttributeString(DecodeString(25540), Me.ReportingOSVersion)
                xwout.WriteAttributeString(DecodeString(25545), Me.DateFirstLaunch.Ticks.ToString(CultureInfo.InvariantCulture.NumberFormat))
                xwout.WriteAttributeString(DecodeString(25564), Me.DateThisLaunch.Ticks.ToString(CultureInfo.InvariantCulture.NumberFormat))
                xwout.WriteAttributeString(DecodeString(25579), Me.ReportingRunLevel.ToString(CultureInfo.InvariantCulture.NumberFormat))
                xwout.WriteAttributeString(DecodeString(25604), Me.ReportingSystemDetails)
                xwout.WriteAttributeString(DecodeString(25637), Me.ReportingApplicationName)
                xwout.WriteAttributeString(DecodeString(25652), Me.ReportingApplicationNETVersion.ToString(CultureInfo.InvariantCulture.NumberFormat))
                xwout.WriteAttributeString(DecodeString(25673), Me.ReportingSystemVersion.ToString(CultureInfo.InvariantCulture.NumberFormat))

                For Each de As DictionaryEntry In Me.PropertyTable
                    xwout.WriteStartElement(DecodeString(25694))
                    xwout.WriteAttributeString(DecodeString(15133), TryCast(de.Key, String))
                    ' A property with no value is written with a fixed placeholder string instead
                    ' of an empty attribute.
                    xwout.WriteAttributeString(DecodeString(25703), If(de.Value IsNot Nothing, de.Value.ToString(), DecodeString(25714)))
                    xwout.WriteEndElement()
                Next

                For Each rit As UsageEntry In EntryList
                    xwout.WriteStartElement(DecodeString(25727))
                    xwout.WriteAttributeString(DecodeString(15133), rit.ReportType)
                    xwout.WriteAttributeString(DecodeString(25545), rit.ReportingTimeFirst.Ticks.ToString(CultureInfo.InvariantCulture.NumberFormat))
                    xwout.WriteAttributeString(DecodeString(25564), rit.ReportingTimeLast.Ticks.ToString(CultureInfo.InvariantCulture.NumberFormat))
                    If rit.HasDetails Then
                        For Each xds As DictionaryEntry In rit.Details
                            Dim avalue As String = If(xds.Value Is Nothing, Nothing, xds.Value.ToString)
                            xwout.WriteStartElement(DecodeString(25694))
                            xwout.WriteAttributeString(DecodeString(15133), xds.Key.ToString)
                            ' Detail values that are Nothing are left out, which Load reads back
                            ' as Nothing.
                            If avalue IsNot Nothing Then
                                xwout.WriteAttributeString(DecodeString(25703), avalue)
                            End If
                            xwout.WriteEndElement()
                        Next
                    End If
                    xwout.WriteEndElement()
                Next

                xwout.WriteEndElement()
                xwout.Flush()
                xwout.Close()
                Return True
            Catch
            End Try

            Return False
        End Function

        ''' <summary>
        ''' Returns Nothing on any read or parse failure. The constructor first captures the current
        ''' machine values and empty lists, and stored attributes then overwrite them.
        ''' </summary>
        Friend Shared Function Load(ByVal inStream As Stream) As UsageStore
            Try
                Dim newReport As New UsageStore
                Dim crypt As New WrappedStream(inStream)
                Dim reader As XmlReader = New XmlTextReader(crypt) With {.DtdProcessing = DtdProcessing.Prohibit}
                Dim n As SettingsNode = SettingsNode.FromXml(reader)
                Dim nParent As SettingsNode = n.FirstChild

                ' The identifier is new on every load and is never written, so it does not survive
                ' a save and reload.
                newReport.Identifier = Guid.NewGuid.ToString(DecodeString(25742))

                newReport.ReportingUserName = nParent.GetValue(DecodeString(25488), String.Empty)
                newReport.Source = nParent.GetValue(DecodeString(25501), String.Empty)
                newReport.ReportingOSVersion = nParent.GetValue(DecodeString(25540), String.Empty)
                newReport.DateFirstLaunch = nParent.GetValue(DecodeString(25545), DateTime.MinValue)
                ' A missing LastSeen loads as DateTime.MaxValue, and a missing RuntimeVersion
                ' loads as 2.0.
                newReport.DateThisLaunch = nParent.GetValue(DecodeString(25564), DateTime.MaxValue)
                newReport.ReportingRunLevel = nParent.GetValue(DecodeString(25579), 0)
                newReport.ReportingSystemDetails = nParent.GetValue(DecodeString(25604), String.Empty)
                newReport.ReportingApplicationName = nParent.GetValue(DecodeString(25637), String.Empty)
                newReport.ReportingApplicationNETVersion = nParent.GetValue(DecodeString(25652), 0.0F)
                newReport.ReportingSystemVersion = nParent.GetValue(DecodeString(25673), 2.0F)

                For Each nSub As SettingsNode In nParent.ChildList

                    If nSub.Name = DecodeString(25727) Then
                        Dim aID As String = nSub.GetValue(DecodeString(15133), String.Empty)
                        ' Event times that are absent fall back to the time of loading.
                        Dim atime1 As DateTime = nSub.GetValue(DecodeString(25545), DateTime.UtcNow)
                        Dim atime2 As DateTime = nSub.GetValue(DecodeString(25564), DateTime.UtcNow)
                        Dim rit As New UsageEntry(aID, atime1, atime2)
                        rit.ReportObjectID = Guid.NewGuid.ToString(DecodeString(25742))
                        If nSub.HasChildren Then
                            For Each dc As SettingsNode In nSub.ChildList
                                Dim avar As String = dc.GetValue(DecodeString(15133), DirectCast(Nothing, String))
                                ' Detail nodes without a key are skipped, and a missing value is
                                ' stored as Nothing.
                                If avar IsNot Nothing Then
                                    Dim avalue As String = dc.GetValue(DecodeString(25703), DirectCast(Nothing, String))
                                    rit.Details(avar) = avalue
                                End If
                            Next
                        End If
                        Dim nc As Integer = newReport.EntryList.Add(rit)
                    ElseIf nSub.Name = DecodeString(25694) Then
                        Dim sid As String = nSub.GetValue(DecodeString(15133), String.Empty)
                        Dim avalue As String = nSub.GetValue(DecodeString(25703), String.Empty)
                        If sid IsNot Nothing Then
                            newReport.PropertyTable(sid) = avalue
                        End If
                    End If
                Next

                Return newReport

            Catch
            End Try
            Return Nothing

        End Function

        Private Sub PrepareReport()
            If Me.DateFirstLaunch = DateTime.MinValue Then
                Me.DateFirstLaunch = DateTime.UtcNow
            End If
            Me.DateThisLaunch = DateTime.UtcNow
        End Sub

        Public Function StartEvent(ByVal signature As String) As UsageEntry
            Return Me.FindOrCreateEntry(signature, ResultCode.Success)
        End Function

        Public Function BeginEvent(ByVal signature As String) As UsageEntry
            Return Me.FindOrCreateEntry(signature, ResultCode.Warning)
        End Function

        Public Function EndEvent(ByVal signature As String) As UsageEntry
            Return Me.FindOrCreateEntry(signature, ResultCode.Failure)
        End Function

        ''' <summary>
        ''' Success adds a closed entry whose first and last times are both now. Warning adds an
        ''' open entry whose last time is OpenEndTime. Any other mode closes the newest open entry
        ''' with the same signature by setting its last time to now, and returns Nothing when there
        ''' is no such entry.
        ''' </summary>
        Friend Function FindOrCreateEntry(ByVal signature As String, ByVal appendMode As ResultCode) As UsageEntry

            Dim result As UsageEntry = Nothing

            ' Runs first so FirstSeen and LastSeen are stamped whenever an event is recorded.
            PrepareReport()

            Dim nowTime As DateTime = DateTime.UtcNow

            If appendMode = ResultCode.Success Then
                result = New UsageEntry(signature, nowTime, nowTime)
                Dim nc As Integer = Me.EntryList.Add(result)
            ElseIf appendMode = ResultCode.Warning Then
                result = New UsageEntry(signature, nowTime, OpenEndTime)
                Dim nc As Integer = Me.EntryList.Add(result)
            Else
                Dim i As Integer
                ' Searches from the end so that repeated begins of one signature are closed newest
                ' first.
                For i = EntryList.Count - 1 To 0 Step -1

                    Dim crit As UsageEntry = TryCast(EntryList.Item(i), UsageEntry)

                    If crit.ReportingTimeLast = OpenEndTime AndAlso crit.ReportType = signature Then
                        crit.ReportingTimeLast = nowTime
                        result = crit
                        Exit For
                    End If

                Next
            End If
            Return result

        End Function

        ''' <summary>
        ''' Setting a client also sets Source to its creation file time, and clearing it empties
        ''' Source.
        ''' </summary>
        Public Property Client As ActivationRecord
            Get
                Return ClientInstance
            End Get
            Set(ByVal value As ActivationRecord)
                ClientInstance = value
                If ClientInstance IsNot Nothing Then
                    Me.Source = ClientInstance.CreatedFileTime.ToString
                Else
                    Me.Source = String.Empty
                End If
            End Set
        End Property

        Public Function VerifyFile(ByVal CrashFilePath As String) As Boolean
            ' Throws when the file cannot be opened. The stream is disposed even when the check
            ' throws.
            Dim fs As FileStream = File.OpenRead(CrashFilePath)
            Try
                Return VerifyStream(fs)
            Finally
                If fs IsNot Nothing Then
                    Call fs.Dispose()
                End If
            End Try
        End Function

        Public Function VerifyStream(ByVal inStream As Stream) As Boolean

            ' The buffer holds the whole stream length and one Read must fill it. A stream that is
            ' not at its start, or that returns fewer bytes, gives False. An empty stream sends
            ' zero bytes for checking.
            Dim buffer(inStream.Length - 1) As Byte
            If inStream.Read(buffer, 0, buffer.Length) = buffer.Length Then
                Return Me.VerifyChecksum(buffer)
            Else
                Return False
            End If

        End Function

        ''' <summary>
        ''' Integrated and Checked are reset first and updated per file, so after an exception from
        ''' a check the caller still sees the counts reached so far. Only files that pass the check
        ''' are deleted. A missing directory leaves both counts at zero.
        ''' </summary>
        Public Sub PurgeFiles(ByVal CrashPath As String, ByVal CrashSelect As String, ByRef Integrated As Integer, ByRef Checked As Integer)
            Integrated = 0
            Checked = 0
            If Not Directory.Exists(CrashPath) Then
                Exit Sub
            End If
            Dim fn As String() = Directory.GetFiles(CrashPath, DecodeString(2685) & CrashSelect)
            Dim fp As String
            For Each fp In fn
                Checked = Checked + 1
                If VerifyFile(fp) Then
                    Integrated = Integrated + 1
                    IO.File.Delete(fp)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Throws when Client or its LicenseKey2 is missing. Otherwise it serializes the current
        ''' record into memory and checks those bytes. Writing also restamps FirstSeen and LastSeen.
        ''' </summary>
        Public Function Validate() As Boolean

            If Me.ClientInstance Is Nothing Then
                Throw New InvalidOperationException(DecodeString(25745))
            End If

            If TextUtilities.IsNullOrEmpty(Me.ClientInstance.LicenseKey2) Then
                Throw New InvalidOperationException(DecodeString(25816))
            End If

            Dim aMemoryStream As New MemoryStream

            If WriteTo(aMemoryStream) Then
                Dim fullstream As Byte() = aMemoryStream.ToArray
                Return Me.VerifyChecksum(fullstream)
            End If
            Return False
        End Function

        Public Function VerifyBytes(ByVal crashdata As Byte()) As Boolean
            Return Me.VerifyChecksum(crashdata)
        End Function

        ''' <summary>
        ''' Sends the Base64 of the bytes and the client host to the server. The reply must parse as
        ''' an integer equal to the byte count, so this returns True or throws and never returns
        ''' False. It needs Client to be set.
        ''' </summary>
        Friend Function VerifyChecksum(ByVal crashdata As Byte()) As Boolean
            Dim crashmd As String = Convert.ToBase64String(crashdata)

            Dim rpr As String() = New String(1) {}
            rpr(0) = DecodeString(25915)
            rpr(1) = DecodeString(25934)

            Dim parametersvalues As String() = New String(1) {}
            parametersvalues(0) = crashmd
            parametersvalues(1) = Me.ClientInstance.Host

            Dim agor As String = Me.ClientInstance.SendRequest(DecodeString(25967), rpr, parametersvalues)

            ' A non-numeric reply throws here.
            Dim resi As Integer = Integer.Parse(agor)
            If resi <> crashdata.Length Then
                Throw New System.Exception(String.Format(DecodeString(25998), crashdata.Length, resi))
            End If
            Return True
        End Function

    End Class

End Namespace
