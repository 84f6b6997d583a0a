' Defines event argument classes that carry byte arrays to handlers, plus a Handled flag. The
' constructors store the caller's array references without copying them, so a handler sees the
' same buffers the raiser holds. The fields are Friend, so code in the assembly can read or write
' them directly without going through the properties.
Namespace Licensing

    ''' <summary>
    ''' Carries a request and response pair and an acceptance flag that the handler sets. Accepted
    ''' and Handled start False until a handler changes them.
    ''' </summary>
    Friend NotInheritable Class PayloadEventArgs
        Inherits EventArgs

        Friend Accepted As Boolean
        Friend _requestBytes As Byte()
        Friend _responseBytes As Byte()
        Friend _handledFlag As Boolean

        Friend Sub New(ByVal request As Byte(), ByVal response As Byte())
            _requestBytes = request
            _responseBytes = response
        End Sub

        Public Property IsAccepted() As Boolean
            Get
                Return Accepted
            End Get
            Set(ByVal value As Boolean)
                Accepted = value
            End Set
        End Property

        ''' <summary>
        ''' Request and Response have no setters, but the Friend fields behind them can still be
        ''' assigned from inside the assembly.
        ''' </summary>
        Public ReadOnly Property Request() As Byte()
            Get
                Return _requestBytes
            End Get
        End Property

        Public ReadOnly Property Response() As Byte()
            Get
                Return _responseBytes
            End Get
        End Property

        Public Property Handled() As Boolean
            Get
                Return _handledFlag
            End Get
            Set(ByVal value As Boolean)
                _handledFlag = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' A handler can replace Data through the setter, and the raiser then reads back whatever array
    ''' is there.
    ''' </summary>
    Friend NotInheritable Class DataChunkEventArgs
        Inherits EventArgs

        Friend _chunkBytes As Byte()
        Friend _handledFlag As Boolean

        Friend Sub New(ByVal data As Byte())
            _chunkBytes = data
        End Sub

        Public Property Data() As Byte()
            Get
                Return _chunkBytes
            End Get
            Set(ByVal value As Byte())
                _chunkBytes = value
            End Set
        End Property

        Public Property Handled() As Boolean
            Get
                Return _handledFlag
            End Get
            Set(ByVal value As Boolean)
                _handledFlag = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Has the same shape and behaviour as DataChunkEventArgs: a replaceable Data array and a
    ''' Handled flag.
    ''' </summary>
    Friend NotInheritable Class ByteChunkEventArgs
        Inherits EventArgs

        Friend _chunkBytes As Byte()
        Friend _handledFlag As Boolean

        Friend Sub New(ByVal data As Byte())
            _chunkBytes = data
        End Sub

        Public Property Data() As Byte()
            Get
                Return _chunkBytes
            End Get
            Set(ByVal value As Byte())
                _chunkBytes = value
            End Set
        End Property

        Public Property Handled() As Boolean
            Get
                Return _handledFlag
            End Get
            Set(ByVal value As Boolean)
                _handledFlag = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Unlike the other classes, it starts with no array: Buffer is Nothing until a handler or the
    ''' raiser assigns one.
    ''' </summary>
    Friend NotInheritable Class BufferEventArgs
        Inherits EventArgs

        Friend _bufferBytes As Byte()
        Friend _handledFlag As Boolean

        Public Sub New()
        End Sub

        Public Property Buffer() As Byte()
            Get
                Return _bufferBytes
            End Get
            Set(ByVal value As Byte())
                _bufferBytes = value
            End Set
        End Property

        Public Property Handled() As Boolean
            Get
                Return _handledFlag
            End Get
            Set(ByVal value As Boolean)
                _handledFlag = value
            End Set
        End Property
    End Class

End Namespace
