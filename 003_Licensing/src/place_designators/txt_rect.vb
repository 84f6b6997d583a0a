Namespace place_designators
    ''' <summary>
    ''' Plain value holder. No property is computed from another.
    ''' </summary>
    Public Class txt_rect
        ''' <summary>
        ''' X is stored as Double, like the other values.
        ''' </summary>
        Private _x As Double
        Private _y As Double
        ''' <summary>
        ''' Center fields do not follow X, Y or Height, so moving X leaves CenterX at its old value
        ''' unless the caller sets it too.
        ''' </summary>
        Private _centerX As Double
        Private _centerY As Double
        Private _offset As Double
        Private _ratio As Double
        Private _height As Double

        ''' <summary>
        ''' Every field starts at zero, so a new instance reports all seven properties as 0.0 until
        ''' they are set.
        ''' </summary>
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
                _x = value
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

        ''' <summary>
        ''' Visual Basic names are case-insensitive, so callers may write Ratio or ratio for this
        ''' same member.
        ''' </summary>
        Public Property ratio As Double
            Get
                Return _ratio
            End Get
            Set(value As Double)
                _ratio = value
            End Set
        End Property

        ''' <summary>
        ''' Rotate90 leaves Height and both center values unchanged, so they keep their earlier
        ''' values after X and Y trade places.
        ''' </summary>
        Public Property Height As Double
            Get
                Return _height
            End Get
            Set(value As Double)
                _height = value
            End Set
        End Property

        ''' <summary>
        ''' Swaps X and Y.
        ''' </summary>
        Public Sub Rotate90()
            ' temp keeps the old X because the next line overwrites _x; without it both fields
            ' would end with Y's value. Example: X=3, Y=5 becomes X=5, Y=3, and a second call
            ' restores the original.
            Dim temp As Double = _x
            _x = _y
            _y = temp
        End Sub
    End Class
End Namespace
