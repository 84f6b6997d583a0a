' Plain value holders for coordinates. Point2D takes x and y in its constructor, while Point3D
' starts at zero and adds a third value. In Point3D the r and curve properties read and write the
' same field, so a value set through one is seen through the other.
Namespace RF_and_Power_Pin_Exit
Public Class Point2D
    ''' <summary>
    ''' Stores both coordinates as given; the properties can replace them later.
    ''' </summary>
    Public Sub New(ByVal x As Double, ByVal y As Double)
        _x = x
        _y = y
    End Sub
    Private _x As Double
    Public Property x() As Double
        Get
            Return _x
        End Get
        Set(value As Double)
            _x = value
        End Set
    End Property
    Private _y As Double
    Public Property y() As Double
        Get
            Return _y
        End Get
        Set(value As Double)
            _y = value
        End Set
    End Property
End Class
Public Class Point3D
    Private _x As Double
    Private _y As Double
    Private _r As Double
    ''' <summary>
    ''' Leaves x, y and r at 0 until the properties are set.
    ''' </summary>
    Public Sub New()
    End Sub
    Public Property x() As Double
        Get
            Return _x
        End Get
        Set(value As Double)
            _x = value
        End Set
    End Property
    Public Property y() As Double
        Get
            Return _y
        End Get
        Set(value As Double)
            _y = value
        End Set
    End Property
    Public Property r() As Double
        Get
            Return _r
        End Get
        Set(value As Double)
            _r = value
        End Set
    End Property
    ''' <summary>
    ''' The third value under the name the exit outline code gives it: the arc value of the
    ''' corner (0 for a plain corner), kept in r.
    ''' </summary>
    Public Property curve() As Double
        Get
            Return _r
        End Get
        Set(value As Double)
            _r = value
        End Set
    End Property
End Class
End Namespace
