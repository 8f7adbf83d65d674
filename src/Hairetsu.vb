Namespace Global.Hairetsu

    ''' <summary>
    ''' This is a plain value type. Callers read (0, 0) as an unset point.
    ''' </summary>
    Public Structure Point
        Public ptX As Double
        Public ptY As Double
    End Structure

    ''' <summary>
    ''' EnshyoSenMake always passes stPoint before enPoint to the offset calls. Mode 1 reverses
    ''' building 2's segments when it needs the other order.
    ''' </summary>
    Public Structure Line
        Public stPoint As Point
        Public enPoint As Point
    End Structure

    ''' <summary>
    ''' inAngle is compared with PI in EnshyoSenMake, so it is in radians.
    ''' </summary>
    Public Structure Polygon
        Public stPoint As Point
        Public enPoint As Point
        Public inAngle As Double
    End Structure

    ''' <summary>
    ''' Used for the unit and normal vectors that MyCal returns.
    ''' </summary>
    Public Structure Amount
        Public amtX As Double
        Public amtY As Double
    End Structure

    Public Structure VectorLine
        Public vctX As Double
        Public vctY As Double
    End Structure

    ''' <summary>
    ''' ang is the folded angle in degrees, from 0 to 90, and ang2 is 180 − ang when both helper
    ''' lines fell back. pnt is the crossing of the centre segment and the building edge. HojoLineC
    ''' runs toward a centre endpoint and HojoLineT toward an edge endpoint.
    ''' </summary>
    Public Structure KanwaHojo
        Public pnt As Point
        Public ang As Double
        Public ang2 As Double
        Public HojoLineC As Line
        Public HojoLineT As Line
    End Structure

    ''' <summary>
    ''' BaseLine is the only member. EnshyoSenMake reads it in the second trial-line test.
    ''' </summary>
    Public Structure TjiLine
        Public BaseLine As Line
    End Structure

End Namespace
