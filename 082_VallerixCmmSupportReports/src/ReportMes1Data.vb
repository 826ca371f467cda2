''' <summary>
''' Holds the figures and attachments for one report: six linear and rotary motion values, velocity
''' and position images and CsvData for the X, Y, Z and R axes, and per-axis maximum and minimum
''' velocity and position readings in Pc1 and Nc1 groups. The motion values and every Error property
''' are rounded when read, through FormatValue, which takes its digit count from ServiceSettings on
''' each call. The precision in effect when a report reads the object, not when it was filled,
''' decides what is shown. Each Error property is computed from two backing fields at read time, so
''' both Max and Min should be set before reading. A field never assigned counts as 0.
''' </summary>
Public Class ReportMes1Data

#Region "Properties"
  ''' <summary>
  ''' Builds a custom numeric format of "#0." followed by one "0" per decimal place. With
  ''' DecimalPlacesTimeResponse set to 3 it gives "#0.000": at least one integer digit and exactly
  ''' three decimals. Nothing is cached, so a changed setting applies to the next read of any
  ''' rounded property.
  ''' </summary>
  Private ReadOnly Property FormatValue As String
    Get
      Dim digits As Integer = ServiceSettings.Default.DecimalPlacesTimeResponse
      ' Math.Max clamps a negative setting to zero, because New String with a negative count
      ' throws ArgumentOutOfRangeException.
      Return "#0." & New String("0"c, System.Math.Max(0, digits))
    End Get
  End Property
  ''' <summary>
  ''' The setter stores the unrounded value, and the getter rounds it on every read.
  ''' </summary>
  Public Property DistanceLinear As Double
      Get
        ' Format returns a String, which VB converts back to Double on return. With two decimals,
        ' 12.3456 becomes "12.35" and then 12.35. Format and the implicit conversion both follow
        ' the current culture, so the decimal separator survives the round trip.
        Return Format(pDistanceLinear, FormatValue)
      End Get
      Set(value As Double)
        ' Keeping the raw value means a later read under a different decimal setting rounds from
        ' the original number, not from an earlier rounded result.
        pDistanceLinear = value
      End Set
    End Property
    Private pDistanceLinear As Double
    ''' <summary>
    ''' Same store-raw, round-on-read pattern as DistanceLinear, with its own backing field.
    ''' </summary>
    Public Property DistanceRotary As Double
      Get
        Return Format(pDistanceRotary, FormatValue)
      End Get
      Set(value As Double)
        pDistanceRotary = value
      End Set
    End Property
    Private pDistanceRotary As Double
    ''' <summary>
    ''' Velocity pair for linear and rotary motion. Both are rounded on read in the same way as the
    ''' distances.
    ''' </summary>
    Public Property VelocityLinear As Double
      Get
        Return Format(pVelocityLinear, FormatValue)
      End Get
      Set(value As Double)
        pVelocityLinear = value
      End Set
    End Property
    Private pVelocityLinear As Double
    Public Property VelocityRotary As Double
      Get
        Return Format(pVelocityRotary, FormatValue)
      End Get
      Set(value As Double)
        pVelocityRotary = value
      End Set
    End Property
    Private pVelocityRotary As Double
    ''' <summary>
    ''' Acceleration pair, rounded on read like the distance and velocity values above.
    ''' </summary>
    Public Property AccelerationLinear As Double
      Get
        Return Format(pAccelerationLinear, FormatValue)
      End Get
      Set(value As Double)
        pAccelerationLinear = value
      End Set
    End Property
    Private pAccelerationLinear As Double
    Public Property AccelerationRotary As Double
      Get
        Return Format(pAccelerationRotary, FormatValue)
      End Get
      Set(value As Double)
        pAccelerationRotary = value
      End Set
    End Property
    Private pAccelerationRotary As Double

    ''' <summary>
    ''' One velocity image per axis (X, Y, Z, R). The class keeps whatever reference is assigned,
    ''' does not dispose it, and returns Nothing until one is set.
    ''' </summary>
    Public Property VelImageX As Image
      Get
        Return pVelImageX
      End Get
      Set(value As Image)
        pVelImageX = value
      End Set
    End Property
    Private pVelImageX As Image
    Public Property VelImageY As Image
      Get
        Return pVelImageY
      End Get
      Set(value As Image)
        pVelImageY = value
      End Set
    End Property
    Private pVelImageY As Image
    Public Property VelImageZ As Image
      Get
        Return pVelImageZ
      End Get
      Set(value As Image)
        pVelImageZ = value
      End Set
    End Property
    Private pVelImageZ As Image
    Public Property VelImageR As Image
      Get
        Return pVelImageR
      End Get
      Set(value As Image)
        pVelImageR = value
      End Set
    End Property
    Private pVelImageR As Image

    ''' <summary>
    ''' One position image per axis, with the same handling as the velocity images: stored by
    ''' reference, not disposed here, Nothing until set.
    ''' </summary>
    Public Property PosImageX As Image
      Get
        Return pPosImageX
      End Get
      Set(value As Image)
        pPosImageX = value
      End Set
    End Property
    Private pPosImageX As Image
    Public Property PosImageY As Image
      Get
        Return pPosImageY
      End Get
      Set(value As Image)
        pPosImageY = value
      End Set
    End Property
    Private pPosImageY As Image
    Public Property PosImageZ As Image
      Get
        Return pPosImageZ
      End Get
      Set(value As Image)
        pPosImageZ = value
      End Set
    End Property
    Private pPosImageZ As Image
    Public Property PosImageR As Image
      Get
        Return pPosImageR
      End Get
      Set(value As Image)
        pPosImageR = value
      End Set
    End Property
    Private pPosImageR As Image

    ''' <summary>
    ''' One CsvData per axis. Nothing in this class validates or fills them, so each stays Nothing
    ''' until a caller assigns it.
    ''' </summary>
    Public Property CsvX As CsvData
      Get
        Return pCsvX
      End Get
      Set(value As CsvData)
        pCsvX = value
      End Set
    End Property
    Private pCsvX As CsvData
    Public Property CsvY As CsvData
      Get
        Return pCsvY
      End Get
      Set(value As CsvData)
        pCsvY = value
      End Set
    End Property
    Private pCsvY As CsvData
    Public Property CsvZ As CsvData
      Get
        Return pCsvZ
      End Get
      Set(value As CsvData)
        pCsvZ = value
      End Set
    End Property
    Private pCsvZ As CsvData
    Public Property CsvR As CsvData
      Get
        Return pCsvR
      End Get
      Set(value As CsvData)
        pCsvR = value
      End Set
    End Property
    Private pCsvR As CsvData

    ''' <summary>
    ''' Velocity maxima for the Pc1 group, stored and returned unrounded. Only the derived Error
    ''' properties apply FormatValue.
    ''' </summary>
    Public Property VelMaxPc1X As Double
      Get
        Return pVelMaxPc1X
      End Get
      Set(value As Double)
        pVelMaxPc1X = value
      End Set
    End Property
    Private pVelMaxPc1X As Double
    Public Property VelMaxPc1Y As Double
      Get
        Return pVelMaxPc1Y
      End Get
      Set(value As Double)
        pVelMaxPc1Y = value
      End Set
    End Property
    Private pVelMaxPc1Y As Double
    Public Property VelMaxPc1Z As Double
      Get
        Return pVelMaxPc1Z
      End Get
      Set(value As Double)
        pVelMaxPc1Z = value
      End Set
    End Property
    Private pVelMaxPc1Z As Double
    Public Property VelMaxPc1R As Double
      Get
        Return pVelMaxPc1R
      End Get
      Set(value As Double)
        pVelMaxPc1R = value
      End Set
    End Property
    Private pVelMaxPc1R As Double
    ''' <summary>
    ''' Velocity minima for the Pc1 group. Nothing checks that a minimum does not exceed its
    ''' matching maximum.
    ''' </summary>
    Public Property VelMinPc1X As Double
      Get
        Return pVelMinPc1X
      End Get
      Set(value As Double)
        pVelMinPc1X = value
      End Set
    End Property
    Private pVelMinPc1X As Double
    Public Property VelMinPc1Y As Double
      Get
        Return pVelMinPc1Y
      End Get
      Set(value As Double)
        pVelMinPc1Y = value
      End Set
    End Property
    Private pVelMinPc1Y As Double
    Public Property VelMinPc1Z As Double
      Get
        Return pVelMinPc1Z
      End Get
      Set(value As Double)
        pVelMinPc1Z = value
      End Set
    End Property
    Private pVelMinPc1Z As Double
    Public Property VelMinPc1R As Double
      Get
        Return pVelMinPc1R
      End Get
      Set(value As Double)
        pVelMinPc1R = value
      End Set
    End Property
    Private pVelMinPc1R As Double
    ''' <summary>
    ''' Spread of the Pc1 X velocity, computed as max minus min and then rounded. With 2 decimals, a
    ''' max of 10.5 and a min of 9.87 give 0.6300000000000008, formatted as "0.63" and returned as
    ''' 0.63. No Abs is applied, so a minimum above the maximum yields a negative spread.
    ''' </summary>
    Public ReadOnly Property ErrorVelPc1X As Double
      Get
        ' The subtraction reads the backing fields directly, so it always uses the unrounded
        ' stored readings.
        Return Format(pVelMaxPc1X - pVelMinPc1X, FormatValue)
      End Get
    End Property
    Public ReadOnly Property ErrorVelPc1Y As Double
      Get
        Return Format(pVelMaxPc1Y - pVelMinPc1Y, FormatValue)
      End Get
    End Property
    Public ReadOnly Property ErrorVelPc1Z As Double
      Get
        Return Format(pVelMaxPc1Z - pVelMinPc1Z, FormatValue)
      End Get
    End Property
    Public ReadOnly Property ErrorVelPc1R As Double
      Get
        Return Format(pVelMaxPc1R - pVelMinPc1R, FormatValue)
      End Get
    End Property
    ''' <summary>
    ''' The Nc1 velocity maxima have their own fields, separate from Pc1. Setting a Pc1 value never
    ''' changes an Nc1 spread, and the reverse is also true.
    ''' </summary>
    Public Property VelMaxNc1X As Double
      Get
        Return pVelMaxNc1X
      End Get
      Set(value As Double)
        pVelMaxNc1X = value
      End Set
    End Property
    Private pVelMaxNc1X As Double
    Public Property VelMaxNc1Y As Double
      Get
        Return pVelMaxNc1Y
      End Get
      Set(value As Double)
        pVelMaxNc1Y = value
      End Set
    End Property
    Private pVelMaxNc1Y As Double
    Public Property VelMaxNc1Z As Double
      Get
        Return pVelMaxNc1Z
      End Get
      Set(value As Double)
        pVelMaxNc1Z = value
      End Set
    End Property
    Private pVelMaxNc1Z As Double
    Public Property VelMaxNc1R As Double
      Get
        Return pVelMaxNc1R
      End Get
      Set(value As Double)
        pVelMaxNc1R = value
      End Set
    End Property
    Private pVelMaxNc1R As Double
    ''' <summary>
    ''' Nc1 velocity minima, the subtrahends for the ErrorVelNc1 properties below.
    ''' </summary>
    Public Property VelMinNc1X As Double
      Get
        Return pVelMinNc1X
      End Get
      Set(value As Double)
        pVelMinNc1X = value
      End Set
    End Property
    Private pVelMinNc1X As Double
    Public Property VelMinNc1Y As Double
      Get
        Return pVelMinNc1Y
      End Get
      Set(value As Double)
        pVelMinNc1Y = value
      End Set
    End Property
    Private pVelMinNc1Y As Double
    Public Property VelMinNc1Z As Double
      Get
        Return pVelMinNc1Z
      End Get
      Set(value As Double)
        pVelMinNc1Z = value
      End Set
    End Property
    Private pVelMinNc1Z As Double
    Public Property VelMinNc1R As Double
      Get
        Return pVelMinNc1R
      End Get
      Set(value As Double)
        pVelMinNc1R = value
      End Set
    End Property
    Private pVelMinNc1R As Double
    ''' <summary>
    ''' Nc1 velocity spread per axis, computed like the Pc1 one: max minus min, then rounded to the
    ''' configured decimals.
    ''' </summary>
    Public ReadOnly Property ErrorVelNc1X As Double
      Get
        Return Format(pVelMaxNc1X - pVelMinNc1X, FormatValue)
      End Get
    End Property
    Public ReadOnly Property ErrorVelNc1Y As Double
      Get
        Return Format(pVelMaxNc1Y - pVelMinNc1Y, FormatValue)
      End Get
    End Property
    Public ReadOnly Property ErrorVelNc1Z As Double
      Get
        Return Format(pVelMaxNc1Z - pVelMinNc1Z, FormatValue)
      End Get
    End Property
    Public ReadOnly Property ErrorVelNc1R As Double
      Get
        Return Format(pVelMaxNc1R - pVelMinNc1R, FormatValue)
      End Get
    End Property
    ''' <summary>
    ''' Position readings follow the same Max/Min/Error layout as velocity, again split into
    ''' independent Pc1 and Nc1 groups per axis.
    ''' </summary>
    Public Property PosMaxPc1X As Double
      Get
        Return pPosMaxPc1X
      End Get
      Set(value As Double)
        pPosMaxPc1X = value
      End Set
    End Property
    Private pPosMaxPc1X As Double
    Public Property PosMaxPc1Y As Double
      Get
        Return pPosMaxPc1Y
      End Get
      Set(value As Double)
        pPosMaxPc1Y = value
      End Set
    End Property
    Private pPosMaxPc1Y As Double
    Public Property PosMaxPc1Z As Double
      Get
        Return pPosMaxPc1Z
      End Get
      Set(value As Double)
        pPosMaxPc1Z = value
      End Set
    End Property
    Private pPosMaxPc1Z As Double
    Public Property PosMaxPc1R As Double
      Get
        Return pPosMaxPc1R
      End Get
      Set(value As Double)
        pPosMaxPc1R = value
      End Set
    End Property
    Private pPosMaxPc1R As Double
    ''' <summary>
    ''' Pc1 position minima. An unset minimum stays 0, so the spread then equals the maximum.
    ''' </summary>
    Public Property PosMinPc1X As Double
      Get
        Return pPosMinPc1X
      End Get
      Set(value As Double)
        pPosMinPc1X = value
      End Set
    End Property
    Private pPosMinPc1X As Double
    Public Property PosMinPc1Y As Double
      Get
        Return pPosMinPc1Y
      End Get
      Set(value As Double)
        pPosMinPc1Y = value
      End Set
    End Property
    Private pPosMinPc1Y As Double
    Public Property PosMinPc1Z As Double
      Get
        Return pPosMinPc1Z
      End Get
      Set(value As Double)
        pPosMinPc1Z = value
      End Set
    End Property
    Private pPosMinPc1Z As Double
    Public Property PosMinPc1R As Double
      Get
        Return pPosMinPc1R
      End Get
      Set(value As Double)
        pPosMinPc1R = value
      End Set
    End Property
    Private pPosMinPc1R As Double
    ''' <summary>
    ''' With 3 decimals, a PosMaxPc1X of 0.12345 and an unset PosMinPc1X give 0.12345 - 0, which
    ''' reads as 0.123.
    ''' </summary>
    Public ReadOnly Property ErrorPosPc1X As Double
      Get
        Return Format(pPosMaxPc1X - pPosMinPc1X, FormatValue)
      End Get
    End Property
    Public ReadOnly Property ErrorPosPc1Y As Double
      Get
        Return Format(pPosMaxPc1Y - pPosMinPc1Y, FormatValue)
      End Get
    End Property
    Public ReadOnly Property ErrorPosPc1Z As Double
      Get
        Return Format(pPosMaxPc1Z - pPosMinPc1Z, FormatValue)
      End Get
    End Property
    Public ReadOnly Property ErrorPosPc1R As Double
      Get
        Return Format(pPosMaxPc1R - pPosMinPc1R, FormatValue)
      End Get
    End Property
    ''' <summary>
    ''' Nc1 position maxima, unrounded like every other Max/Min property.
    ''' </summary>
    Public Property PosMaxNc1X As Double
      Get
        Return pPosMaxNc1X
      End Get
      Set(value As Double)
        pPosMaxNc1X = value
      End Set
    End Property
    Private pPosMaxNc1X As Double
    Public Property PosMaxNc1Y As Double
      Get
        Return pPosMaxNc1Y
      End Get
      Set(value As Double)
        pPosMaxNc1Y = value
      End Set
    End Property
    Private pPosMaxNc1Y As Double
    Public Property PosMaxNc1Z As Double
      Get
        Return pPosMaxNc1Z
      End Get
      Set(value As Double)
        pPosMaxNc1Z = value
      End Set
    End Property
    Private pPosMaxNc1Z As Double
    Public Property PosMaxNc1R As Double
      Get
        Return pPosMaxNc1R
      End Get
      Set(value As Double)
        pPosMaxNc1R = value
      End Set
    End Property
    Private pPosMaxNc1R As Double
    ''' <summary>
    ''' Nc1 position minima, paired by axis with the maxima above.
    ''' </summary>
    Public Property PosMinNc1X As Double
      Get
        Return pPosMinNc1X
      End Get
      Set(value As Double)
        pPosMinNc1X = value
      End Set
    End Property
    Private pPosMinNc1X As Double
    Public Property PosMinNc1Y As Double
      Get
        Return pPosMinNc1Y
      End Get
      Set(value As Double)
        pPosMinNc1Y = value
      End Set
    End Property
    Private pPosMinNc1Y As Double
    Public Property PosMinNc1Z As Double
      Get
        Return pPosMinNc1Z
      End Get
      Set(value As Double)
        pPosMinNc1Z = value
      End Set
    End Property
    Private pPosMinNc1Z As Double
    Public Property PosMinNc1R As Double
      Get
        Return pPosMinNc1R
      End Get
      Set(value As Double)
        pPosMinNc1R = value
      End Set
    End Property
    Private pPosMinNc1R As Double
    ''' <summary>
    ''' Nc1 position spread, max minus min, rounded on each read with the current setting.
    ''' </summary>
    Public ReadOnly Property ErrorPosNc1X As Double
      Get
        Return Format(pPosMaxNc1X - pPosMinNc1X, FormatValue)
      End Get
    End Property
    Public ReadOnly Property ErrorPosNc1Y As Double
      Get
        Return Format(pPosMaxNc1Y - pPosMinNc1Y, FormatValue)
      End Get
    End Property
    Public ReadOnly Property ErrorPosNc1Z As Double
      Get
        Return Format(pPosMaxNc1Z - pPosMinNc1Z, FormatValue)
      End Get
    End Property
    ''' <summary>
    ''' The R axis spread uses the same formula. Every Error property recomputes on each read and
    ''' stores nothing.
    ''' </summary>
    Public ReadOnly Property ErrorPosNc1R As Double
      Get
        Return Format(pPosMaxNc1R - pPosMinNc1R, FormatValue)
      End Get
    End Property
#End Region

End Class
