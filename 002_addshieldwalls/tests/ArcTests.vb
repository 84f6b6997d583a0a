''' <summary>Arc lengths across angle zero, as the outline walk and the point array check read them.</summary>
Public Class ArcTests
    ''' <summary>A quarter arc of radius 10 is about 15.71 long, whichever side of angle zero it starts on.</summary>
    <Fact>
    Public Sub ArcLength_QuarterArcAcrossAngleZero()
        Dim pt = Function(x As Double, y As Double, z As Double) New add_shield_walls.Point3D With {.x = x, .y = y, .z = z}
        ' Counterclockwise (radius -10) from -90 to 0 degrees, and clockwise (10) from 0 to -90.
        Assert.Equal(15.71, add_shield_walls.calculate_arc_length(pt(0, -10, 0), pt(0, 0, -10), pt(10, 0, 0)), 2)
        Assert.Equal(15.71, add_shield_walls.calculate_arc_length(pt(10, 0, 0), pt(0, 0, 10), pt(0, -10, 0)), 2)
        Assert.Equal(15.71, add_shield_walls.get_arc_length(0, -90, 10), 2)
    End Sub
End Class
