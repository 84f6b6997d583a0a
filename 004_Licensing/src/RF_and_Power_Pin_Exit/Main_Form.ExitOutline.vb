' Builds a new array of outline points from an existing point array and a size r, placing the new
' shape beyond the input's largest x. get_new_ptary first finds the input's bounding box, then
' works out a horizontal offset from the form's mode, set_angle and set_distance fields. It then
' fills one of two fixed point patterns, chosen by whether the input is taller than a multiple of
' r. PcbHelpers.IsLoaded decides whether each pattern gets a freshly sized array. Every index,
' array bound and multiplier comes from EmbeddedValues at a fixed offset.
Imports Licensing

Namespace RF_and_Power_Pin_Exit
Partial Public Class Main_Form
    Inherits Form

    ''' <summary>
    ''' Both the parameter and the result are untyped Object, so element access and comparisons on
    ''' ptary are late-bound. ptary is treated as two-dimensional, with its second dimension running
    ''' over points. The caller receives whichever array the chosen branch fills.
    ''' </summary>
    Function get_new_ptary(ByVal ptary As Object, ByVal r As Double)
        ' This first allocation is kept only by the short, not-loaded branch, which writes into it
        ' without resizing. The other three branches replace it with a new array of their own
        ' size.
        Dim new_ptary(,) As Object = New Object(EmbeddedValues.ReadInt32(2240), EmbeddedValues.ReadInt32(2244)) {}
        Dim scale As Double
        Dim ix_in As Double
        Dim ix_out As Double
        ' The four extremes start from embedded seed values, not from the first point. An input
        ' point moves an extreme only if it lies beyond the seed. If every point sits inside the
        ' seeded box, or the loop runs zero times, the seeds themselves are returned as the
        ' bounds.
        Dim x_min As Double = EmbeddedValues.ReadDouble(2248)
        Dim x_max As Double = EmbeddedValues.ReadDouble(2264)
        Dim y_min As Double = EmbeddedValues.ReadDouble(2256)
        Dim y_max As Double = EmbeddedValues.ReadDouble(2272)
        ' Walks the point index from an embedded start up to the upper bound of the dimension
        ' named by another embedded value. The step is also embedded, so the loop may visit only
        ' some of the points.
        For point = EmbeddedValues.ReadInt32(2284) To UBound(ptary, EmbeddedValues.ReadInt32(2280)) Step EmbeddedValues.ReadInt32(2432)
            ' Each test reads one row of the current point and compares it against the running
            ' extreme. The matching assignment then copies that same row into the extreme.
            If ptary(EmbeddedValues.ReadInt32(2296), point) < x_min Then
                x_min = ptary(EmbeddedValues.ReadInt32(2316), point)
            End If
            If ptary(EmbeddedValues.ReadInt32(2332), point) > x_max Then
                x_max = ptary(EmbeddedValues.ReadInt32(2352), point)
            End If
            If ptary(EmbeddedValues.ReadInt32(2368), point) < y_min Then
                y_min = ptary(EmbeddedValues.ReadInt32(2388), point)
            End If
            If ptary(EmbeddedValues.ReadInt32(2404), point) > y_max Then
                y_max = ptary(EmbeddedValues.ReadInt32(2424), point)
            End If
        Next
        ' This scales a local copy, so the field keeps its value between calls.
        Dim cut_extension As Double = r * EmbeddedValues.ReadDouble(2436) * extension
        ' width is not read again; the code works out scale directly from x_max - x_min.
        Dim width As Double = x_max - x_min
        Dim height As Double = y_max - y_min
        ' scale sets the negative x used for the leftmost points in every pattern, as -(scale *
        ' constant). A wider input therefore reaches further to the left.
        scale = (x_max - x_min) / EmbeddedValues.ReadDouble(2444)
        ix_in = (y_max - y_min) / EmbeddedValues.ReadDouble(2452)
        ' ix_out is the vertical gap left between a multiple of r and the input's height. For
        ' example, if the multiple of r gives 6, the height is 2, and the divisor is 2, then
        ' ix_out is 2.
        ix_out = (EmbeddedValues.ReadDouble(2460) * r - height) / EmbeddedValues.ReadDouble(2468)
        Dim isx As Double
        ' If mode matches neither embedded value, isx keeps its Double default of 0. In that case
        ' ix_new equals x_max.
        If mode = EmbeddedValues.ReadInt32(2476) Then 'angle mode
            Dim tan As Double = Math.Tan(DegreesToRadians(set_angle))
            ' The gap is turned into a horizontal run by dividing by the tangent of set_angle. For
            ' example, with ix_out 2 and set_angle 45, the tangent is 1, so isx is 2. With x_max
            ' 10, ix_new then becomes 12. An angle whose tangent is 0 makes this Double division
            ' give an infinite or NaN result instead of raising an error.
            isx = ix_out / tan
        ElseIf mode = EmbeddedValues.ReadInt32(2480) Then 'distance mode
            isx = set_distance
        End If
        ' ix_new is the x where the shape steps out to the band at ±r in the short-shape branch.
        Dim ix_new As Double = x_max + isx
        ' The tall branch builds its shape only from r, x_max and scale, so isx, ix_new and
        ' cut_extension have no effect there. The angle and distance settings therefore matter
        ' only when the height is at most this multiple of r.
        If height > EmbeddedValues.ReadDouble(2484) * r Then
            ' The loaded and not-loaded versions of each pattern use the same coordinate
            ' expressions. They differ in how the array is sized and in the embedded indices and
            ' integer entries.
            If PcbHelpers.IsLoaded Then
                new_ptary = New Object(EmbeddedValues.ReadInt32(2492), EmbeddedValues.ReadInt32(2496)) {}
                ' Each point is written as a group of three entries: two computed coordinates and
                ' an integer read from the embedded values. In this branch the points pair x
                ' values (the scaled left edge or offsets of x_max by multiples of r) with heights
                ' of +r or -r.
                new_ptary(EmbeddedValues.ReadInt32(2500), EmbeddedValues.ReadInt32(2504)) = -(scale * EmbeddedValues.ReadDouble(2508))
                new_ptary(EmbeddedValues.ReadInt32(2516), EmbeddedValues.ReadInt32(2520)) = r
                new_ptary(EmbeddedValues.ReadInt32(2524), EmbeddedValues.ReadInt32(2528)) = EmbeddedValues.ReadInt32(2532)
                new_ptary(EmbeddedValues.ReadInt32(2536), EmbeddedValues.ReadInt32(2540)) = x_max + r * EmbeddedValues.ReadDouble(2544)
                new_ptary(EmbeddedValues.ReadInt32(2552), EmbeddedValues.ReadInt32(2556)) = r
                new_ptary(EmbeddedValues.ReadInt32(2560), EmbeddedValues.ReadInt32(2564)) = EmbeddedValues.ReadInt32(2568)
                new_ptary(EmbeddedValues.ReadInt32(2572), EmbeddedValues.ReadInt32(2576)) = x_max + r * EmbeddedValues.ReadDouble(2580)
                new_ptary(EmbeddedValues.ReadInt32(2588), EmbeddedValues.ReadInt32(2592)) = EmbeddedValues.ReadInt32(2596)
                new_ptary(EmbeddedValues.ReadInt32(2600), EmbeddedValues.ReadInt32(2604)) = r
                new_ptary(EmbeddedValues.ReadInt32(2608), EmbeddedValues.ReadInt32(2612)) = x_max + r * EmbeddedValues.ReadDouble(2616)
                new_ptary(EmbeddedValues.ReadInt32(2624), EmbeddedValues.ReadInt32(2628)) = -r
                new_ptary(EmbeddedValues.ReadInt32(2632), EmbeddedValues.ReadInt32(2636)) = EmbeddedValues.ReadInt32(2640)
                new_ptary(EmbeddedValues.ReadInt32(2644), EmbeddedValues.ReadInt32(2648)) = -(scale * EmbeddedValues.ReadDouble(2652))
                new_ptary(EmbeddedValues.ReadInt32(2660), EmbeddedValues.ReadInt32(2664)) = -r
                new_ptary(EmbeddedValues.ReadInt32(2668), EmbeddedValues.ReadInt32(2672)) = EmbeddedValues.ReadInt32(2676)
                new_ptary(EmbeddedValues.ReadInt32(2680), EmbeddedValues.ReadInt32(2684)) = -(scale * EmbeddedValues.ReadDouble(2688))
                new_ptary(EmbeddedValues.ReadInt32(2696), EmbeddedValues.ReadInt32(2700)) = r
                new_ptary(EmbeddedValues.ReadInt32(2704), EmbeddedValues.ReadInt32(2708)) = EmbeddedValues.ReadInt32(2712)
            Else
                ' This branch mirrors the loaded one with its own array bounds. It writes one
                ' fewer group of entries than the loaded branch above.
                new_ptary = New Object(EmbeddedValues.ReadInt32(2716), EmbeddedValues.ReadInt32(2720)) {}
                new_ptary(EmbeddedValues.ReadInt32(2724), EmbeddedValues.ReadInt32(2728)) = -(scale * EmbeddedValues.ReadDouble(2732))
                new_ptary(EmbeddedValues.ReadInt32(2740), EmbeddedValues.ReadInt32(2744)) = r
                new_ptary(EmbeddedValues.ReadInt32(2748), EmbeddedValues.ReadInt32(2752)) = EmbeddedValues.ReadInt32(2756)
                new_ptary(EmbeddedValues.ReadInt32(2760), EmbeddedValues.ReadInt32(2764)) = x_max + r * EmbeddedValues.ReadDouble(2768)
                new_ptary(EmbeddedValues.ReadInt32(2776), EmbeddedValues.ReadInt32(2780)) = r
                new_ptary(EmbeddedValues.ReadInt32(2784), EmbeddedValues.ReadInt32(2788)) = EmbeddedValues.ReadInt32(2792)
                new_ptary(EmbeddedValues.ReadInt32(2796), EmbeddedValues.ReadInt32(2800)) = x_max + r * EmbeddedValues.ReadDouble(2804)
                new_ptary(EmbeddedValues.ReadInt32(2812), EmbeddedValues.ReadInt32(2816)) = -r
                new_ptary(EmbeddedValues.ReadInt32(2820), EmbeddedValues.ReadInt32(2824)) = EmbeddedValues.ReadInt32(2828)
                new_ptary(EmbeddedValues.ReadInt32(2832), EmbeddedValues.ReadInt32(2836)) = -(scale * EmbeddedValues.ReadDouble(2840))
                new_ptary(EmbeddedValues.ReadInt32(2848), EmbeddedValues.ReadInt32(2852)) = -r
                new_ptary(EmbeddedValues.ReadInt32(2856), EmbeddedValues.ReadInt32(2860)) = EmbeddedValues.ReadInt32(2864)
                new_ptary(EmbeddedValues.ReadInt32(2868), EmbeddedValues.ReadInt32(2872)) = -(scale * EmbeddedValues.ReadDouble(2876))
                new_ptary(EmbeddedValues.ReadInt32(2884), EmbeddedValues.ReadInt32(2888)) = r
                new_ptary(EmbeddedValues.ReadInt32(2892), EmbeddedValues.ReadInt32(2896)) = EmbeddedValues.ReadInt32(2900)
            End If
            Return new_ptary
        Else
            ' In the short case the outline follows the input's own top and bottom. It runs from
            ' the left edge at y_max to x_max, out through ix_new to the band at ±r, and reaches
            ' x_max + isx + cut_extension. It then comes back through ix_new and x_max at y_min to
            ' the left edge.
            If PcbHelpers.IsLoaded Then
                new_ptary = New Object(EmbeddedValues.ReadInt32(2904), EmbeddedValues.ReadInt32(2908)) {}
                new_ptary(EmbeddedValues.ReadInt32(2912), EmbeddedValues.ReadInt32(2916)) = -(scale * EmbeddedValues.ReadDouble(2920))
                new_ptary(EmbeddedValues.ReadInt32(2928), EmbeddedValues.ReadInt32(2932)) = y_max
                new_ptary(EmbeddedValues.ReadInt32(2936), EmbeddedValues.ReadInt32(2940)) = EmbeddedValues.ReadInt32(2944)
                new_ptary(EmbeddedValues.ReadInt32(2948), EmbeddedValues.ReadInt32(2952)) = x_max
                new_ptary(EmbeddedValues.ReadInt32(2956), EmbeddedValues.ReadInt32(2960)) = y_max
                new_ptary(EmbeddedValues.ReadInt32(2964), EmbeddedValues.ReadInt32(2968)) = EmbeddedValues.ReadInt32(2972)
                new_ptary(EmbeddedValues.ReadInt32(2976), EmbeddedValues.ReadInt32(2980)) = ix_new
                new_ptary(EmbeddedValues.ReadInt32(2984), EmbeddedValues.ReadInt32(2988)) = r
                new_ptary(EmbeddedValues.ReadInt32(2992), EmbeddedValues.ReadInt32(2996)) = EmbeddedValues.ReadInt32(3000)
                ' The outermost x adds cut_extension to ix_new. For example, with x_max 10, isx 2
                ' and cut_extension 1, this column sits at 13.
                new_ptary(EmbeddedValues.ReadInt32(3004), EmbeddedValues.ReadInt32(3008)) = x_max + isx + cut_extension
                new_ptary(EmbeddedValues.ReadInt32(3012), EmbeddedValues.ReadInt32(3016)) = r
                new_ptary(EmbeddedValues.ReadInt32(3020), EmbeddedValues.ReadInt32(3024)) = EmbeddedValues.ReadInt32(3028)
                new_ptary(EmbeddedValues.ReadInt32(3032), EmbeddedValues.ReadInt32(3036)) = x_max + isx + cut_extension
                new_ptary(EmbeddedValues.ReadInt32(3040), EmbeddedValues.ReadInt32(3044)) = EmbeddedValues.ReadInt32(3048)
                new_ptary(EmbeddedValues.ReadInt32(3052), EmbeddedValues.ReadInt32(3056)) = r
                new_ptary(EmbeddedValues.ReadInt32(3060), EmbeddedValues.ReadInt32(3064)) = x_max + isx + cut_extension
                new_ptary(EmbeddedValues.ReadInt32(3068), EmbeddedValues.ReadInt32(3072)) = -r
                new_ptary(EmbeddedValues.ReadInt32(3076), EmbeddedValues.ReadInt32(3080)) = EmbeddedValues.ReadInt32(3084)
                new_ptary(EmbeddedValues.ReadInt32(3088), EmbeddedValues.ReadInt32(3092)) = ix_new
                new_ptary(EmbeddedValues.ReadInt32(3096), EmbeddedValues.ReadInt32(3100)) = -r
                new_ptary(EmbeddedValues.ReadInt32(3104), EmbeddedValues.ReadInt32(3108)) = EmbeddedValues.ReadInt32(3112)
                ' Returning to x_max at y_min means the outline's lower side meets the input's
                ' bottom edge. A point at y_max closes the shape on the left.
                new_ptary(EmbeddedValues.ReadInt32(3116), EmbeddedValues.ReadInt32(3120)) = x_max
                new_ptary(EmbeddedValues.ReadInt32(3124), EmbeddedValues.ReadInt32(3128)) = y_min
                new_ptary(EmbeddedValues.ReadInt32(3132), EmbeddedValues.ReadInt32(3136)) = EmbeddedValues.ReadInt32(3140)
                new_ptary(EmbeddedValues.ReadInt32(3144), EmbeddedValues.ReadInt32(3148)) = -(scale * EmbeddedValues.ReadDouble(3152))
                new_ptary(EmbeddedValues.ReadInt32(3160), EmbeddedValues.ReadInt32(3164)) = y_min
                new_ptary(EmbeddedValues.ReadInt32(3168), EmbeddedValues.ReadInt32(3172)) = EmbeddedValues.ReadInt32(3176)
                new_ptary(EmbeddedValues.ReadInt32(3180), EmbeddedValues.ReadInt32(3184)) = -(scale * EmbeddedValues.ReadDouble(3188))
                new_ptary(EmbeddedValues.ReadInt32(3196), EmbeddedValues.ReadInt32(3200)) = y_max
                new_ptary(EmbeddedValues.ReadInt32(3204), EmbeddedValues.ReadInt32(3208)) = EmbeddedValues.ReadInt32(3212)
            Else
                ' No new array is allocated here, so these writes land in the array created at the
                ' start of the function. Its bounds come from the first embedded bound pair.
                new_ptary(EmbeddedValues.ReadInt32(3216), EmbeddedValues.ReadInt32(3220)) = -(scale * EmbeddedValues.ReadDouble(3224))
                new_ptary(EmbeddedValues.ReadInt32(3232), EmbeddedValues.ReadInt32(3236)) = y_max
                new_ptary(EmbeddedValues.ReadInt32(3240), EmbeddedValues.ReadInt32(3244)) = EmbeddedValues.ReadInt32(3248)
                new_ptary(EmbeddedValues.ReadInt32(3252), EmbeddedValues.ReadInt32(3256)) = x_max
                new_ptary(EmbeddedValues.ReadInt32(3260), EmbeddedValues.ReadInt32(3264)) = y_max
                new_ptary(EmbeddedValues.ReadInt32(3268), EmbeddedValues.ReadInt32(3272)) = EmbeddedValues.ReadInt32(3276)
                new_ptary(EmbeddedValues.ReadInt32(3280), EmbeddedValues.ReadInt32(3284)) = ix_new
                new_ptary(EmbeddedValues.ReadInt32(3288), EmbeddedValues.ReadInt32(3292)) = r
                new_ptary(EmbeddedValues.ReadInt32(3296), EmbeddedValues.ReadInt32(3300)) = EmbeddedValues.ReadInt32(3304)
                new_ptary(EmbeddedValues.ReadInt32(3308), EmbeddedValues.ReadInt32(3312)) = x_max + isx + cut_extension
                new_ptary(EmbeddedValues.ReadInt32(3316), EmbeddedValues.ReadInt32(3320)) = r
                new_ptary(EmbeddedValues.ReadInt32(3324), EmbeddedValues.ReadInt32(3328)) = EmbeddedValues.ReadInt32(3332)
                new_ptary(EmbeddedValues.ReadInt32(3336), EmbeddedValues.ReadInt32(3340)) = x_max + isx + cut_extension
                new_ptary(EmbeddedValues.ReadInt32(3344), EmbeddedValues.ReadInt32(3348)) = -r
                new_ptary(EmbeddedValues.ReadInt32(3352), EmbeddedValues.ReadInt32(3356)) = EmbeddedValues.ReadInt32(3360)
                new_ptary(EmbeddedValues.ReadInt32(3364), EmbeddedValues.ReadInt32(3368)) = ix_new
                new_ptary(EmbeddedValues.ReadInt32(3372), EmbeddedValues.ReadInt32(3376)) = -r
                new_ptary(EmbeddedValues.ReadInt32(3380), EmbeddedValues.ReadInt32(3384)) = EmbeddedValues.ReadInt32(3388)
                new_ptary(EmbeddedValues.ReadInt32(3392), EmbeddedValues.ReadInt32(3396)) = x_max
                new_ptary(EmbeddedValues.ReadInt32(3400), EmbeddedValues.ReadInt32(3404)) = y_min
                new_ptary(EmbeddedValues.ReadInt32(3408), EmbeddedValues.ReadInt32(3412)) = EmbeddedValues.ReadInt32(3416)
                new_ptary(EmbeddedValues.ReadInt32(3420), EmbeddedValues.ReadInt32(3424)) = -(scale * EmbeddedValues.ReadDouble(3428))
                new_ptary(EmbeddedValues.ReadInt32(3436), EmbeddedValues.ReadInt32(3440)) = y_min
                new_ptary(EmbeddedValues.ReadInt32(3444), EmbeddedValues.ReadInt32(3448)) = EmbeddedValues.ReadInt32(3452)
                new_ptary(EmbeddedValues.ReadInt32(3456), EmbeddedValues.ReadInt32(3460)) = -(scale * EmbeddedValues.ReadDouble(3464))
                new_ptary(EmbeddedValues.ReadInt32(3472), EmbeddedValues.ReadInt32(3476)) = y_max
                new_ptary(EmbeddedValues.ReadInt32(3480), EmbeddedValues.ReadInt32(3484)) = EmbeddedValues.ReadInt32(3488)
            End If
            ' The short-shape result is returned with the same triple layout as the tall-shape
            ' result. Callers can therefore read either one the same way.
            Return new_ptary
        End If
    End Function

End Class
End Namespace
