' Holds the data for one report: speed and position readings for four groups suffixed X, Y, Z and
' R, plus a chart Image and a CsvData per suffix, all as plain settable properties. The only
' values it computes are the Error* properties and the three Velocity* getters. The Error*
' properties subtract a Min field from the matching Max field each time they are read. All of
' these pass their number through Format using the pattern from FormatValue, then turn the
' resulting String back into a Double, so callers get it rounded to the configured number of
' decimal places. Every numeric field starts at zero and nothing is cached, so Max and Min values
' must be set before the matching Error property means anything.
Imports System.Drawing
Imports Vallerix.Cmm.Support.Toolbox.Chart
''' <summary>
''' Class that merges the information for Position and Measurements
''' </summary>
Public Class ReportPosMesData

#Region "declarations"

    ''' <summary>
    ''' Raw backing values for the three rounded Velocity* properties; they keep full precision and
    ''' are only rounded on the way out through the getters.
    ''' </summary>
    Private pVelocityPosLinear As Double
    Private pVelocityMesLinear As Double
    Private pVelocityPosRotary As Double

    ''' <summary>
    ''' Chart images per suffix; the same X, Y, Z, R split repeats in every group of fields below,
    ''' and these stay Nothing until a caller assigns them.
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
    ''' One CsvData per suffix, held exactly as assigned; no member of this class reads or checks
    ''' them.
    ''' </summary>
    Private pCsvX As CsvData
    Private pCsvY As CsvData
    Private pCsvZ As CsvData
    Private pCsvR As CsvData

    ''' <summary>
    ''' Every block from here on follows one naming scheme: Vel or Pos, then Max or Min, then Pc1,
    ''' Nc1, Pc2 or Nc2, then the suffix. Each Error* getter pairs two fields that differ only in
    ''' Max versus Min, so renaming one field means updating its Error getter too.
    ''' </summary>
    Private pVelMaxPc1X As Double
    Private pVelMaxPc1Y As Double
    Private pVelMaxPc1Z As Double
    Private pVelMaxPc1R As Double

    Private pVelMinPc1X As Double
    Private pVelMinPc1Y As Double
    Private pVelMinPc1Z As Double
    Private pVelMinPc1R As Double

    Private pVelMaxNc1X As Double
    Private pVelMaxNc1Y As Double
    Private pVelMaxNc1Z As Double
    Private pVelMaxNc1R As Double

    Private pVelMinNc1X As Double
    Private pVelMinNc1Y As Double
    Private pVelMinNc1Z As Double
    Private pVelMinNc1R As Double

    ''' <summary>
    ''' Position counterparts of the Pc1 velocity fields above; their ranges are read through the
    ''' ErrorPos* getters rather than ErrorVel*.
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

    ''' <summary>
    ''' The Pc2 and Nc2 blocks repeat the Pc1 and Nc1 layout exactly; no getter ever combines a 1
    ''' field with a 2 field.
    ''' </summary>
    Private pVelMaxPc2X As Double
    Private pVelMaxPc2Y As Double
    Private pVelMaxPc2Z As Double
    Private pVelMaxPc2R As Double

    Private pVelMinPc2X As Double
    Private pVelMinPc2Y As Double
    Private pVelMinPc2Z As Double
    Private pVelMinPc2R As Double

    Private pVelMaxNc2X As Double
    Private pVelMaxNc2Y As Double
    Private pVelMaxNc2Z As Double
    Private pVelMaxNc2R As Double

    Private pVelMinNc2X As Double
    Private pVelMinNc2Y As Double
    Private pVelMinNc2Z As Double
    Private pVelMinNc2R As Double

    Private pPosMaxPc2X As Double
    Private pPosMaxPc2Y As Double
    Private pPosMaxPc2Z As Double
    Private pPosMaxPc2R As Double

    Private pPosMinPc2X As Double
    Private pPosMinPc2Y As Double
    Private pPosMinPc2Z As Double
    Private pPosMinPc2R As Double

    Private pPosMaxNc2X As Double
    Private pPosMaxNc2Y As Double
    Private pPosMaxNc2Z As Double
    Private pPosMaxNc2R As Double

    ''' <summary>
    ''' Last block of stored values; like all Double fields here it defaults to 0, so an unset
    ''' Max/Min pair reports an error of 0 rather than failing.
    ''' </summary>
    Private pPosMinNc2X As Double
    Private pPosMinNc2Y As Double
    Private pPosMinNc2Z As Double
    Private pPosMinNc2R As Double


#End Region

#Region "Properties"

    ''' <summary>
    ''' Rebuilt from ServiceSettings.Default on every read, so a changed setting affects the next
    ''' value from every rounded getter without recreating this object.
    ''' </summary>
    Private ReadOnly Property FormatValue As String
        Get
            ' The pattern is "#0." followed by one "0" per configured decimal place, so a setting
            ' of 3 gives "#0.000". Math.Max clamps a negative setting to zero, because New String
            ' throws when given a negative count.
            Return "#0." & New String("0"c, System.Math.Max(0, ServiceSettings.Default.DecimalPlacesTimeResponse))
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the velocity
    ''' in a concrete position (linear range)
    ''' </summary>
    Public Property VelocityPosLinear() As Double
        Get
            ' Format returns a String, which is converted implicitly back to Double on return, so
            ' the net effect is rounding. For example, 12.34567 with three places becomes "12.346"
            ' and then 12.346. Both steps use the current culture, so the decimal separator
            ' written is the one parsed back.
            Return Format(pVelocityPosLinear, FormatValue)
        End Get
        Set(ByVal value As Double)
            ' The setter stores the value unrounded, so the value read back can differ from the
            ' value written once it has more digits than the configured places.
            pVelocityPosLinear = value
        End Set
    End Property

    Public Property VelocityMesLinear() As Double
        Get
            ' Same rounding path as VelocityPosLinear; reading this property and assigning the
            ' result back permanently drops the digits beyond the configured places.
            Return Format(pVelocityMesLinear, FormatValue)
        End Get
        Set(ByVal value As Double)
            pVelocityMesLinear = value
        End Set
    End Property

    Public Property VelocityPosRotary() As Double
        Get
            ' Rounded like the two linear values above, using the same single decimal-place
            ' setting; rotary values get no separate precision.
            Return Format(pVelocityPosRotary, FormatValue)
        End Get
        Set(ByVal value As Double)
            pVelocityPosRotary = value
        End Set
    End Property

    ''' <summary>
    ''' Holds only the reference passed in; this class neither creates, clones nor disposes the
    ''' image, so the caller that sets it keeps control of its lifetime.
    ''' </summary>
    Public Property VelImageX() As Image
        Get
            Return pVelImageX
        End Get
        Set(ByVal value As Image)
            pVelImageX = value
        End Set
    End Property

    Public Property VelImageY() As Image
        Get
            Return pVelImageY
        End Get
        Set(ByVal value As Image)
            pVelImageY = value
        End Set
    End Property

    Public Property VelImageZ() As Image
        Get
            Return pVelImageZ
        End Get
        Set(ByVal value As Image)
            pVelImageZ = value
        End Set
    End Property

    Public Property VelImageR() As Image
        Get
            Return pVelImageR
        End Get
        Set(ByVal value As Image)
            pVelImageR = value
        End Set
    End Property

    ''' <summary>
    ''' Position images mirror the velocity images per suffix; each of the eight image slots is
    ''' independent and may be left as Nothing.
    ''' </summary>
    Public Property PosImageX() As Image
        Get
            Return pPosImageX
        End Get
        Set(ByVal value As Image)
            pPosImageX = value
        End Set
    End Property

    Public Property PosImageY() As Image
        Get
            Return pPosImageY
        End Get
        Set(ByVal value As Image)
            pPosImageY = value
        End Set
    End Property

    Public Property PosImageZ() As Image
        Get
            Return pPosImageZ
        End Get
        Set(ByVal value As Image)
            pPosImageZ = value
        End Set
    End Property

    Public Property PosImageR() As Image
        Get
            Return pPosImageR
        End Get
        Set(ByVal value As Image)
            pPosImageR = value
        End Set
    End Property

    ''' <summary>
    ''' Plain pass-through storage; assigning a new CsvData replaces the previous one, with no
    ''' merging or validation.
    ''' </summary>
    Public Property CsvX() As CsvData
        Get
            Return pCsvX
        End Get
        Set(ByVal value As CsvData)
            pCsvX = value
        End Set
    End Property

    Public Property CsvY() As CsvData
        Get
            Return pCsvY
        End Get
        Set(ByVal value As CsvData)
            pCsvY = value
        End Set
    End Property

    Public Property CsvZ() As CsvData
        Get
            Return pCsvZ
        End Get
        Set(ByVal value As CsvData)
            pCsvZ = value
        End Set
    End Property

    Public Property CsvR() As CsvData
        Get
            Return pCsvR
        End Get
        Set(ByVal value As CsvData)
            pCsvR = value
        End Set
    End Property


    ''' <summary>
    ''' Unlike the Velocity* getters above, the Max and Min getters return the stored value
    ''' unrounded; only the Error* differences are rounded.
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
    ''' The Min value is only meaningful together with its Max partner, since ErrorVelPc1X reads
    ''' both fields at the same moment.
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
    ''' Each Error* value is this group's Max minus its Min, computed at read time. For example,
    ''' with VelMaxPc1X = 5.0127, VelMinPc1X = 4.9981 and three places, 0.0146 is formatted as
    ''' "0.015" and returned as 0.015.
    ''' </summary>
    Public ReadOnly Property ErrorVelPc1X() As Double
        Get
            ' Nothing checks that Max is at least Min, so swapped values give a negative result.
            ' Setting either field later changes the next read, because nothing is stored.
            Return Format(pVelMaxPc1X - pVelMinPc1X, FormatValue)
        End Get
    End Property

    Public ReadOnly Property ErrorVelPc1Y() As Double
        Get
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
    ''' The Nc1 velocity block follows the Pc1 pattern field for field; its Error properties pair
    ''' Nc1 Max only with Nc1 Min, never across blocks.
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
    ''' Same computation as ErrorVelPc1X but on the Nc1 fields; with the default zeros this returns
    ''' 0 until both fields are set.
    ''' </summary>
    Public ReadOnly Property ErrorVelNc1X() As Double
        Get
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
    ''' Position Pc1 block; the values are stored raw and are only rounded inside ErrorPosPc1X and
    ''' its siblings.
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
    ''' Rounding is applied after the subtraction, not to each input. For example, 2.0004 - 1.9996 =
    ''' 0.0008 rounds to 0.001 at three places, whereas rounding both inputs first would give 2.000
    ''' - 2.000 = 0.
    ''' </summary>
    Public ReadOnly Property ErrorPosPc1X() As Double
        Get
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
    ''' Nc1 position block; as with the other Max/Min properties, reads return exactly what was last
    ''' written.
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
    ''' Range of the Nc1 position pair, rounded with the precision FormatValue gives at the moment
    ''' of the read.
    ''' </summary>
    Public ReadOnly Property ErrorPosNc1X() As Double
        Get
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
            Return Format(pPosMaxNc1R - pPosMinNc1R, FormatValue)
        End Get
    End Property

    ''' <summary>
    ''' First Pc2 velocity block; it is stored independently of Pc1, so filling only one of the two
    ''' leaves the other's Error properties at 0.
    ''' </summary>
    Public Property VelMaxPc2X() As Double
        Get
            Return pVelMaxPc2X
        End Get
        Set(ByVal value As Double)
            pVelMaxPc2X = value
        End Set
    End Property

    Public Property VelMaxPc2Y() As Double
        Get
            Return pVelMaxPc2Y
        End Get
        Set(ByVal value As Double)
            pVelMaxPc2Y = value
        End Set
    End Property

    Public Property VelMaxPc2Z() As Double
        Get
            Return pVelMaxPc2Z
        End Get
        Set(ByVal value As Double)
            pVelMaxPc2Z = value
        End Set
    End Property

    Public Property VelMaxPc2R() As Double
        Get
            Return pVelMaxPc2R
        End Get
        Set(ByVal value As Double)
            pVelMaxPc2R = value
        End Set
    End Property

    Public Property VelMinPc2X() As Double
        Get
            Return pVelMinPc2X
        End Get
        Set(ByVal value As Double)
            pVelMinPc2X = value
        End Set
    End Property

    Public Property VelMinPc2Y() As Double
        Get
            Return pVelMinPc2Y
        End Get
        Set(ByVal value As Double)
            pVelMinPc2Y = value
        End Set
    End Property

    Public Property VelMinPc2Z() As Double
        Get
            Return pVelMinPc2Z
        End Get
        Set(ByVal value As Double)
            pVelMinPc2Z = value
        End Set
    End Property

    Public Property VelMinPc2R() As Double
        Get
            Return pVelMinPc2R
        End Get
        Set(ByVal value As Double)
            pVelMinPc2R = value
        End Set
    End Property

    ''' <summary>
    ''' Pc2 velocity range, built the same way as the Pc1 ranges; a value with fewer digits than the
    ''' configured places passes through unchanged.
    ''' </summary>
    Public ReadOnly Property ErrorVelPc2X() As Double
        Get
            Return Format(pVelMaxPc2X - pVelMinPc2X, FormatValue)
        End Get
    End Property

    Public ReadOnly Property ErrorVelPc2Y() As Double
        Get
            Return Format(pVelMaxPc2Y - pVelMinPc2Y, FormatValue)
        End Get
    End Property

    Public ReadOnly Property ErrorVelPc2Z() As Double
        Get
            Return Format(pVelMaxPc2Z - pVelMinPc2Z, FormatValue)
        End Get
    End Property

    Public ReadOnly Property ErrorVelPc2R() As Double
        Get
            Return Format(pVelMaxPc2R - pVelMinPc2R, FormatValue)
        End Get
    End Property

    ''' <summary>
    ''' Nc2 velocity block, the last of the four velocity groups; it uses the same per-suffix layout
    ''' and zero defaults.
    ''' </summary>
    Public Property VelMaxNc2X() As Double
        Get
            Return pVelMaxNc2X
        End Get
        Set(ByVal value As Double)
            pVelMaxNc2X = value
        End Set
    End Property

    Public Property VelMaxNc2Y() As Double
        Get
            Return pVelMaxNc2Y
        End Get
        Set(ByVal value As Double)
            pVelMaxNc2Y = value
        End Set
    End Property

    Public Property VelMaxNc2Z() As Double
        Get
            Return pVelMaxNc2Z
        End Get
        Set(ByVal value As Double)
            pVelMaxNc2Z = value
        End Set
    End Property

    Public Property VelMaxNc2R() As Double
        Get
            Return pVelMaxNc2R
        End Get
        Set(ByVal value As Double)
            pVelMaxNc2R = value
        End Set
    End Property

    Public Property VelMinNc2X() As Double
        Get
            Return pVelMinNc2X
        End Get
        Set(ByVal value As Double)
            pVelMinNc2X = value
        End Set
    End Property

    Public Property VelMinNc2Y() As Double
        Get
            Return pVelMinNc2Y
        End Get
        Set(ByVal value As Double)
            pVelMinNc2Y = value
        End Set
    End Property

    Public Property VelMinNc2Z() As Double
        Get
            Return pVelMinNc2Z
        End Get
        Set(ByVal value As Double)
            pVelMinNc2Z = value
        End Set
    End Property

    Public Property VelMinNc2R() As Double
        Get
            Return pVelMinNc2R
        End Get
        Set(ByVal value As Double)
            pVelMinNc2R = value
        End Set
    End Property

    ''' <summary>
    ''' Subtracts the Nc2 Min from the Nc2 Max on each call; a Max below its Min yields a negative
    ''' range here as well.
    ''' </summary>
    Public ReadOnly Property ErrorVelNc2X() As Double
        Get
            Return Format(pVelMaxNc2X - pVelMinNc2X, FormatValue)
        End Get
    End Property

    Public ReadOnly Property ErrorVelNc2Y() As Double
        Get
            Return Format(pVelMaxNc2Y - pVelMinNc2Y, FormatValue)
        End Get
    End Property

    Public ReadOnly Property ErrorVelNc2Z() As Double
        Get
            Return Format(pVelMaxNc2Z - pVelMinNc2Z, FormatValue)
        End Get
    End Property

    Public ReadOnly Property ErrorVelNc2R() As Double
        Get
            Return Format(pVelMaxNc2R - pVelMinNc2R, FormatValue)
        End Get
    End Property

    ''' <summary>
    ''' Pc2 position block; the Max and Min properties carry no rounding or limits, so any Double,
    ''' including NaN, is stored as given.
    ''' </summary>
    Public Property PosMaxPc2X() As Double
        Get
            Return pPosMaxPc2X
        End Get
        Set(ByVal value As Double)
            pPosMaxPc2X = value
        End Set
    End Property

    Public Property PosMaxPc2Y() As Double
        Get
            Return pPosMaxPc2Y
        End Get
        Set(ByVal value As Double)
            pPosMaxPc2Y = value
        End Set
    End Property

    Public Property PosMaxPc2Z() As Double
        Get
            Return pPosMaxPc2Z
        End Get
        Set(ByVal value As Double)
            pPosMaxPc2Z = value
        End Set
    End Property

    Public Property PosMaxPc2R() As Double
        Get
            Return pPosMaxPc2R
        End Get
        Set(ByVal value As Double)
            pPosMaxPc2R = value
        End Set
    End Property

    Public Property PosMinPc2X() As Double
        Get
            Return pPosMinPc2X
        End Get
        Set(ByVal value As Double)
            pPosMinPc2X = value
        End Set
    End Property

    Public Property PosMinPc2Y() As Double
        Get
            Return pPosMinPc2Y
        End Get
        Set(ByVal value As Double)
            pPosMinPc2Y = value
        End Set
    End Property

    Public Property PosMinPc2Z() As Double
        Get
            Return pPosMinPc2Z
        End Get
        Set(ByVal value As Double)
            pPosMinPc2Z = value
        End Set
    End Property

    Public Property PosMinPc2R() As Double
        Get
            Return pPosMinPc2R
        End Get
        Set(ByVal value As Double)
            pPosMinPc2R = value
        End Set
    End Property

    ''' <summary>
    ''' Rounded Pc2 position range; if either input is NaN the difference is NaN and is passed
    ''' through Format unchanged in kind.
    ''' </summary>
    Public ReadOnly Property ErrorPosPc2X() As Double
        Get
            Return Format(pPosMaxPc2X - pPosMinPc2X, FormatValue)
        End Get
    End Property

    Public ReadOnly Property ErrorPosPc2Y() As Double
        Get
            Return Format(pPosMaxPc2Y - pPosMinPc2Y, FormatValue)
        End Get
    End Property

    Public ReadOnly Property ErrorPosPc2Z() As Double
        Get
            Return Format(pPosMaxPc2Z - pPosMinPc2Z, FormatValue)
        End Get
    End Property

    Public ReadOnly Property ErrorPosPc2R() As Double
        Get
            Return Format(pPosMaxPc2R - pPosMinPc2R, FormatValue)
        End Get
    End Property

    ''' <summary>
    ''' Nc2 position block, the final group; together the blocks give 8 Max/Min pairs per suffix,
    ''' each with one Error property.
    ''' </summary>
    Public Property PosMaxNc2X() As Double
        Get
            Return pPosMaxNc2X
        End Get
        Set(ByVal value As Double)
            pPosMaxNc2X = value
        End Set
    End Property

    Public Property PosMaxNc2Y() As Double
        Get
            Return pPosMaxNc2Y
        End Get
        Set(ByVal value As Double)
            pPosMaxNc2Y = value
        End Set
    End Property

    Public Property PosMaxNc2Z() As Double
        Get
            Return pPosMaxNc2Z
        End Get
        Set(ByVal value As Double)
            pPosMaxNc2Z = value
        End Set
    End Property

    Public Property PosMaxNc2R() As Double
        Get
            Return pPosMaxNc2R
        End Get
        Set(ByVal value As Double)
            pPosMaxNc2R = value
        End Set
    End Property

    Public Property PosMinNc2X() As Double
        Get
            Return pPosMinNc2X
        End Get
        Set(ByVal value As Double)
            pPosMinNc2X = value
        End Set
    End Property

    Public Property PosMinNc2Y() As Double
        Get
            Return pPosMinNc2Y
        End Get
        Set(ByVal value As Double)
            pPosMinNc2Y = value
        End Set
    End Property

    Public Property PosMinNc2Z() As Double
        Get
            Return pPosMinNc2Z
        End Get
        Set(ByVal value As Double)
            pPosMinNc2Z = value
        End Set
    End Property

    Public Property PosMinNc2R() As Double
        Get
            Return pPosMinNc2R
        End Get
        Set(ByVal value As Double)
            pPosMinNc2R = value
        End Set
    End Property

    ''' <summary>
    ''' Nc2 position range, computed like every other Error* property: live subtraction, Format with
    ''' FormatValue, then implicit conversion back to Double.
    ''' </summary>
    Public ReadOnly Property ErrorPosNc2X() As Double
        Get
            Return Format(pPosMaxNc2X - pPosMinNc2X, FormatValue)
        End Get
    End Property

    Public ReadOnly Property ErrorPosNc2Y() As Double
        Get
            Return Format(pPosMaxNc2Y - pPosMinNc2Y, FormatValue)
        End Get
    End Property

    Public ReadOnly Property ErrorPosNc2Z() As Double
        Get
            Return Format(pPosMaxNc2Z - pPosMinNc2Z, FormatValue)
        End Get
    End Property

    Public ReadOnly Property ErrorPosNc2R() As Double
        Get
            ' With zero decimal places the pattern is "#0.", so the range is rounded to a whole
            ' number before it is converted back.
            Return Format(pPosMaxNc2R - pPosMinNc2R, FormatValue)
        End Get
    End Property

#End Region


End Class
