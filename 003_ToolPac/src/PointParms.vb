''' <summary>
''' How Points samples an object. Interval 0 gives the defining vertices (a spline's control
''' points); a negative Interval also follows arcs and curves with short chords; a positive one
''' gives points every Interval along the curve, from its start.
''' </summary>
Public Class PointParms
    Public Interval As Double

    Public Sub New(Optional ByVal UseInt As Double = 0.0)
        Interval = UseInt
    End Sub
End Class
