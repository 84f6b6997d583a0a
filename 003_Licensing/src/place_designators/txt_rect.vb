Namespace place_designators
    ''' <summary>
    ''' Plain value holder. No property is computed from another.
    ''' </summary>
    Public Class txt_rect
        ''' <summary>
        ''' X alone is stored as Integer, so it loses any fraction.
        ''' </summary>
        Private _x As Integer
        Private _y As Double
        Private _centerX As Double
        Private _centerY As Double
        Private _offset As Double
        Private _ratio As Double
        Private _height As Double

        Public Sub New()
        End Sub

        Public Property CenterX As Double
            Get
                Return _centerX
            End Get
            Set(value As Double)
                _centerX = value
            End Set
        End Property

        Public Property CenterY As Double
            Get
                Return _centerY
            End Get
            Set(value As Double)
                _centerY = value
            End Set
        End Property

        Public Property X As Double
            Get
                Return _x
            End Get
            Set(value As Double)
                ' CInt rounds half to even, so 2.5 becomes 2 and 3.5 becomes 4.
                _x = CInt(value)
            End Set
        End Property

        Public Property Y As Double
            Get
                Return _y
            End Get
            Set(value As Double)
                _y = value
            End Set
        End Property

        Public Property Offset As Double
            Get
                Return _offset
            End Get
            Set(value As Double)
                _offset = value
            End Set
        End Property

        Public Property ratio As Double
            Get
                Return _ratio
            End Get
            Set(value As Double)
                _ratio = value
            End Set
        End Property

        Public Property Height As Double
            Get
                Return _height
            End Get
            Set(value As Double)
                _height = value
            End Set
        End Property

        ''' <summary>
        ''' Swaps X and Y and rounds the old Y into X. For example, X=3, Y=2.6 becomes X=3, Y=3, so
        ''' two calls restore the values only when Y was whole.
        ''' </summary>
        Public Sub Rotate90()
            Dim temp As Double = _x
            _x = CInt(_y)
            _y = temp
        End Sub
    End Class
End Namespace
