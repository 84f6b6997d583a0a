Namespace Licensing

    ''' <summary>Release of seats under another name (LicenseClient.SeatsInUse gives one back with Wait(1)).</summary>
    Partial Friend Class NamedSemaphore
        Friend Function Wait(ByVal count As Integer) As Integer
            Return Release(count)
        End Function
    End Class

    ''' <summary>A licence timer: when it started, and Stop to end it.</summary>
    Friend NotInheritable Class PeriodicTimer
        Private _timer As Threading.Timer
        Friend ReadOnly StartTime As DateTime = DateTime.Now

        Friend Sub [Stop]()
            If _timer IsNot Nothing Then
                _timer.Dispose()
                _timer = Nothing
            End If
        End Sub
    End Class

    ''' <summary>Result of one background registration check (LicenseClient.PollLoop).</summary>
    Friend NotInheritable Class ProbeEventArgs
        Inherits EventArgs
        Friend Result As Priority
        Friend LastException As Exception
        Friend FailedAt As DateTime
        Friend SucceededAt As DateTime
    End Class

    ''' <summary>A request about to be sent (LicenseClient.OnRequestSending).</summary>
    Friend NotInheritable Class WebRequestEventArgs
        Inherits EventArgs
        Private ReadOnly _request As HttpWebRequest

        Friend Sub New(ByVal request As HttpWebRequest)
            _request = request
        End Sub

        Public ReadOnly Property Request() As HttpWebRequest
            Get
                Return _request
            End Get
        End Property
    End Class

    ''' <summary>One entry of a SessionInfo: a name, when it began and ended, and its properties.</summary>
    Friend NotInheritable Class SessionEntry
        Friend Name As String
        Friend StartTime As DateTime
        Friend mEndTime As DateTime
        Friend UniqueId As String
        Private _properties As Hashtable

        Friend Sub New(ByVal name As String, ByVal startTime As DateTime, ByVal endTime As DateTime)
            Me.Name = name
            Me.StartTime = startTime
            mEndTime = endTime
        End Sub

        Friend ReadOnly Property Properties() As Hashtable
            Get
                If _properties Is Nothing Then _properties = New Hashtable()
                Return _properties
            End Get
        End Property

        Friend ReadOnly Property HasProperties() As Boolean
            Get
                Return _properties IsNot Nothing AndAlso _properties.Count > 0
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Passes reads and writes on to the stream it was given; closing the bridge (as the XML
    ''' writer does) flushes but leaves that stream open for its owner.
    ''' </summary>
    Friend NotInheritable Class StreamBridge
        Inherits Stream
        Private ReadOnly _inner As Stream

        Friend Sub New(ByVal inner As Stream)
            _inner = inner
        End Sub

        Public Overrides ReadOnly Property CanRead As Boolean
            Get
                Return _inner.CanRead
            End Get
        End Property
        Public Overrides ReadOnly Property CanSeek As Boolean
            Get
                Return _inner.CanSeek
            End Get
        End Property
        Public Overrides ReadOnly Property CanWrite As Boolean
            Get
                Return _inner.CanWrite
            End Get
        End Property
        Public Overrides ReadOnly Property Length As Long
            Get
                Return _inner.Length
            End Get
        End Property
        Public Overrides Property Position As Long
            Get
                Return _inner.Position
            End Get
            Set(value As Long)
                _inner.Position = value
            End Set
        End Property
        Public Overrides Sub Flush()
            _inner.Flush()
        End Sub
        Public Overrides Function Read(buffer() As Byte, offset As Integer, count As Integer) As Integer
            Return _inner.Read(buffer, offset, count)
        End Function
        Public Overrides Function Seek(offset As Long, origin As SeekOrigin) As Long
            Return _inner.Seek(offset, origin)
        End Function
        Public Overrides Sub SetLength(value As Long)
            _inner.SetLength(value)
        End Sub
        Public Overrides Sub Write(buffer() As Byte, offset As Integer, count As Integer)
            _inner.Write(buffer, offset, count)
        End Sub
        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then _inner.Flush()
            MyBase.Dispose(disposing)
        End Sub
    End Class

    ''' <summary>
    ''' A parsed XML element with its attributes as text and its child elements (SessionInfo.
    ''' ReadXml); 003's SettingsNode does the same for 003. Parse gives an unnamed root whose
    ''' RootElement is the document element.
    ''' </summary>
    Friend NotInheritable Class ElementNode
        Friend Name As String
        Private ReadOnly _children As New ArrayList()
        Private ReadOnly _attributes As New Hashtable()

        Friend ReadOnly Property Children() As ArrayList
            Get
                Return _children
            End Get
        End Property

        Friend ReadOnly Property HasChildren() As Boolean
            Get
                Return _children.Count > 0
            End Get
        End Property

        Friend ReadOnly Property RootElement() As ElementNode
            Get
                If _children.Count = 0 Then Return Nothing
                Return TryCast(_children(0), ElementNode)
            End Get
        End Property

        Friend Shared Function Parse(ByVal reader As XmlReader) As ElementNode
            Dim root As New ElementNode()
            Dim stack As New Stack(Of ElementNode)
            stack.Push(root)
            While reader.Read()
                Select Case reader.NodeType
                    Case XmlNodeType.Element
                        Dim node As New ElementNode()
                        node.Name = reader.Name
                        Dim isEmpty As Boolean = reader.IsEmptyElement
                        If reader.MoveToFirstAttribute() Then
                            Do
                                node._attributes(reader.LocalName) = reader.Value
                            Loop While reader.MoveToNextAttribute()
                        End If
                        stack.Peek()._children.Add(node)
                        If Not isEmpty Then stack.Push(node)
                    Case XmlNodeType.EndElement
                        stack.Pop()
                End Select
            End While
            Return root
        End Function

        ''' <summary>The attribute's text, or defaultValue when it is missing.</summary>
        Friend Function GetAttribute(ByVal name As String, ByVal defaultValue As String) As String
            Dim value As Object = _attributes(name)
            If value Is Nothing Then Return defaultValue
            Return CStr(value)
        End Function

        ''' <summary>The attribute as a tick count; missing or unreadable gives defaultValue.</summary>
        Friend Function GetAttribute(ByVal name As String, ByVal defaultValue As DateTime) As DateTime
            Try
                Dim text As String = GetAttribute(name, DirectCast(Nothing, String))
                If text IsNot Nothing Then Return New DateTime(Long.Parse(text, CultureInfo.InvariantCulture))
            Catch
            End Try
            Return defaultValue
        End Function

        Friend Function GetAttribute(ByVal name As String, ByVal defaultValue As Integer) As Integer
            Dim result As Integer
            Dim text As String = GetAttribute(name, DirectCast(Nothing, String))
            If text IsNot Nothing AndAlso Integer.TryParse(text, NumberStyles.Integer, CultureInfo.InvariantCulture, result) Then Return result
            Return defaultValue
        End Function

        Friend Function GetAttribute(ByVal name As String, ByVal defaultValue As Single) As Single
            Dim result As Single
            Dim text As String = GetAttribute(name, DirectCast(Nothing, String))
            If text IsNot Nothing AndAlso Single.TryParse(text, NumberStyles.Float, CultureInfo.InvariantCulture, result) Then Return result
            Return defaultValue
        End Function
    End Class

    ''' <summary>
    ''' The Licensing library's resource class; only its type is used (TypeHandleProvider). The
    ''' first commit holds no resources for it.
    ''' </summary>
    Friend NotInheritable Class Resources2
    End Class

    ''' <summary>
    ''' One limit shown on the activation dialog's notice column: its text over a bar of what is
    ''' left out of the total.
    ''' </summary>
    Friend NotInheritable Class ExpiryNotice
        Inherits UserControl

        Friend Sub New(ByVal text As String, ByVal remaining As Integer, ByVal total As Integer)
            Dim label As New Label()
            Dim bar As New ProgressBar()
            label.Text = text
            label.Dock = DockStyle.Top
            label.AutoSize = True
            bar.Dock = DockStyle.Top
            bar.Maximum = Math.Max(total, 0)
            bar.Value = Math.Max(0, Math.Min(remaining, bar.Maximum))
            Controls.Add(bar)
            Controls.Add(label)
            Height = 48
        End Sub
    End Class

End Namespace
