''' <summary>
''' Collects per-field statistics over a list of flight log points. A caller passes each point to
''' CalculStats, which keeps running minima in GPSPointMin, maxima in GPSPointMax and running sums
''' in GPSPointMoy. It then calls FinaliseStat once, which divides every sum by the number of
''' entries in GPSTous to turn it into a mean. All state lives in module-level fields, so the result
''' points only make sense after this full sequence has run, and a new run needs them reset first.
''' </summary>
Module ModCalcul

    ''' <summary>
    ''' One logged sample. Every numeric field except FlightTime and NCFlag takes part in the
    ''' statistics. Name and time are text and are carried along unchanged.
    ''' </summary>
    Public Structure StrucPointGPS
        Public Name As String
        Public lat As Double
        Public lon As Double
        Public ele As Double
        Public time As String
        Public sat As Int32
        Public Altimeter As Int32
        Public Variometer As Int32
        Public Course As Int32
        Public GroundSpeed As Double
        Public VerticalSpeed As Int32
        Public FlightTime As Int32
        Public Voltage As Double
        Public Current As Double
        Public Capacity As Int32
        Public RCQuality As Int32
        Public RCRSSI As Int32
        Public Compass As Int32
        Public NickAngle As Int32
        Public RollAngle As Int32
        Public NCFlag As Integer
        Public TargetBearing As Int32
        Public TargetDistance As Double
        Public RCSticksX As Integer
        Public RCSticksY As Integer
        Public RCSticksZ As Integer
        Public GPSSticksX As Integer
        Public GPSSticksY As Integer
        Public GPSSticksZ As Integer
    End Structure

    ''' <summary>
    ''' The full set of points. FinaliseStat uses only its Length as the divisor, so the means come
    ''' out right only when this array holds exactly the points that were passed to CalculStats.
    ''' </summary>
    Public GPSTous() As StrucPointGPS
    Public GPSPointDebut As StrucPointGPS
    Public GPSPointFin As StrucPointGPS
    ''' <summary>
    ''' Running minimum and maximum for each field. The first comparison is made against whatever
    ''' these hold before the first CalculStats call, so those starting values take part in the
    ''' result. Each field's extreme can come from a different point.
    ''' </summary>
    Public GPSPointMin As StrucPointGPS
    Public GPSPointMax As StrucPointGPS
    ''' <summary>
    ''' Holds running sums while CalculStats is being called, and holds averages only after
    ''' FinaliseStat has run.
    ''' </summary>
    Public GPSPointMoy As StrucPointGPS

    ''' <summary>
    ''' Folds one point into the statistics, field by field. Strict less-than and greater-than tests
    ''' leave an extreme unchanged on a tie, and each value is added to its sum. The point is passed
    ''' by value, so the caller's copy is never touched. For example, starting from zeros, Altimeter
    ''' values 10, 30 and 20 leave a maximum of 30 and a sum of 60.
    ''' </summary>
    Public Sub CalculStats(ByVal PointGPS As StrucPointGPS)
        With PointGPS
            If .Altimeter < GPSPointMin.Altimeter Then GPSPointMin.Altimeter = .Altimeter
            If .Altimeter > GPSPointMax.Altimeter Then GPSPointMax.Altimeter = .Altimeter
            ' Integer fields accumulate in Int32, so a long log with large values can exceed that
            ' range before averaging. Double fields such as Current and Voltage keep their
            ' fractions.
            GPSPointMoy.Altimeter += .Altimeter

            If .Capacity < GPSPointMin.Capacity Then GPSPointMin.Capacity = .Capacity
            If .Capacity > GPSPointMax.Capacity Then GPSPointMax.Capacity = .Capacity
            GPSPointMoy.Capacity += .Capacity

            If .Compass < GPSPointMin.Compass Then GPSPointMin.Compass = .Compass
            If .Compass > GPSPointMax.Compass Then GPSPointMax.Compass = .Compass
            GPSPointMoy.Compass += .Compass

            If .Course < GPSPointMin.Course Then GPSPointMin.Course = .Course
            If .Course > GPSPointMax.Course Then GPSPointMax.Course = .Course
            GPSPointMoy.Course += .Course

            If .Current < GPSPointMin.Current Then GPSPointMin.Current = .Current
            If .Current > GPSPointMax.Current Then GPSPointMax.Current = .Current
            GPSPointMoy.Current += .Current

            If .ele < GPSPointMin.ele Then GPSPointMin.ele = .ele
            If .ele > GPSPointMax.ele Then GPSPointMax.ele = .ele
            GPSPointMoy.ele += .ele

            If .GroundSpeed < GPSPointMin.GroundSpeed Then GPSPointMin.GroundSpeed = .GroundSpeed
            If .GroundSpeed > GPSPointMax.GroundSpeed Then GPSPointMax.GroundSpeed = .GroundSpeed
            GPSPointMoy.GroundSpeed += .GroundSpeed

            If .lat < GPSPointMin.lat Then GPSPointMin.lat = .lat
            If .lat > GPSPointMax.lat Then GPSPointMax.lat = .lat
            GPSPointMoy.lat += .lat

            If .lon < GPSPointMin.lon Then GPSPointMin.lon = .lon
            If .lon > GPSPointMax.lon Then GPSPointMax.lon = .lon
            GPSPointMoy.lon += .lon

            If .NickAngle < GPSPointMin.NickAngle Then GPSPointMin.NickAngle = .NickAngle
            If .NickAngle > GPSPointMax.NickAngle Then GPSPointMax.NickAngle = .NickAngle
            GPSPointMoy.NickAngle += .NickAngle

            If .RCQuality < GPSPointMin.RCQuality Then GPSPointMin.RCQuality = .RCQuality
            If .RCQuality > GPSPointMax.RCQuality Then GPSPointMax.RCQuality = .RCQuality
            GPSPointMoy.RCQuality += .RCQuality

            If .RCRSSI < GPSPointMin.RCRSSI Then GPSPointMin.RCRSSI = .RCRSSI
            If .RCRSSI > GPSPointMax.RCRSSI Then GPSPointMax.RCRSSI = .RCRSSI
            GPSPointMoy.RCRSSI += .RCRSSI

            If .RollAngle < GPSPointMin.RollAngle Then GPSPointMin.RollAngle = .RollAngle
            If .RollAngle > GPSPointMax.RollAngle Then GPSPointMax.RollAngle = .RollAngle
            GPSPointMoy.RollAngle += .RollAngle

            If .sat < GPSPointMin.sat Then GPSPointMin.sat = .sat
            If .sat > GPSPointMax.sat Then GPSPointMax.sat = .sat
            GPSPointMoy.sat += .sat

            If .TargetBearing < GPSPointMin.TargetBearing Then GPSPointMin.TargetBearing = .TargetBearing
            If .TargetBearing > GPSPointMax.TargetBearing Then GPSPointMax.TargetBearing = .TargetBearing
            GPSPointMoy.TargetBearing += .TargetBearing

            If .TargetDistance < GPSPointMin.TargetDistance Then GPSPointMin.TargetDistance = .TargetDistance
            If .TargetDistance > GPSPointMax.TargetDistance Then GPSPointMax.TargetDistance = .TargetDistance
            GPSPointMoy.TargetDistance += .TargetDistance

            If .Variometer < GPSPointMin.Variometer Then GPSPointMin.Variometer = .Variometer
            If .Variometer > GPSPointMax.Variometer Then GPSPointMax.Variometer = .Variometer
            GPSPointMoy.Variometer += .Variometer

            If .VerticalSpeed < GPSPointMin.VerticalSpeed Then GPSPointMin.VerticalSpeed = .VerticalSpeed
            If .VerticalSpeed > GPSPointMax.VerticalSpeed Then GPSPointMax.VerticalSpeed = .VerticalSpeed
            GPSPointMoy.VerticalSpeed += .VerticalSpeed

            If .Voltage < GPSPointMin.Voltage Then GPSPointMin.Voltage = .Voltage
            If .Voltage > GPSPointMax.Voltage Then GPSPointMax.Voltage = .Voltage
            GPSPointMoy.Voltage += .Voltage


            If .RCSticksX < GPSPointMin.RCSticksX Then GPSPointMin.RCSticksX = .RCSticksX
            If .RCSticksX > GPSPointMax.RCSticksX Then GPSPointMax.RCSticksX = .RCSticksX
            GPSPointMoy.RCSticksX += .RCSticksX

            If .RCSticksY < GPSPointMin.RCSticksY Then GPSPointMin.RCSticksY = .RCSticksY
            If .RCSticksY > GPSPointMax.RCSticksY Then GPSPointMax.RCSticksY = .RCSticksY
            GPSPointMoy.RCSticksY += .RCSticksY

            If .RCSticksZ < GPSPointMin.RCSticksZ Then GPSPointMin.RCSticksZ = .RCSticksZ
            If .RCSticksZ > GPSPointMax.RCSticksZ Then GPSPointMax.RCSticksZ = .RCSticksZ
            GPSPointMoy.RCSticksZ += .RCSticksZ

            If .GPSSticksX < GPSPointMin.GPSSticksX Then GPSPointMin.GPSSticksX = .GPSSticksX
            If .GPSSticksX > GPSPointMax.GPSSticksX Then GPSPointMax.GPSSticksX = .GPSSticksX
            GPSPointMoy.GPSSticksX += .GPSSticksX

            If .GPSSticksY < GPSPointMin.GPSSticksY Then GPSPointMin.GPSSticksY = .GPSSticksY
            If .GPSSticksY > GPSPointMax.GPSSticksY Then GPSPointMax.GPSSticksY = .GPSSticksY
            GPSPointMoy.GPSSticksY += .GPSSticksY

            If .GPSSticksZ < GPSPointMin.GPSSticksZ Then GPSPointMin.GPSSticksZ = .GPSSticksZ
            If .GPSSticksZ > GPSPointMax.GPSSticksZ Then GPSPointMax.GPSSticksZ = .GPSSticksZ
            GPSPointMoy.GPSSticksZ += .GPSSticksZ
        End With
    End Sub

    ''' <summary>
    ''' Turns the sums into means in place, so it must run exactly once, after the last CalculStats
    ''' call. A second call would divide the already averaged values again.
    ''' </summary>
    Public Sub FinaliseStat()
        ' For Integer fields the division yields a Double, which is converted back to Int32 with
        ' rounding to the nearest even number. A sum of 7 over 2 points gives 3.5 and stores 4,
        ' while 5 over 2 gives 2.5 and stores 2. With an empty GPSTous the result is infinite or
        ' NaN, and converting that to Int32 raises an OverflowException here.
        GPSPointMoy.Altimeter /= GPSTous.Length
        GPSPointMoy.Capacity /= GPSTous.Length
        GPSPointMoy.Compass /= GPSTous.Length
        GPSPointMoy.Course /= GPSTous.Length
        ' Double fields keep the exact quotient, e.g. a Current sum of 25.5 over 3 points leaves
        ' 8.5.
        GPSPointMoy.Current /= GPSTous.Length
        GPSPointMoy.ele /= GPSTous.Length
        GPSPointMoy.GroundSpeed /= GPSTous.Length
        GPSPointMoy.lat /= GPSTous.Length
        GPSPointMoy.lon /= GPSTous.Length
        GPSPointMoy.NickAngle /= GPSTous.Length
        GPSPointMoy.RCQuality /= GPSTous.Length
        GPSPointMoy.RCRSSI /= GPSTous.Length
        GPSPointMoy.RollAngle /= GPSTous.Length
        GPSPointMoy.sat /= GPSTous.Length
        GPSPointMoy.TargetBearing /= GPSTous.Length
        GPSPointMoy.TargetDistance /= GPSTous.Length
        GPSPointMoy.Variometer /= GPSTous.Length
        GPSPointMoy.VerticalSpeed /= GPSTous.Length
        GPSPointMoy.Voltage /= GPSTous.Length
        GPSPointMoy.RCSticksX /= GPSTous.Length
        GPSPointMoy.RCSticksY /= GPSTous.Length
        GPSPointMoy.RCSticksZ /= GPSTous.Length
        GPSPointMoy.GPSSticksX /= GPSTous.Length
        GPSPointMoy.GPSSticksY /= GPSTous.Length
        GPSPointMoy.GPSSticksZ /= GPSTous.Length
    End Sub

End Module
