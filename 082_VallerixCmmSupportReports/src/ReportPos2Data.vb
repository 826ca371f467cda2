' Collects the results of one position and velocity test run for a report, one value or object per
' axis suffix X, Y, Z and R. Callers store raw measurements, chart images and CsvData objects
' through the setters, and the report reads them back through the getters. The distance, velocity
' and acceleration getters and every Error property round the value when it is read, using
' FormatValue. FormatValue reads ServiceSettings.Default.DecimalPlacesTimeResponse on each call,
' so a changed setting takes effect on the next read without any value being stored again. The max
' and min properties and the image and CsvData properties return exactly what was stored.
Imports Vallerix.Cmm.Support.Forms
Imports Vallerix.Cmm.Support.Wizzard.PerformanceTests

Public Class ReportPos2Data


    ''' <summary>
    ''' Holds the unrounded value. Only the DistanceLinear getter rounds, so a value that is set and
    ''' then read back can come out as a different number.
    ''' </summary>
    Private pDistanceLinear As Double

    ''' <summary>
    ''' Builds a custom numeric format string with one required integer digit and as many required
    ''' decimal digits as the setting asks for. For example, a setting of 3 gives "#0.000", so 0.5
    ''' formats as "0.500".
    ''' </summary>
    Private ReadOnly Property FormatValue() As String
        Get
            ' Math.Max clamps a negative setting to zero, because New String rejects a negative
            ' count. The "0" string is narrowed to its Char to supply the repeated digit.
            Return "#0." & New String("0", System.Math.Max(0, ServiceSettings.Default.DecimalPlacesTimeResponse))
        End Get
    End Property

    Property DistanceLinear As Double
        Get
            ' Format returns a String, which is converted back to Double for the return value, so
            ' the net effect is rounding to the configured places. With 2 places, 1.23456 becomes
            ' "1.23" and then 1.23, and 0.004 becomes "0.00" and then 0.
            Return Format(pDistanceLinear, FormatValue)
        End Get
        Set(value As Double)
            pDistanceLinear = value
        End Set
    End Property

    Private pDistanceRotary As Double

    ''' <summary>
    ''' Follows the same store-raw, round-on-read pattern as DistanceLinear, as do the velocity and
    ''' acceleration properties below.
    ''' </summary>
    Property DistanceRotary As Double
        Get
            Return Format(pDistanceRotary, FormatValue)
        End Get
        Set(value As Double)
            pDistanceRotary = value
        End Set
    End Property

    Private pVelocityLinear As Double

    ''' <summary>
    ''' A rounded read is returned as a Double, not a String, so consumers receive the rounded
    ''' number rather than fixed-width text. For example, "2.50" comes back as 2.5.
    ''' </summary>
    Property VelocityLinear As Double
        Get
            Return Format(pVelocityLinear, FormatValue)
        End Get
        Set(value As Double)
            pVelocityLinear = value
        End Set
    End Property

    Private pVelocityRotary As Double

    Property VelocityRotary As Double
        Get
            Return Format(pVelocityRotary, FormatValue)
        End Get
        Set(value As Double)
            pVelocityRotary = value
        End Set
    End Property

    Private pAccelerationLinear As Double

    ''' <summary>
    ''' Both acceleration getters round with the same FormatValue as the time-response figures.
    ''' There is no separate precision setting for acceleration.
    ''' </summary>
    Property AccelerationLinear As Double
        Get
            Return Format(pAccelerationLinear, FormatValue)
        End Get
        Set(value As Double)
            pAccelerationLinear = value
        End Set
    End Property


    Private pAccelerationRotary As Double

    Property AccelerationRotary As Double
        Get
            Return Format(pAccelerationRotary, FormatValue)
        End Get
        Set(value As Double)
            pAccelerationRotary = value
        End Set
    End Property

    'velocity Type
    Private pVelImageX As Image
    ''' <summary>
    ''' Holds one velocity chart image per axis. The getter returns the same reference the setter
    ''' received, so the caller and this object share one Image instance. Each image is Nothing
    ''' until it is set.
    ''' </summary>
    Property VelImageX As Image
        Get
            Return pVelImageX
        End Get
        Set(value As Image)
            pVelImageX = value
        End Set
    End Property

    Private pVelImageY As Image
    Property VelImageY As Image
        Get
            Return pVelImageY
        End Get
        Set(value As Image)
            pVelImageY = value
        End Set
    End Property

    Private pVelImageZ As Image
    Property VelImageZ As Image
        Get
            Return pVelImageZ
        End Get
        Set(value As Image)
            pVelImageZ = value
        End Set
    End Property

    Private pVelImageR As Image
    Property VelImageR As Image
        Get
            Return pVelImageR
        End Get
        Set(value As Image)
            pVelImageR = value
        End Set
    End Property


    'Position Response
    Private pPosImageX As Image
    ''' <summary>
    ''' Holds the position-response chart images per axis. They are stored and returned unchanged,
    ''' the same way as the velocity images.
    ''' </summary>
    Property PosImageX As Image
        Get
            Return pPosImageX
        End Get
        Set(value As Image)
            pPosImageX = value
        End Set
    End Property

    Private pPosImageY As Image
    Property PosImageY As Image
        Get
            Return pPosImageY
        End Get
        Set(value As Image)
            pPosImageY = value
        End Set
    End Property

    Private pPosImageZ As Image
    Property PosImageZ As Image
        Get
            Return pPosImageZ
        End Get
        Set(value As Image)
            pPosImageZ = value
        End Set
    End Property

    Private pPosImageR As Image
    Property PosImageR As Image
        Get
            Return pPosImageR
        End Get
        Set(value As Image)
            pPosImageR = value
        End Set
    End Property

    ''' <summary>
    ''' Holds one CsvData object per axis, kept as given. No other member of this class reads from
    ''' them.
    ''' </summary>
    Private pCsvX As CsvData
    Property CsvX As CsvData
        Get
            Return pCsvX
        End Get
        Set(value As CsvData)
            pCsvX = value
        End Set
    End Property

    Private pCsvY As CsvData
    Property CsvY As CsvData
        Get
            Return pCsvY
        End Get
        Set(value As CsvData)
            pCsvY = value
        End Set
    End Property

    Private pCsvZ As CsvData
    Property CsvZ As CsvData
        Get
            Return pCsvZ
        End Get
        Set(value As CsvData)
            pCsvZ = value
        End Set
    End Property

    Private pCsvR As CsvData
    Property CsvR As CsvData
        Get
            Return pCsvR
        End Get
        Set(value As CsvData)
            pCsvR = value
        End Set
    End Property

    ''' <summary>
    ''' Holds the maximum of the Pc1 velocity set per axis. These properties and the matching Min
    ''' properties return the stored value unrounded, unlike DistanceLinear and the other measured
    ''' values above.
    ''' </summary>
    Private pVelMaxPc1X As Double
    Property VelMaxPc1X() As Double
        Get
            Return pVelMaxPc1X
        End Get
        Set(ByVal value As Double)
            pVelMaxPc1X = value
        End Set
    End Property

    Private pVelMaxPc1Y As Double
    Property VelMaxPc1Y() As Double
        Get
            Return pVelMaxPc1Y
        End Get
        Set(ByVal value As Double)
            pVelMaxPc1Y = value
        End Set
    End Property

    Private pVelMaxPc1Z As Double
    Property VelMaxPc1Z() As Double
        Get
            Return pVelMaxPc1Z
        End Get
        Set(ByVal value As Double)
            pVelMaxPc1Z = value
        End Set
    End Property

    Private pVelMaxPc1R As Double
    Property VelMaxPc1R() As Double
        Get
            Return pVelMaxPc1R
        End Get
        Set(ByVal value As Double)
            pVelMaxPc1R = value
        End Set
    End Property

    ''' <summary>
    ''' An unset Double defaults to 0. Until a Min is set, the matching ErrorVelPc1 property
    ''' therefore reports the Max value itself.
    ''' </summary>
    Private pVelMinPc1X As Double
    Property VelMinPc1X() As Double
        Get
            Return pVelMinPc1X
        End Get
        Set(ByVal value As Double)
            pVelMinPc1X = value
        End Set
    End Property

    Private pVelMinPc1Y As Double
    Property VelMinPc1Y() As Double
        Get
            Return pVelMinPc1Y
        End Get
        Set(ByVal value As Double)
            pVelMinPc1Y = value
        End Set
    End Property

    Private pVelMinPc1Z As Double
    Property VelMinPc1Z() As Double
        Get
            Return pVelMinPc1Z
        End Get
        Set(ByVal value As Double)
            pVelMinPc1Z = value
        End Set
    End Property

    Private pVelMinPc1R As Double
    Property VelMinPc1R() As Double
        Get
            Return pVelMinPc1R
        End Get
        Set(ByVal value As Double)
            pVelMinPc1R = value
        End Set
    End Property

    ''' <summary>
    ''' Subtracts the raw Min from the raw Max and only then rounds. The result can therefore differ
    ''' from the difference of two rounded values. With 2 places, 0.006 - 0.004 = 0.002 reads as 0,
    ''' whereas rounding each first would give 0.01 - 0.00 = 0.01. If Min exceeds Max the result is
    ''' negative, because no ordering is checked.
    ''' </summary>
    ReadOnly Property ErrorVelPc1X() As Double
        Get
            Return Format(pVelMaxPc1X - pVelMinPc1X, FormatValue)
        End Get
    End Property

    ReadOnly Property ErrorVelPc1Y() As Double
        Get
            Return Format(pVelMaxPc1Y - pVelMinPc1Y, FormatValue)
        End Get
    End Property

    ReadOnly Property ErrorVelPc1Z() As Double
        Get
            Return Format(pVelMaxPc1Z - pVelMinPc1Z, FormatValue)
        End Get
    End Property

    ReadOnly Property ErrorVelPc1R() As Double
        Get
            Return Format(pVelMaxPc1R - pVelMinPc1R, FormatValue)
        End Get
    End Property

    ''' <summary>
    ''' Holds the Nc1 velocity max and min pairs, built the same way as the Pc1 set. They feed the
    ''' ErrorVelNc1 properties below.
    ''' </summary>
    Private pVelMaxNc1X As Double
    Property VelMaxNc1X() As Double
        Get
            Return pVelMaxNc1X
        End Get
        Set(ByVal value As Double)
            pVelMaxNc1X = value
        End Set
    End Property

    Private pVelMaxNc1Y As Double
    Property VelMaxNc1Y() As Double
        Get
            Return pVelMaxNc1Y
        End Get
        Set(ByVal value As Double)
            pVelMaxNc1Y = value
        End Set
    End Property

    Private pVelMaxNc1Z As Double
    Property VelMaxNc1Z() As Double
        Get
            Return pVelMaxNc1Z
        End Get
        Set(ByVal value As Double)
            pVelMaxNc1Z = value
        End Set
    End Property

    Private pVelMaxNc1R As Double
    Property VelMaxNc1R() As Double
        Get
            Return pVelMaxNc1R
        End Get
        Set(ByVal value As Double)
            pVelMaxNc1R = value
        End Set
    End Property

    Private pVelMinNc1X As Double
    Property VelMinNc1X() As Double
        Get
            Return pVelMinNc1X
        End Get
        Set(ByVal value As Double)
            pVelMinNc1X = value
        End Set
    End Property

    Private pVelMinNc1Y As Double
    Property VelMinNc1Y() As Double
        Get
            Return pVelMinNc1Y
        End Get
        Set(ByVal value As Double)
            pVelMinNc1Y = value
        End Set
    End Property

    Private pVelMinNc1Z As Double
    Property VelMinNc1Z() As Double
        Get
            Return pVelMinNc1Z
        End Get
        Set(ByVal value As Double)
            pVelMinNc1Z = value
        End Set
    End Property

    Private pVelMinNc1R As Double
    Property VelMinNc1R() As Double
        Get
            Return pVelMinNc1R
        End Get
        Set(ByVal value As Double)
            pVelMinNc1R = value
        End Set
    End Property

    ''' <summary>
    ''' Applies the same subtract-then-round rule as ErrorVelPc1X to the Nc1 velocity pair. Nothing
    ''' is cached, so the value is recomputed from the current fields and the current setting on
    ''' every read.
    ''' </summary>
    ReadOnly Property ErrorVelNc1X() As Double
        Get
            Return Format(pVelMaxNc1X - pVelMinNc1X, FormatValue)
        End Get
    End Property

    ReadOnly Property ErrorVelNc1Y() As Double
        Get
            Return Format(pVelMaxNc1Y - pVelMinNc1Y, FormatValue)
        End Get
    End Property

    ReadOnly Property ErrorVelNc1Z() As Double
        Get
            Return Format(pVelMaxNc1Z - pVelMinNc1Z, FormatValue)
        End Get
    End Property

    ReadOnly Property ErrorVelNc1R() As Double
        Get
            Return Format(pVelMaxNc1R - pVelMinNc1R, FormatValue)
        End Get
    End Property

    ''' <summary>
    ''' Holds the position counterparts of the velocity max and min pairs. They are stored raw and
    ''' not rounded on read.
    ''' </summary>
    Private pPosMaxPc1X As Double
    Property PosMaxPc1X() As Double
        Get
            Return pPosMaxPc1X
        End Get
        Set(ByVal value As Double)
            pPosMaxPc1X = value
        End Set
    End Property

    Private pPosMaxPc1Y As Double
    Property PosMaxPc1Y() As Double
        Get
            Return pPosMaxPc1Y
        End Get
        Set(ByVal value As Double)
            pPosMaxPc1Y = value
        End Set
    End Property

    Private pPosMaxPc1Z As Double
    Property PosMaxPc1Z() As Double
        Get
            Return pPosMaxPc1Z
        End Get
        Set(ByVal value As Double)
            pPosMaxPc1Z = value
        End Set
    End Property

    Private pPosMaxPc1R As Double
    Property PosMaxPc1R() As Double
        Get
            Return pPosMaxPc1R
        End Get
        Set(ByVal value As Double)
            pPosMaxPc1R = value
        End Set
    End Property

    ''' <summary>
    ''' Holds the Pc1 position minimums. PosMinPc1X pairs with PosMaxPc1X in ErrorPosPc1X, and
    ''' likewise for Y, Z and R.
    ''' </summary>
    Private pPosMinPc1X As Double
    Property PosMinPc1X() As Double
        Get
            Return pPosMinPc1X
        End Get
        Set(ByVal value As Double)
            pPosMinPc1X = value
        End Set
    End Property

    Private pPosMinPc1Y As Double
    Property PosMinPc1Y() As Double
        Get
            Return pPosMinPc1Y
        End Get
        Set(ByVal value As Double)
            pPosMinPc1Y = value
        End Set
    End Property

    Private pPosMinPc1Z As Double
    Property PosMinPc1Z() As Double
        Get
            Return pPosMinPc1Z
        End Get
        Set(ByVal value As Double)
            pPosMinPc1Z = value
        End Set
    End Property

    Private pPosMinPc1R As Double
    Property PosMinPc1R() As Double
        Get
            Return pPosMinPc1R
        End Get
        Set(ByVal value As Double)
            pPosMinPc1R = value
        End Set
    End Property

    ''' <summary>
    ''' Gives the Pc1 position spread per axis. For example, with 1 decimal place, a max of 2.5 and
    ''' a min of 1.2 give a raw difference just under 1.3 in floating point, which formats as "1.3"
    ''' and returns 1.3.
    ''' </summary>
    ReadOnly Property ErrorPosPc1X() As Double
        Get
            Return Format(pPosMaxPc1X - pPosMinPc1X, FormatValue)
        End Get
    End Property

    ReadOnly Property ErrorPosPc1Y() As Double
        Get
            Return Format(pPosMaxPc1Y - pPosMinPc1Y, FormatValue)
        End Get
    End Property

    ReadOnly Property ErrorPosPc1Z() As Double
        Get
            Return Format(pPosMaxPc1Z - pPosMinPc1Z, FormatValue)
        End Get
    End Property

    ReadOnly Property ErrorPosPc1R() As Double
        Get
            Return Format(pPosMaxPc1R - pPosMinPc1R, FormatValue)
        End Get
    End Property

    ''' <summary>
    ''' Holds the Nc1 position max and min pairs. Each one feeds the ErrorPosNc1 property for the
    ''' same axis.
    ''' </summary>
    Private pPosMaxNc1X As Double
    Property PosMaxNc1X() As Double
        Get
            Return pPosMaxNc1X
        End Get
        Set(ByVal value As Double)
            pPosMaxNc1X = value
        End Set
    End Property

    Private pPosMaxNc1Y As Double
    Property PosMaxNc1Y() As Double
        Get
            Return pPosMaxNc1Y
        End Get
        Set(ByVal value As Double)
            pPosMaxNc1Y = value
        End Set
    End Property

    Private pPosMaxNc1Z As Double
    Property PosMaxNc1Z() As Double
        Get
            Return pPosMaxNc1Z
        End Get
        Set(ByVal value As Double)
            pPosMaxNc1Z = value
        End Set
    End Property

    Private pPosMaxNc1R As Double
    Property PosMaxNc1R() As Double
        Get
            Return pPosMaxNc1R
        End Get
        Set(ByVal value As Double)
            pPosMaxNc1R = value
        End Set
    End Property

    Private pPosMinNc1X As Double
    Property PosMinNc1X() As Double
        Get
            Return pPosMinNc1X
        End Get
        Set(ByVal value As Double)
            pPosMinNc1X = value
        End Set
    End Property

    Private pPosMinNc1Y As Double
    Property PosMinNc1Y() As Double
        Get
            Return pPosMinNc1Y
        End Get
        Set(ByVal value As Double)
            pPosMinNc1Y = value
        End Set
    End Property

    Private pPosMinNc1Z As Double
    Property PosMinNc1Z() As Double
        Get
            Return pPosMinNc1Z
        End Get
        Set(ByVal value As Double)
            pPosMinNc1Z = value
        End Set
    End Property

    Private pPosMinNc1R As Double
    Property PosMinNc1R() As Double
        Get
            Return pPosMinNc1R
        End Get
        Set(ByVal value As Double)
            pPosMinNc1R = value
        End Set
    End Property

    ''' <summary>
    ''' Every ErrorPosNc1 property reaches ServiceSettings through FormatValue, so each read also
    ''' reads the current setting.
    ''' </summary>
    ReadOnly Property ErrorPosNc1X() As Double
        Get
            Return Format(pPosMaxNc1X - pPosMinNc1X, FormatValue)
        End Get
    End Property

    ReadOnly Property ErrorPosNc1Y() As Double
        Get
            Return Format(pPosMaxNc1Y - pPosMinNc1Y, FormatValue)
        End Get
    End Property

    ReadOnly Property ErrorPosNc1Z() As Double
        Get
            Return Format(pPosMaxNc1Z - pPosMinNc1Z, FormatValue)
        End Get
    End Property

    ''' <summary>
    ''' As with every Error property, a decimal-places setting of zero rounds the spread to a whole
    ''' number. For example, a raw spread of 0.6 is read back as 1.
    ''' </summary>
    ReadOnly Property ErrorPosNc1R() As Double
        Get
            Return Format(pPosMaxNc1R - pPosMinNc1R, FormatValue)
        End Get
    End Property

End Class
