' Stores the values for one report and hands them back for display. The values are six linear and
' rotary distance, velocity and acceleration figures, plus four kinds of per-axis data for X, Y, Z
' and R. That per-axis data is velocity and position images, CSV data, and maximum and minimum
' velocity and position values for the Pc1 and Nc1 groups. Every setter stores its value
' unchanged, and rounding happens only when a value is read. The six motion figures and the
' sixteen Error properties round through FormatValue, which reads
' ServiceSettings.Default.DecimalPlacesTimeResponse on each call, so a later change to that
' setting alters later reads. Each Error value is computed at read time from its stored maximum
' and minimum, so the two may be set in either order.
Imports Vallerix.Cmm.Support.Services

Public Class ReportMes2Data

    ''' <summary>
    ''' Builds a custom numeric format string: "#0." followed by one "0" per decimal place. With a
    ''' setting of 3 this gives "#0.000". Math.Max clamps a negative setting to 0, so New String
    ''' never receives a negative count. A setting of 0 leaves no zeros after the point.
    ''' </summary>
    Private ReadOnly Property FormatValue() As String
        Get
            Return "#0." & New String("0", System.Math.Max(0, ServiceSettings.Default.DecimalPlacesTimeResponse))
        End Get
    End Property

    ''' <summary>
    ''' Backing fields for the six motion figures. They hold the raw values passed to the setters,
    ''' and only the public getters round them.
    ''' </summary>
    Private pDistanceLinear As Double
    Private pDistanceRotary As Double
    Private pVelocityLinear As Double
    Private pVelocityRotary As Double
    Private pAccelerationLinear As Double
    Private pAccelerationRotary As Double
    ''' <summary>
    ''' Chart images per axis, held as given. The getters return the same reference that was set,
    ''' and the field stays Nothing until assigned.
    ''' </summary>
    Private pVelImageX As Image
    Private pVelImageY As Image
    Private pVelImageZ As Image
    Private pVelImageR As Image
    Private pPosImageX As Image
    Private pPosImageY As Image
    Private pPosImageZ As Image
    Private pPosImageR As Image
    ''' <summary>
    ''' Per-axis CSV data objects, stored and returned by reference without any check. Each one
    ''' stays Nothing until its setter is called.
    ''' </summary>
    Private pCsvX As CsvData
    Private pCsvY As CsvData
    Private pCsvZ As CsvData
    Private pCsvR As CsvData
    ''' <summary>
    ''' Raw maximum and minimum velocity values for the Pc1 group, one per axis. Their public
    ''' getters return them unrounded, unlike the Error properties built from them.
    ''' </summary>
    Private pVelMaxPc1X As Double
    Private pVelMaxPc1Y As Double
    Private pVelMaxPc1Z As Double
    Private pVelMaxPc1R As Double
    Private pVelMinPc1X As Double
    Private pVelMinPc1Y As Double
    Private pVelMinPc1Z As Double
    Private pVelMinPc1R As Double
    ''' <summary>
    ''' Raw velocity extremes for the Nc1 group. They follow the same pattern as the Pc1 fields and
    ''' feed the ErrorVelNc1 properties.
    ''' </summary>
    Private pVelMaxNc1X As Double
    Private pVelMaxNc1Y As Double
    Private pVelMaxNc1Z As Double
    Private pVelMaxNc1R As Double
    Private pVelMinNc1X As Double
    Private pVelMinNc1Y As Double
    Private pVelMinNc1Z As Double
    Private pVelMinNc1R As Double
    ''' <summary>
    ''' Raw position extremes for the Pc1 and Nc1 groups. They feed the ErrorPosPc1 and ErrorPosNc1
    ''' properties.
    ''' </summary>
    Private pPosMaxPc1X As Double
    Private pPosMaxPc1Y As Double
    Private pPosMaxPc1Z As Double
    Private pPosMaxPc1R As Double
    Private pPosMinPc1X As Double
    Private pPosMinPc1Y As Double
    Private pPosMinPc1Z As Double
    Private pPosMinPc1R As Double
    Private pPosMaxNc1X As Double
    Private pPosMaxNc1Y As Double
    Private pPosMaxNc1Z As Double
    Private pPosMaxNc1R As Double
    Private pPosMinNc1X As Double
    Private pPosMinNc1Y As Double
    Private pPosMinNc1Z As Double
    Private pPosMinNc1R As Double

    Public Property DistanceLinear() As Double
        Get
            ' Format rounds the stored value to the configured places and returns a String, which
            ' is then converted back to Double to match the property type. For example, a stored
            ' 1.23456 with three places becomes "1.235" and then 1.235. The result therefore
            ' carries the rounding but no trailing zeros.
            Return Format(pDistanceLinear, FormatValue)
        End Get
        Set(value As Double)
            pDistanceLinear = value
        End Set
    End Property

    Public Property DistanceRotary() As Double
        Get
            ' Rounds the same way as DistanceLinear. The decimal places come from the shared
            ' setting, not from a separate rotary setting.
            Return Format(pDistanceRotary, FormatValue)
        End Get
        Set(value As Double)
            pDistanceRotary = value
        End Set
    End Property

    Public Property VelocityLinear() As Double
        Get
            ' Uses the same rounding round trip as the distance getters, with the same
            ' decimal-place setting.
            Return Format(pVelocityLinear, FormatValue)
        End Get
        Set(value As Double)
            pVelocityLinear = value
        End Set
    End Property

    Public Property VelocityRotary() As Double
        Get
            Return Format(pVelocityRotary, FormatValue)
        End Get
        Set(value As Double)
            pVelocityRotary = value
        End Set
    End Property

    Public Property AccelerationLinear() As Double
        Get
            ' Uses the same rounding round trip. For example, 0.5 with zero places passes through
            ' the format "#0.", which has no fractional digits.
            Return Format(pAccelerationLinear, FormatValue)
        End Get
        Set(value As Double)
            pAccelerationLinear = value
        End Set
    End Property

    Public Property AccelerationRotary() As Double
        Get
            Return Format(pAccelerationRotary, FormatValue)
        End Get
        Set(value As Double)
            pAccelerationRotary = value
        End Set
    End Property

    ''' <summary>
    ''' Plain pass-through of the image reference, with no copying and no disposal here. The X, Y, Z
    ''' and R properties for velocity and position all follow this pattern.
    ''' </summary>
    Public Property VelImageX() As Image
        Get
            Return pVelImageX
        End Get
        Set(value As Image)
            pVelImageX = value
        End Set
    End Property

    Public Property VelImageY() As Image
        Get
            Return pVelImageY
        End Get
        Set(value As Image)
            pVelImageY = value
        End Set
    End Property

    Public Property VelImageZ() As Image
        Get
            Return pVelImageZ
        End Get
        Set(value As Image)
            pVelImageZ = value
        End Set
    End Property

    Public Property VelImageR() As Image
        Get
            Return pVelImageR
        End Get
        Set(value As Image)
            pVelImageR = value
        End Set
    End Property

    Public Property PosImageX() As Image
        Get
            Return pPosImageX
        End Get
        Set(value As Image)
            pPosImageX = value
        End Set
    End Property

    Public Property PosImageY() As Image
        Get
            Return pPosImageY
        End Get
        Set(value As Image)
            pPosImageY = value
        End Set
    End Property

    Public Property PosImageZ() As Image
        Get
            Return pPosImageZ
        End Get
        Set(value As Image)
            pPosImageZ = value
        End Set
    End Property

    Public Property PosImageR() As Image
        Get
            Return pPosImageR
        End Get
        Set(value As Image)
            pPosImageR = value
        End Set
    End Property

    ''' <summary>
    ''' Plain pass-through for the CSV data, repeated below for Y, Z and R. Nothing in this class
    ''' reads the CSV data or links it to the images or the extremes.
    ''' </summary>
    Public Property CsvX() As CsvData
        Get
            Return pCsvX
        End Get
        Set(value As CsvData)
            pCsvX = value
        End Set
    End Property

    Public Property CsvY() As CsvData
        Get
            Return pCsvY
        End Get
        Set(value As CsvData)
            pCsvY = value
        End Set
    End Property

    Public Property CsvZ() As CsvData
        Get
            Return pCsvZ
        End Get
        Set(value As CsvData)
            pCsvZ = value
        End Set
    End Property

    Public Property CsvR() As CsvData
        Get
            Return pCsvR
        End Get
        Set(value As CsvData)
            pCsvR = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the raw stored maximum without rounding. Only the derived Error value, not this one,
    ''' is rounded to the configured places.
    ''' </summary>
    Public Property VelMaxPc1X() As Double
        Get
            Return pVelMaxPc1X
        End Get
        Set(value As Double)
            pVelMaxPc1X = value
        End Set
    End Property

    Public Property VelMaxPc1Y() As Double
        Get
            Return pVelMaxPc1Y
        End Get
        Set(value As Double)
            pVelMaxPc1Y = value
        End Set
    End Property

    Public Property VelMaxPc1Z() As Double
        Get
            Return pVelMaxPc1Z
        End Get
        Set(value As Double)
            pVelMaxPc1Z = value
        End Set
    End Property

    Public Property VelMaxPc1R() As Double
        Get
            Return pVelMaxPc1R
        End Get
        Set(value As Double)
            pVelMaxPc1R = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the raw stored minimum, which is subtracted from the matching maximum in
    ''' ErrorVelPc1X.
    ''' </summary>
    Public Property VelMinPc1X() As Double
        Get
            Return pVelMinPc1X
        End Get
        Set(value As Double)
            pVelMinPc1X = value
        End Set
    End Property

    Public Property VelMinPc1Y() As Double
        Get
            Return pVelMinPc1Y
        End Get
        Set(value As Double)
            pVelMinPc1Y = value
        End Set
    End Property

    Public Property VelMinPc1Z() As Double
        Get
            Return pVelMinPc1Z
        End Get
        Set(value As Double)
            pVelMinPc1Z = value
        End Set
    End Property

    Public Property VelMinPc1R() As Double
        Get
            Return pVelMinPc1R
        End Get
        Set(value As Double)
            pVelMinPc1R = value
        End Set
    End Property

    Public ReadOnly Property ErrorVelPc1X() As Double
        Get
            ' The spread is computed as maximum minus minimum, then rounded and converted back to
            ' Double. For example, max 10.0052 and min 9.9981 give a difference of about 0.0071,
            ' which becomes 0.007 with three places. If the minimum is larger than the maximum the
            ' result is negative. If neither value was set, both are 0 and the result is 0.
            Return Format(pVelMaxPc1X - pVelMinPc1X, FormatValue)
        End Get
    End Property

    Public ReadOnly Property ErrorVelPc1Y() As Double
        Get
            ' Same spread calculation for Y. The subtraction happens before rounding, so the two
            ' stored values are not rounded individually first.
            Return Format(pVelMaxPc1Y - pVelMinPc1Y, FormatValue)
        End Get
    End Property

    Public ReadOnly Property ErrorVelPc1Z() As Double
        Get
            Return Format(pVelMaxPc1Z - pVelMinPc1Z, FormatValue)
        End Get
    End Property

    Public ReadOnly Property ErrorVelPc1R() As Double
        Get
            Return Format(pVelMaxPc1R - pVelMinPc1R, FormatValue)
        End Get
    End Property

    ''' <summary>
    ''' Raw maximum velocity for the Nc1 group on X. It is paired with VelMinNc1X in ErrorVelNc1X.
    ''' </summary>
    Public Property VelMaxNc1X() As Double
        Get
            Return pVelMaxNc1X
        End Get
        Set(value As Double)
            pVelMaxNc1X = value
        End Set
    End Property

    Public Property VelMaxNc1Y() As Double
        Get
            Return pVelMaxNc1Y
        End Get
        Set(value As Double)
            pVelMaxNc1Y = value
        End Set
    End Property

    Public Property VelMaxNc1Z() As Double
        Get
            Return pVelMaxNc1Z
        End Get
        Set(value As Double)
            pVelMaxNc1Z = value
        End Set
    End Property

    Public Property VelMaxNc1R() As Double
        Get
            Return pVelMaxNc1R
        End Get
        Set(value As Double)
            pVelMaxNc1R = value
        End Set
    End Property

    Public Property VelMinNc1X() As Double
        Get
            Return pVelMinNc1X
        End Get
        Set(value As Double)
            pVelMinNc1X = value
        End Set
    End Property

    Public Property VelMinNc1Y() As Double
        Get
            Return pVelMinNc1Y
        End Get
        Set(value As Double)
            pVelMinNc1Y = value
        End Set
    End Property

    Public Property VelMinNc1Z() As Double
        Get
            Return pVelMinNc1Z
        End Get
        Set(value As Double)
            pVelMinNc1Z = value
        End Set
    End Property

    Public Property VelMinNc1R() As Double
        Get
            Return pVelMinNc1R
        End Get
        Set(value As Double)
            pVelMinNc1R = value
        End Set
    End Property

    Public ReadOnly Property ErrorVelNc1X() As Double
        Get
            ' Computes the Nc1 velocity spread for X in the same way as the Pc1 spreads, using
            ' only the two Nc1 fields for that axis.
            Return Format(pVelMaxNc1X - pVelMinNc1X, FormatValue)
        End Get
    End Property

    Public ReadOnly Property ErrorVelNc1Y() As Double
        Get
            Return Format(pVelMaxNc1Y - pVelMinNc1Y, FormatValue)
        End Get
    End Property

    Public ReadOnly Property ErrorVelNc1Z() As Double
        Get
            Return Format(pVelMaxNc1Z - pVelMinNc1Z, FormatValue)
        End Get
    End Property

    Public ReadOnly Property ErrorVelNc1R() As Double
        Get
            Return Format(pVelMaxNc1R - pVelMinNc1R, FormatValue)
        End Get
    End Property

    ''' <summary>
    ''' Raw maximum position for the Pc1 group on X. It is returned unrounded and paired with
    ''' PosMinPc1X.
    ''' </summary>
    Public Property PosMaxPc1X() As Double
        Get
            Return pPosMaxPc1X
        End Get
        Set(value As Double)
            pPosMaxPc1X = value
        End Set
    End Property

    Public Property PosMaxPc1Y() As Double
        Get
            Return pPosMaxPc1Y
        End Get
        Set(value As Double)
            pPosMaxPc1Y = value
        End Set
    End Property

    Public Property PosMaxPc1Z() As Double
        Get
            Return pPosMaxPc1Z
        End Get
        Set(value As Double)
            pPosMaxPc1Z = value
        End Set
    End Property

    Public Property PosMaxPc1R() As Double
        Get
            Return pPosMaxPc1R
        End Get
        Set(value As Double)
            pPosMaxPc1R = value
        End Set
    End Property

    Public Property PosMinPc1X() As Double
        Get
            Return pPosMinPc1X
        End Get
        Set(value As Double)
            pPosMinPc1X = value
        End Set
    End Property

    Public Property PosMinPc1Y() As Double
        Get
            Return pPosMinPc1Y
        End Get
        Set(value As Double)
            pPosMinPc1Y = value
        End Set
    End Property

    Public Property PosMinPc1Z() As Double
        Get
            Return pPosMinPc1Z
        End Get
        Set(value As Double)
            pPosMinPc1Z = value
        End Set
    End Property

    Public Property PosMinPc1R() As Double
        Get
            Return pPosMinPc1R
        End Get
        Set(value As Double)
            pPosMinPc1R = value
        End Set
    End Property

    Public ReadOnly Property ErrorPosPc1X() As Double
        Get
            ' Computes the position spread for the Pc1 group as maximum minus minimum, then rounds
            ' it with the shared decimal-place setting.
            Return Format(pPosMaxPc1X - pPosMinPc1X, FormatValue)
        End Get
    End Property

    Public ReadOnly Property ErrorPosPc1Y() As Double
        Get
            Return Format(pPosMaxPc1Y - pPosMinPc1Y, FormatValue)
        End Get
    End Property

    Public ReadOnly Property ErrorPosPc1Z() As Double
        Get
            Return Format(pPosMaxPc1Z - pPosMinPc1Z, FormatValue)
        End Get
    End Property

    Public ReadOnly Property ErrorPosPc1R() As Double
        Get
            Return Format(pPosMaxPc1R - pPosMinPc1R, FormatValue)
        End Get
    End Property

    ''' <summary>
    ''' Raw maximum position for the Nc1 group on X, paired with PosMinNc1X in ErrorPosNc1X.
    ''' </summary>
    Public Property PosMaxNc1X() As Double
        Get
            Return pPosMaxNc1X
        End Get
        Set(value As Double)
            pPosMaxNc1X = value
        End Set
    End Property

    Public Property PosMaxNc1Y() As Double
        Get
            Return pPosMaxNc1Y
        End Get
        Set(value As Double)
            pPosMaxNc1Y = value
        End Set
    End Property

    Public Property PosMaxNc1Z() As Double
        Get
            Return pPosMaxNc1Z
        End Get
        Set(value As Double)
            pPosMaxNc1Z = value
        End Set
    End Property

    Public Property PosMaxNc1R() As Double
        Get
            Return pPosMaxNc1R
        End Get
        Set(value As Double)
            pPosMaxNc1R = value
        End Set
    End Property

    Public Property PosMinNc1X() As Double
        Get
            Return pPosMinNc1X
        End Get
        Set(value As Double)
            pPosMinNc1X = value
        End Set
    End Property

    Public Property PosMinNc1Y() As Double
        Get
            Return pPosMinNc1Y
        End Get
        Set(value As Double)
            pPosMinNc1Y = value
        End Set
    End Property

    Public Property PosMinNc1Z() As Double
        Get
            Return pPosMinNc1Z
        End Get
        Set(value As Double)
            pPosMinNc1Z = value
        End Set
    End Property

    Public Property PosMinNc1R() As Double
        Get
            Return pPosMinNc1R
        End Get
        Set(value As Double)
            pPosMinNc1R = value
        End Set
    End Property

    Public ReadOnly Property ErrorPosNc1X() As Double
        Get
            ' Computes the Nc1 position spread for X as maximum minus minimum, rounded like every
            ' other Error property.
            Return Format(pPosMaxNc1X - pPosMinNc1X, FormatValue)
        End Get
    End Property

    Public ReadOnly Property ErrorPosNc1Y() As Double
        Get
            Return Format(pPosMaxNc1Y - pPosMinNc1Y, FormatValue)
        End Get
    End Property

    Public ReadOnly Property ErrorPosNc1Z() As Double
        Get
            Return Format(pPosMaxNc1Z - pPosMinNc1Z, FormatValue)
        End Get
    End Property

    Public ReadOnly Property ErrorPosNc1R() As Double
        Get
            ' Computes the last of the sixteen spreads, for the R axis. Like the others, it is
            ' recomputed on every read, so updating either extreme changes it immediately.
            Return Format(pPosMaxNc1R - pPosMinNc1R, FormatValue)
        End Get
    End Property

End Class
