' Holds the values for a motion report across four axes named X, Y, Z and R: linear and rotary
' distance, velocity and acceleration figures, a velocity and a position chart image per axis, CSV
' data per axis, and maximum/minimum pairs for velocity and position under the Pc1 and Nc1 groups.
' Values are only set and read through properties, and nothing here depends on call order. Each
' Error property is derived on read from its stored maximum and minimum. The six linear/rotary
' scalars and every Error property are rounded on read with a pattern built from
' ServiceSettings.Default.DecimalPlacesTimeResponse, while the maximum/minimum values, images and
' CSV data come back exactly as stored.
Option Strict On
Option Explicit On
Option Infer Off

Imports Vallerix.Cmm.Support.Wizzard

Public Class ReportPos1Data

    ''' <summary>
    ''' The six scalar fields keep full precision. Rounding happens only in their getters, so
    ''' changing the decimal-places setting later changes what is read without storing anything
    ''' again.
    ''' </summary>
    Private pDistanceLinear As Double
    Private pDistanceRotary As Double

    Private pVelocityLinear As Double
    Private pVelocityRotary As Double

    Private pAccelerationLinear As Double
    Private pAccelerationRotary As Double

    ''' <summary>
    ''' Velocity chart images, one per axis. A Drawing.Image is a reference type, so each field
    ''' stays Nothing until assigned and holds the very object that was set.
    ''' </summary>
    Private pVelImageX As Drawing.Image
    Private pVelImageY As Drawing.Image
    Private pVelImageZ As Drawing.Image
    Private pVelImageR As Drawing.Image

    ''' <summary>
    ''' Position chart images, one per axis, with the same reference behaviour as the velocity
    ''' images above.
    ''' </summary>
    Private pPosImageX As Drawing.Image
    Private pPosImageY As Drawing.Image
    Private pPosImageZ As Drawing.Image
    Private pPosImageR As Drawing.Image
    ''' <summary>
    ''' Per-axis CsvData values, stored and returned unchanged.
    ''' </summary>
    Private pCsvX As CsvData
    Private pCsvY As CsvData
    Private pCsvZ As CsvData
    Private pCsvR As CsvData

    ''' <summary>
    ''' Raw Pc1 velocity extremes per axis. They are never rounded, and each max/min pair feeds the
    ''' matching ErrorVelPc1 property.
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
    ''' Raw Nc1 velocity extremes per axis, the inputs to the ErrorVelNc1 properties.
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
    ''' Raw Pc1 position extremes per axis, the inputs to the ErrorPosPc1 properties.
    ''' </summary>
    Private pPosMaxPc1X As Double
    Private pPosMaxPc1Y As Double
    Private pPosMaxPc1Z As Double
    Private pPosMaxPc1R As Double
    Private pPosMinPc1X As Double
    Private pPosMinPc1Y As Double
    Private pPosMinPc1Z As Double
    Private pPosMinPc1R As Double
    ''' <summary>
    ''' Raw Nc1 position extremes per axis, the inputs to the ErrorPosNc1 properties.
    ''' </summary>
    Private pPosMaxNc1X As Double
    Private pPosMaxNc1Y As Double
    Private pPosMaxNc1Z As Double
    Private pPosMaxNc1R As Double
    Private pPosMinNc1X As Double
    Private pPosMinNc1Y As Double
    Private pPosMinNc1Z As Double
    Private pPosMinNc1R As Double

    ''' <summary>
    ''' Builds the numeric format pattern on every read, so a change to the setting takes effect at
    ''' once. Math.Max clamps a negative setting to zero decimal digits. For example, a setting of 3
    ''' gives "#0.000".
    ''' </summary>
    Private ReadOnly Property FormatValue As String
        Get
            ' New String repeats the "0" placeholder once per decimal place, which is what fixes
            ' how many fractional digits Format keeps.
            Return "#0." & New String("0"c, System.Math.Max(0, ServiceSettings.Default.DecimalPlacesTimeResponse))
        End Get
    End Property

    ''' <summary>
    ''' The getter rounds by formatting the stored value to text with FormatValue and parsing it
    ''' back with CDbl. Both steps use the current culture, so the decimal separator round-trips.
    ''' Example with 3 places: a stored 1.23456 becomes "1.235" and then 1.235.
    ''' </summary>
    Public Property DistanceLinear() As Double
        Get
            Return CDbl(Format(pDistanceLinear, FormatValue))
        End Get
        Set(ByVal value As Double)
            ' Stores the value unrounded. Reading it back can therefore return a different number
            ' than was written.
            pDistanceLinear = value
        End Set
    End Property

    ''' <summary>
    ''' Rounded on read exactly like DistanceLinear. The stored field keeps full precision.
    ''' </summary>
    Public Property DistanceRotary() As Double
        Get
            Return CDbl(Format(pDistanceRotary, FormatValue))
        End Get
        Set(ByVal value As Double)
            pDistanceRotary = value
        End Set
    End Property

    ''' <summary>
    ''' Rounded on read through the same format-and-parse step as the distance properties.
    ''' </summary>
    Public Property VelocityLinear() As Double
        Get
            Return CDbl(Format(pVelocityLinear, FormatValue))
        End Get
        Set(ByVal value As Double)
            pVelocityLinear = value
        End Set
    End Property

    ''' <summary>
    ''' Rounded on read through the same format-and-parse step as the distance properties.
    ''' </summary>
    Public Property VelocityRotary() As Double
        Get
            Return CDbl(Format(pVelocityRotary, FormatValue))
        End Get
        Set(ByVal value As Double)
            pVelocityRotary = value
        End Set
    End Property

    ''' <summary>
    ''' Rounded on read through the same format-and-parse step as the distance properties.
    ''' </summary>
    Public Property AccelerationLinear() As Double
        Get
            Return CDbl(Format(pAccelerationLinear, FormatValue))
        End Get
        Set(ByVal value As Double)
            pAccelerationLinear = value
        End Set
    End Property

    ''' <summary>
    ''' Rounded on read through the same format-and-parse step as the distance properties.
    ''' </summary>
    Public Property AccelerationRotary() As Double
        Get
            Return CDbl(Format(pAccelerationRotary, FormatValue))
        End Get
        Set(ByVal value As Double)
            pAccelerationRotary = value
        End Set
    End Property

    ''' <summary>
    ''' The X velocity image is returned as the same object that was assigned. Anything done to that
    ''' object elsewhere shows up here too.
    ''' </summary>
    Public Property VelImageX() As Drawing.Image
        Get
            Return pVelImageX
        End Get
        Set(ByVal value As Drawing.Image)
            pVelImageX = value
        End Set
    End Property

    Public Property VelImageY() As Drawing.Image
        Get
            Return pVelImageY
        End Get
        Set(ByVal value As Drawing.Image)
            pVelImageY = value
        End Set
    End Property

    Public Property VelImageZ() As Drawing.Image
        Get
            Return pVelImageZ
        End Get
        Set(ByVal value As Drawing.Image)
            pVelImageZ = value
        End Set
    End Property

    Public Property VelImageR() As Drawing.Image
        Get
            Return pVelImageR
        End Get
        Set(ByVal value As Drawing.Image)
            pVelImageR = value
        End Set
    End Property

    ''' <summary>
    ''' The X position image is returned as the same object that was assigned, with no rounding or
    ''' conversion.
    ''' </summary>
    Public Property PosImageX() As Drawing.Image
        Get
            Return pPosImageX
        End Get
        Set(ByVal value As Drawing.Image)
            pPosImageX = value
        End Set
    End Property

    Public Property PosImageY() As Drawing.Image
        Get
            Return pPosImageY
        End Get
        Set(ByVal value As Drawing.Image)
            pPosImageY = value
        End Set
    End Property

    Public Property PosImageZ() As Drawing.Image
        Get
            Return pPosImageZ
        End Get
        Set(ByVal value As Drawing.Image)
            pPosImageZ = value
        End Set
    End Property

    Public Property PosImageR() As Drawing.Image
        Get
            Return pPosImageR
        End Get
        Set(ByVal value As Drawing.Image)
            pPosImageR = value
        End Set
    End Property

    ''' <summary>
    ''' CSV data for the X axis, passed through unchanged. The Y, Z and R properties below behave
    ''' the same way.
    ''' </summary>
    Public Property CsvX As CsvData
        Get
            Return pCsvX
        End Get
        Set(value As CsvData)
            pCsvX = value
        End Set
    End Property

    Public Property CsvY As CsvData
        Get
            Return pCsvY
        End Get
        Set(value As CsvData)
            pCsvY = value
        End Set
    End Property

    Public Property CsvZ As CsvData
        Get
            Return pCsvZ
        End Get
        Set(value As CsvData)
            pCsvZ = value
        End Set
    End Property

    Public Property CsvR As CsvData
        Get
            Return pCsvR
        End Get
        Set(value As CsvData)
            pCsvR = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the raw stored maximum with no rounding. Only the derived ErrorVelPc1X is formatted
    ''' to the configured decimal places.
    ''' </summary>
    Public Property VelMaxPc1X() As Double
        Get
            Return pVelMaxPc1X
        End Get
        Set(ByVal value As Double)
            pVelMaxPc1X = value
        End Set
    End Property

    Public Property VelMaxPc1Y() As Double
        Get
            Return pVelMaxPc1Y
        End Get
        Set(ByVal value As Double)
            pVelMaxPc1Y = value
        End Set
    End Property

    Public Property VelMaxPc1Z() As Double
        Get
            Return pVelMaxPc1Z
        End Get
        Set(ByVal value As Double)
            pVelMaxPc1Z = value
        End Set
    End Property

    Public Property VelMaxPc1R() As Double
        Get
            Return pVelMaxPc1R
        End Get
        Set(ByVal value As Double)
            pVelMaxPc1R = value
        End Set
    End Property

    ''' <summary>
    ''' The raw minimum paired with VelMaxPc1X. Nothing checks that it is not above the maximum.
    ''' </summary>
    Public Property VelMinPc1X() As Double
        Get
            Return pVelMinPc1X
        End Get
        Set(ByVal value As Double)
            pVelMinPc1X = value
        End Set
    End Property

    Public Property VelMinPc1Y() As Double
        Get
            Return pVelMinPc1Y
        End Get
        Set(ByVal value As Double)
            pVelMinPc1Y = value
        End Set
    End Property

    Public Property VelMinPc1Z() As Double
        Get
            Return pVelMinPc1Z
        End Get
        Set(ByVal value As Double)
            pVelMinPc1Z = value
        End Set
    End Property

    Public Property VelMinPc1R() As Double
        Get
            Return pVelMinPc1R
        End Get
        Set(ByVal value As Double)
            pVelMinPc1R = value
        End Set
    End Property

    ''' <summary>
    ''' Subtracts first and rounds the difference once. Example with 3 places: max 1.0004 and min
    ''' 0.9996 give 0.0008, which formats to "0.001" and reads as 0.001. Rounding each value first
    ''' would give 1.000 − 1.000 = 0.
    ''' </summary>
    Public ReadOnly Property ErrorVelPc1X() As Double
        Get
            ' If only one side has been set, the other is still 0. For instance, min 2.5 with no
            ' max gives −2.5. Likewise, a min above the max yields a negative result.
            Return CDbl(Format(pVelMaxPc1X - pVelMinPc1X, FormatValue))
        End Get
    End Property

    ''' <summary>
    ''' Same subtract-then-round rule as ErrorVelPc1X, using the Y pair.
    ''' </summary>
    Public ReadOnly Property ErrorVelPc1Y() As Double
        Get
            Return CDbl(Format(pVelMaxPc1Y - pVelMinPc1Y, FormatValue))
        End Get
    End Property

    ''' <summary>
    ''' Same subtract-then-round rule as ErrorVelPc1X, using the Z pair.
    ''' </summary>
    Public ReadOnly Property ErrorVelPc1Z() As Double
        Get
            Return CDbl(Format(pVelMaxPc1Z - pVelMinPc1Z, FormatValue))
        End Get
    End Property

    ''' <summary>
    ''' Same subtract-then-round rule as ErrorVelPc1X, using the R pair.
    ''' </summary>
    Public ReadOnly Property ErrorVelPc1R() As Double
        Get
            Return CDbl(Format(pVelMaxPc1R - pVelMinPc1R, FormatValue))
        End Get
    End Property

    ''' <summary>
    ''' Raw Nc1 velocity maximum for X. It is stored independently of the Pc1 values, and no
    ''' property combines the two groups.
    ''' </summary>
    Public Property VelMaxNc1X() As Double
        Get
            Return pVelMaxNc1X
        End Get
        Set(ByVal value As Double)
            pVelMaxNc1X = value
        End Set
    End Property

    Public Property VelMaxNc1Y() As Double
        Get
            Return pVelMaxNc1Y
        End Get
        Set(ByVal value As Double)
            pVelMaxNc1Y = value
        End Set
    End Property

    Public Property VelMaxNc1Z() As Double
        Get
            Return pVelMaxNc1Z
        End Get
        Set(ByVal value As Double)
            pVelMaxNc1Z = value
        End Set
    End Property

    Public Property VelMaxNc1R() As Double
        Get
            Return pVelMaxNc1R
        End Get
        Set(ByVal value As Double)
            pVelMaxNc1R = value
        End Set
    End Property

    ''' <summary>
    ''' Raw Nc1 velocity minimum for X, paired with VelMaxNc1X in ErrorVelNc1X.
    ''' </summary>
    Public Property VelMinNc1X() As Double
        Get
            Return pVelMinNc1X
        End Get
        Set(ByVal value As Double)
            pVelMinNc1X = value
        End Set
    End Property

    Public Property VelMinNc1Y() As Double
        Get
            Return pVelMinNc1Y
        End Get
        Set(ByVal value As Double)
            pVelMinNc1Y = value
        End Set
    End Property

    Public Property VelMinNc1Z() As Double
        Get
            Return pVelMinNc1Z
        End Get
        Set(ByVal value As Double)
            pVelMinNc1Z = value
        End Set
    End Property

    Public Property VelMinNc1R() As Double
        Get
            Return pVelMinNc1R
        End Get
        Set(ByVal value As Double)
            pVelMinNc1R = value
        End Set
    End Property

    ''' <summary>
    ''' Nc1 max minus min for X, rounded once after subtracting. With 2 places, 5.137 − 4.9 = 0.237,
    ''' which formats to "0.24" and reads as 0.24.
    ''' </summary>
    Public ReadOnly Property ErrorVelNc1X() As Double
        Get
            Return CDbl(Format(pVelMaxNc1X - pVelMinNc1X, FormatValue))
        End Get
    End Property

    Public ReadOnly Property ErrorVelNc1Y() As Double
        Get
            Return CDbl(Format(pVelMaxNc1Y - pVelMinNc1Y, FormatValue))
        End Get
    End Property

    Public ReadOnly Property ErrorVelNc1Z() As Double
        Get
            Return CDbl(Format(pVelMaxNc1Z - pVelMinNc1Z, FormatValue))
        End Get
    End Property

    Public ReadOnly Property ErrorVelNc1R() As Double
        Get
            Return CDbl(Format(pVelMaxNc1R - pVelMinNc1R, FormatValue))
        End Get
    End Property

    ''' <summary>
    ''' Raw Pc1 position maximum for X, returned exactly as stored.
    ''' </summary>
    Public Property PosMaxPc1X() As Double
        Get
            Return pPosMaxPc1X
        End Get
        Set(ByVal value As Double)
            pPosMaxPc1X = value
        End Set
    End Property

    Public Property PosMaxPc1Y() As Double
        Get
            Return pPosMaxPc1Y
        End Get
        Set(ByVal value As Double)
            pPosMaxPc1Y = value
        End Set
    End Property

    Public Property PosMaxPc1Z() As Double
        Get
            Return pPosMaxPc1Z
        End Get
        Set(ByVal value As Double)
            pPosMaxPc1Z = value
        End Set
    End Property

    Public Property PosMaxPc1R() As Double
        Get
            Return pPosMaxPc1R
        End Get
        Set(ByVal value As Double)
            pPosMaxPc1R = value
        End Set
    End Property

    ''' <summary>
    ''' Raw Pc1 position minimum for X, paired with PosMaxPc1X.
    ''' </summary>
    Public Property PosMinPc1X() As Double
        Get
            Return pPosMinPc1X
        End Get
        Set(ByVal value As Double)
            pPosMinPc1X = value
        End Set
    End Property

    Public Property PosMinPc1Y() As Double
        Get
            Return pPosMinPc1Y
        End Get
        Set(ByVal value As Double)
            pPosMinPc1Y = value
        End Set
    End Property

    Public Property PosMinPc1Z() As Double
        Get
            Return pPosMinPc1Z
        End Get
        Set(ByVal value As Double)
            pPosMinPc1Z = value
        End Set
    End Property

    Public Property PosMinPc1R() As Double
        Get
            Return pPosMinPc1R
        End Get
        Set(ByVal value As Double)
            pPosMinPc1R = value
        End Set
    End Property

    ''' <summary>
    ''' Position spread for X: the difference is taken on full-precision values and then rounded by
    ''' format-and-parse. With both fields unset the result is 0.
    ''' </summary>
    Public ReadOnly Property ErrorPosPc1X() As Double
        Get
            Return CDbl(Format(pPosMaxPc1X - pPosMinPc1X, FormatValue))
        End Get
    End Property

    Public ReadOnly Property ErrorPosPc1Y() As Double
        Get
            Return CDbl(Format(pPosMaxPc1Y - pPosMinPc1Y, FormatValue))
        End Get
    End Property

    Public ReadOnly Property ErrorPosPc1Z() As Double
        Get
            Return CDbl(Format(pPosMaxPc1Z - pPosMinPc1Z, FormatValue))
        End Get
    End Property

    Public ReadOnly Property ErrorPosPc1R() As Double
        Get
            Return CDbl(Format(pPosMaxPc1R - pPosMinPc1R, FormatValue))
        End Get
    End Property

    ''' <summary>
    ''' Raw Nc1 position maximum for X, the last of the four max/min groups.
    ''' </summary>
    Public Property PosMaxNc1X() As Double
        Get
            Return pPosMaxNc1X
        End Get
        Set(ByVal value As Double)
            pPosMaxNc1X = value
        End Set
    End Property

    Public Property PosMaxNc1Y() As Double
        Get
            Return pPosMaxNc1Y
        End Get
        Set(ByVal value As Double)
            pPosMaxNc1Y = value
        End Set
    End Property

    Public Property PosMaxNc1Z() As Double
        Get
            Return pPosMaxNc1Z
        End Get
        Set(ByVal value As Double)
            pPosMaxNc1Z = value
        End Set
    End Property

    Public Property PosMaxNc1R() As Double
        Get
            Return pPosMaxNc1R
        End Get
        Set(ByVal value As Double)
            pPosMaxNc1R = value
        End Set
    End Property

    ''' <summary>
    ''' Raw Nc1 position minimum for X, paired with PosMaxNc1X in ErrorPosNc1X.
    ''' </summary>
    Public Property PosMinNc1X() As Double
        Get
            Return pPosMinNc1X
        End Get
        Set(ByVal value As Double)
            pPosMinNc1X = value
        End Set
    End Property

    Public Property PosMinNc1Y() As Double
        Get
            Return pPosMinNc1Y
        End Get
        Set(ByVal value As Double)
            pPosMinNc1Y = value
        End Set
    End Property

    Public Property PosMinNc1Z() As Double
        Get
            Return pPosMinNc1Z
        End Get
        Set(ByVal value As Double)
            pPosMinNc1Z = value
        End Set
    End Property

    Public Property PosMinNc1R() As Double
        Get
            Return pPosMinNc1R
        End Get
        Set(ByVal value As Double)
            pPosMinNc1R = value
        End Set
    End Property


    ''' <summary>
    ''' Nc1 position spread for X, computed the same way as the other Error properties. Because the
    ''' setting is read on each access, two reads can differ if the setting changes in between.
    ''' </summary>
    Public ReadOnly Property ErrorPosNc1X() As Double
        Get
            Return CDbl(Format(pPosMaxNc1X - pPosMinNc1X, FormatValue))
        End Get
    End Property

    Public ReadOnly Property ErrorPosNc1Y() As Double
        Get
            Return CDbl(Format(pPosMaxNc1Y - pPosMinNc1Y, FormatValue))
        End Get
    End Property

    Public ReadOnly Property ErrorPosNc1Z() As Double
        Get
            Return CDbl(Format(pPosMaxNc1Z - pPosMinNc1Z, FormatValue))
        End Get
    End Property

    ''' <summary>
    ''' Last derived value: Nc1 position spread for R, following the same subtract-then-round rule
    ''' as every other Error property.
    ''' </summary>
    Public ReadOnly Property ErrorPosNc1R() As Double
        Get
            Return CDbl(Format(pPosMaxNc1R - pPosMinNc1R, FormatValue))
        End Get
    End Property

End Class
