Imports Vallerix.Cmm.Support.Services

''' <summary>
''' Holds step response results per axis (X, Y, Z, R) until the final report is built. Setters store
''' values exactly as given. The time response getters round on every read, while the Ip values and
''' most Iv values come back unchanged.
''' </summary>
Public Class ReportPosStepData
    Private pDistance As Double
    Private pDistanceUnits As Double
    Private pDistanceR As Double
    Private pDistanceUnitsR As Double
    ''' <summary>
    ''' Only rise time has an Image slot for each axis; overshoot and settling results are held as
    ''' numbers with no picture. Each slot holds whatever Image reference the setter last received,
    ''' or Nothing if it was never set.
    ''' </summary>
    Private pRiseTimeImageX As Image
    Private pRiseTimeImageY As Image
    Private pRiseTimeImageZ As Image
    Private pRiseTimeImageR As Image
    ''' <summary>
    ''' Rise times are stored at full precision. Rounding happens only in the getters, through
    ''' FormatPosStep, and no getter writes back to a field, so reading a value never changes what
    ''' is stored.
    ''' </summary>
    Private pRiseTimeValueX As Double
    Private pRiseTimeValueY As Double
    Private pRiseTimeValueZ As Double
    Private pRiseTimeValueR As Double
    ''' <summary>
    ''' Absolute overshoot and percent overshoot are separate fields with separate setters. Nothing
    ''' in this class works out one from the other, so a caller that fills only one of them leaves
    ''' the other reading 0 in the report.
    ''' </summary>
    Private pOvershootValueX As Double
    Private pOvershootValueY As Double
    Private pOvershootValueZ As Double
    Private pOvershootValueR As Double
    ''' <summary>
    ''' Percent fields hold whatever scale the caller passes. No factor of 100 is applied on the way
    ''' in or out, so 12.3 and 0.123 are both stored and returned as given, apart from the decimal
    ''' rounding on read.
    ''' </summary>
    Private pOvershootValuePercentX As Double
    Private pOvershootValuePercentY As Double
    Private pOvershootValuePercentZ As Double
    Private pOvershootValuePercentR As Double
    ''' <summary>
    ''' Settling times use the same pattern as rise times: they are stored unrounded and rounded to
    ''' DecimalPlacesTimeResponse places on each read.
    ''' </summary>
    Private pSettlingTimeValueX As Double
    Private pSettlingTimeValueY As Double
    Private pSettlingTimeValueZ As Double
    Private pSettlingTimeValueR As Double
    ''' <summary>
    ''' Each CsvData stays Nothing until its setter runs, so readers must allow for an axis that was
    ''' never filled.
    ''' </summary>
    Private pCsvX As CsvData
    ''' <summary>
    ''' The Y, Z and R data slots are independent of the X slot and of each other. Filling one axis
    ''' leaves the others as they were.
    ''' </summary>
    Private pCsvY As CsvData
    Private pCsvZ As CsvData
    Private pCsvR As CsvData
    ''' <summary>
    ''' Ip and Iv fields follow one fixed set of suffixes per axis. Adding a value for one axis
    ''' means adding it for all four blocks.
    ''' </summary>
    Private pIp30X As Double
    ''' <summary>
    ''' The eight Ip values for X are plain Doubles with no range check. Any value, negative ones
    ''' included, is stored and read back bit for bit.
    ''' </summary>
    Private pIp31X As Double
    Private pIp32X As Double
    Private pIp33X As Double
    Private pIp34X As Double
    Private pIp35X As Double
    Private pIp64X As Double
    Private pIp65X As Double
    ''' <summary>
    ''' Iv suffixes 30 to 33 match the first four Ip suffixes. Ip then has 34, 35, 64 and 65, while
    ''' Iv has 61 and 62, so the two sets do not pair up one to one beyond suffix 33.
    ''' </summary>
    Private pIv30X As Double
    Private pIv31X As Double
    Private pIv32X As Double
    Private pIv33X As Double
    Private pIv61X As Double
    Private pIv62X As Double
    ''' <summary>
    ''' Direction strings are Nothing, not empty, until set.
    ''' </summary>
    Private pTachoDirectionX As String
    ''' <summary>
    ''' Both direction values are free text. The class does not parse them or compare them to
    ''' anything, so the report gets exactly the string the caller supplied.
    ''' </summary>
    Private pEncoderDirectionX As String
    Private pIp30Y As Double
    Private pIp31Y As Double
    Private pIp32Y As Double
    Private pIp33Y As Double
    Private pIp34Y As Double
    Private pIp35Y As Double
    Private pIp64Y As Double
    Private pIp65Y As Double
    Private pIv30Y As Double
    Private pIv31Y As Double
    Private pIv32Y As Double
    Private pIv33Y As Double
    Private pIv61Y As Double
    Private pIv62Y As Double
    Private pTachoDirectionY As String
    Private pEncoderDirectionY As String
    Private pIp30Z As Double
    Private pIp31Z As Double
    Private pIp32Z As Double
    Private pIp33Z As Double
    Private pIp34Z As Double
    Private pIp35Z As Double
    Private pIp64Z As Double
    Private pIp65Z As Double
    Private pIv30Z As Double
    Private pIv31Z As Double
    Private pIv32Z As Double
    Private pIv33Z As Double
    Private pIv61Z As Double
    Private pIv62Z As Double
    Private pTachoDirectionZ As String
    Private pEncoderDirectionZ As String
    Private pIp30R As Double
    Private pIp31R As Double
    Private pIp32R As Double
    Private pIp33R As Double
    Private pIp34R As Double
    Private pIp35R As Double
    Private pIp64R As Double
    Private pIp65R As Double
    Private pIv30R As Double
    Private pIv31R As Double
    Private pIv32R As Double
    Private pIv33R As Double
    Private pIv61R As Double
    Private pIv62R As Double
    Private pTachoDirectionR As String
    Private pEncoderDirectionR As String

    ''' <summary>
    ''' Nothing is initialised here. Every Double starts at 0 and every Image, CsvData and String at
    ''' Nothing, so an axis left untested reports zeros.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary> Format used for the time response values </summary>
    Private ReadOnly Property FormatPosStep() As String
        Get
            ' Built on every read, so a change to DecimalPlacesTimeResponse also applies to values
            ' already stored. A negative setting is clamped to zero. With 3 places the format is
            ' "#0.000", and 1.23456 reads back as 1.235.
            Return "#0." & New String("0"c, System.Math.Max(0, ServiceSettings.Default.DecimalPlacesTimeResponse))
        End Get
    End Property

    ''' <summary>
    ''' The getter returns the same Image object the setter received, not a copy. If that image is
    ''' disposed elsewhere, this property still returns the disposed object.
    ''' </summary>
    Public Property RiseTimeImageX() As Image
        Get
            Return pRiseTimeImageX
        End Get
        Set(ByVal value As Image)
            pRiseTimeImageX = value
        End Set
    End Property

    Public Property RiseTimeImageY() As Image
        Get
            Return pRiseTimeImageY
        End Get
        Set(ByVal value As Image)
            pRiseTimeImageY = value
        End Set
    End Property

    Public Property RiseTimeImageZ() As Image
        Get
            Return pRiseTimeImageZ
        End Get
        Set(ByVal value As Image)
            pRiseTimeImageZ = value
        End Set
    End Property

    Public Property RiseTimeImageR() As Image
        Get
            Return pRiseTimeImageR
        End Get
        Set(ByVal value As Image)
            pRiseTimeImageR = value
        End Set
    End Property

    ''' <summary>
    ''' The getter hands back whatever the X setter stored. No validation happens at either end.
    ''' </summary>
    Public Property CsvX() As CsvData
        Get
            Return pCsvX
        End Get
        Set(ByVal value As CsvData)
            ' A second assignment replaces the earlier data for X with no merge. The last set
            ' before the report is built is the one the report sees.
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
    ''' With DecimalPlacesTimeResponse at 2, a stored rise time of 0.004 formats as "0.00" and reads
    ''' back as 0. A very short but non-zero time then cannot be told apart from an axis that was
    ''' never measured.
    ''' </summary>
    Public Property RiseTimeValueX() As Double
        Get
            ' The field keeps full precision and only the returned value is rounded. Format and
            ' CDbl both use the current culture, so the decimal separator survives the round trip.
            ' Writing a value read here back into the setter keeps the rounded number for good.
            Return CDbl(Format(pRiseTimeValueX, FormatPosStep))
        End Get
        Set(ByVal value As Double)
            ' Any Double is accepted. The format string has no grouping separator, so large values
            ' survive the format and parse round trip: with 3 places, 12345.6789 reads back as
            ' 12345.679.
            pRiseTimeValueX = value
        End Set
    End Property

    Public Property RiseTimeValueY() As Double
        Get
            ' Same rounding as RiseTimeValueX.
            Return CDbl(Format(pRiseTimeValueY, FormatPosStep))
        End Get
        Set(ByVal value As Double)
            pRiseTimeValueY = value
        End Set
    End Property

    Public Property RiseTimeValueZ() As Double
        Get
            ' Each read rebuilds the format string, formats the value and parses it again. Code
            ' that reads these properties many times repeats all of that work every time.
            Return CDbl(Format(pRiseTimeValueZ, FormatPosStep))
        End Get
        Set(ByVal value As Double)
            pRiseTimeValueZ = value
        End Set
    End Property

    Public Property RiseTimeValueR() As Double
        Get
            ' A value read here differs from the value that was set whenever the set value has
            ' more decimals than the current setting allows. Equality checks against the original
            ' input can therefore fail.
            Return CDbl(Format(pRiseTimeValueR, FormatPosStep))
        End Get
        Set(ByVal value As Double)
            pRiseTimeValueR = value
        End Set
    End Property

    Public Property OvershootValueX() As Double
        Get
            ' Rounded to the same decimal places as the time values, although overshoot is not a
            ' time.
            Return CDbl(Format(pOvershootValueX, FormatPosStep))
        End Get
        Set(ByVal value As Double)
            ' Storing a new overshoot leaves pOvershootValuePercentX untouched, so the two can
            ' disagree if only one is updated.
            pOvershootValueX = value
        End Set
    End Property

    Public Property OvershootValueY() As Double
        Get
            Return CDbl(Format(pOvershootValueY, FormatPosStep))
        End Get
        Set(ByVal value As Double)
            pOvershootValueY = value
        End Set
    End Property

    Public Property OvershootValueZ() As Double
        Get
            ' Z overshoot reads through the same FormatPosStep as X, so all four axes change
            ' precision together when the setting changes.
            Return CDbl(Format(pOvershootValueZ, FormatPosStep))
        End Get
        Set(ByVal value As Double)
            pOvershootValueZ = value
        End Set
    End Property

    Public Property OvershootValueR() As Double
        Get
            Return CDbl(Format(pOvershootValueR, FormatPosStep))
        End Get
        Set(ByVal value As Double)
            pOvershootValueR = value
        End Set
    End Property

    Public Property OvershootValuePercentX() As Double
        Get
            ' Also rounded with FormatPosStep. With 2 places, a stored 12.34567 reads back as
            ' 12.35.
            Return CDbl(Format(pOvershootValuePercentX, FormatPosStep))
        End Get
        Set(ByVal value As Double)
            ' The percent is stored exactly as passed in. The rounding shown in the getter applies
            ' to the returned copy only.
            pOvershootValuePercentX = value
        End Set
    End Property

    Public Property OvershootValuePercentY() As Double
        Get
            Return CDbl(Format(pOvershootValuePercentY, FormatPosStep))
        End Get
        Set(ByVal value As Double)
            pOvershootValuePercentY = value
        End Set
    End Property

    Public Property OvershootValuePercentZ() As Double
        Get
            Return CDbl(Format(pOvershootValuePercentZ, FormatPosStep))
        End Get
        Set(ByVal value As Double)
            pOvershootValuePercentZ = value
        End Set
    End Property

    Public Property OvershootValuePercentR() As Double
        Get
            Return CDbl(Format(pOvershootValuePercentR, FormatPosStep))
        End Get
        Set(ByVal value As Double)
            pOvershootValuePercentR = value
        End Set
    End Property

    Public Property SettlingTimeValueX() As Double
        Get
            ' Same rounding rule as the rise time and overshoot getters.
            Return CDbl(Format(pSettlingTimeValueX, FormatPosStep))
        End Get
        Set(ByVal value As Double)
            ' The field starts at 0 and rounds to 0 at any number of places. A settling time that
            ' was really 0 therefore reads the same as one that was never set.
            pSettlingTimeValueX = value
        End Set
    End Property

    Public Property SettlingTimeValueY() As Double
        Get
            Return CDbl(Format(pSettlingTimeValueY, FormatPosStep))
        End Get
        Set(ByVal value As Double)
            pSettlingTimeValueY = value
        End Set
    End Property

    Public Property SettlingTimeValueZ() As Double
        Get
            ' Z settling time shares its rounding with the rise time and overshoot getters.
            ' Changing DecimalPlacesTimeResponse moves all of them at once.
            Return CDbl(Format(pSettlingTimeValueZ, FormatPosStep))
        End Get
        Set(ByVal value As Double)
            pSettlingTimeValueZ = value
        End Set
    End Property

    Public Property SettlingTimeValueR() As Double
        Get
            Return CDbl(Format(pSettlingTimeValueR, FormatPosStep))
        End Get
        Set(ByVal value As Double)
            pSettlingTimeValueR = value
        End Set
    End Property

    Public Property Ip30X() As Double
        Get
            ' Ip values are returned exactly as stored, with no rounding.
            Return pIp30X
        End Get
        Set(ByVal value As Double)
            ' The setter applies no rounding and no check. A stored 0.1234567 reads back as
            ' 0.1234567 whatever the decimal-place setting is.
            pIp30X = value
        End Set
    End Property

    Public Property Ip31X() As Double
        Get
            Return pIp31X
        End Get
        Set(ByVal value As Double)
            pIp31X = value
        End Set
    End Property

    Public Property Ip32X() As Double
        Get
            Return pIp32X
        End Get
        Set(ByVal value As Double)
            pIp32X = value
        End Set
    End Property

    Public Property Ip33X() As Double
        Get
            Return pIp33X
        End Get
        Set(ByVal value As Double)
            pIp33X = value
        End Set
    End Property

    Public Property Ip34X() As Double
        Get
            Return pIp34X
        End Get
        Set(ByVal value As Double)
            pIp34X = value
        End Set
    End Property

    Public Property Ip35X() As Double
        Get
            Return pIp35X
        End Get
        Set(ByVal value As Double)
            pIp35X = value
        End Set
    End Property

    ''' <summary>
    ''' Ip64 and Ip65 follow the same pass-through rule as Ip30 to Ip35.
    ''' </summary>
    Public Property Ip64X() As Double
        Get
            Return pIp64X
        End Get
        Set(ByVal value As Double)
            pIp64X = value
        End Set
    End Property

    Public Property Ip65X() As Double
        Get
            Return pIp65X
        End Get
        Set(ByVal value As Double)
            pIp65X = value
        End Set
    End Property

    Public Property Iv30X() As Double
        Get
            ' Iv30 to Iv33 are not rounded, unlike Iv61 and Iv62 below.
            Return pIv30X
        End Get
        Set(ByVal value As Double)
            ' This setter, like every setter in the class, stores the value exactly as given.
            ' Whether it is rounded depends only on which getter is used later.
            pIv30X = value
        End Set
    End Property

    Public Property Iv31X() As Double
        Get
            Return pIv31X
        End Get
        Set(ByVal value As Double)
            pIv31X = value
        End Set
    End Property

    Public Property Iv32X() As Double
        Get
            Return pIv32X
        End Get
        Set(ByVal value As Double)
            pIv32X = value
        End Set
    End Property

    Public Property Iv33X() As Double
        Get
            Return pIv33X
        End Get
        Set(ByVal value As Double)
            pIv33X = value
        End Set
    End Property

    Public Property Iv61X() As Double
        Get
            ' Rounded with FormatPosStep like the time values, while the other Iv and Ip
            ' properties are not. Keep this split when adding values, since report output depends
            ' on it.
            Return CDbl(Format(pIv61X, FormatPosStep))
        End Get
        Set(ByVal value As Double)
            ' Full precision is kept in the field. With 1 place, a stored 3.14159 reads as 3.1;
            ' raising the setting to 3 later makes the same field read as 3.142, with no new set
            ' needed.
            pIv61X = value
        End Set
    End Property

    Public Property Iv62X() As Double
        Get
            ' Iv62X reads through the same format as Iv61X, so both change precision together when
            ' DecimalPlacesTimeResponse changes.
            Return CDbl(Format(pIv62X, FormatPosStep))
        End Get
        Set(ByVal value As Double)
            pIv62X = value
        End Set
    End Property

    ''' <summary>
    ''' Returned as stored, and Nothing if never set.
    ''' </summary>
    Public Property TachoDirectionX() As String
        Get
            Return pTachoDirectionX
        End Get
        Set(ByVal value As String)
            ' Any string is stored, an empty one included. An empty string stays distinct from
            ' Nothing, so a reader that checks only for Nothing will still pass an empty direction
            ' through.
            pTachoDirectionX = value
        End Set
    End Property

    Public Property EncoderDirectionX() As String
        Get
            Return pEncoderDirectionX
        End Get
        Set(ByVal value As String)
            ' The encoder direction is independent of the tacho direction. Setting one does not
            ' set, check or compare against the other.
            pEncoderDirectionX = value
        End Set
    End Property

    Public Property Ip30Y() As Double
        Get
            ' The Y block mirrors the X block: only Iv61Y and Iv62Y are rounded.
            Return pIp30Y
        End Get
        Set(ByVal value As Double)
            ' Setting a Y value writes only the Y field. The X, Z and R blocks keep their own
            ' values.
            pIp30Y = value
        End Set
    End Property

    Public Property Ip31Y() As Double
        Get
            Return pIp31Y
        End Get
        Set(ByVal value As Double)
            pIp31Y = value
        End Set
    End Property

    Public Property Ip32Y() As Double
        Get
            Return pIp32Y
        End Get
        Set(ByVal value As Double)
            pIp32Y = value
        End Set
    End Property

    Public Property Ip33Y() As Double
        Get
            Return pIp33Y
        End Get
        Set(ByVal value As Double)
            pIp33Y = value
        End Set
    End Property

    Public Property Ip34Y() As Double
        Get
            Return pIp34Y
        End Get
        Set(ByVal value As Double)
            pIp34Y = value
        End Set
    End Property

    Public Property Ip35Y() As Double
        Get
            Return pIp35Y
        End Get
        Set(ByVal value As Double)
            pIp35Y = value
        End Set
    End Property

    ''' <summary>
    ''' Ip64Y is returned unrounded, the same as its X counterpart.
    ''' </summary>
    Public Property Ip64Y() As Double
        Get
            Return pIp64Y
        End Get
        Set(ByVal value As Double)
            pIp64Y = value
        End Set
    End Property

    Public Property Ip65Y() As Double
        Get
            Return pIp65Y
        End Get
        Set(ByVal value As Double)
            pIp65Y = value
        End Set
    End Property

    Public Property Iv30Y() As Double
        Get
            Return pIv30Y
        End Get
        Set(ByVal value As Double)
            pIv30Y = value
        End Set
    End Property

    Public Property Iv31Y() As Double
        Get
            Return pIv31Y
        End Get
        Set(ByVal value As Double)
            pIv31Y = value
        End Set
    End Property

    Public Property Iv32Y() As Double
        Get
            Return pIv32Y
        End Get
        Set(ByVal value As Double)
            pIv32Y = value
        End Set
    End Property

    Public Property Iv33Y() As Double
        Get
            Return pIv33Y
        End Get
        Set(ByVal value As Double)
            pIv33Y = value
        End Set
    End Property

    Public Property Iv61Y() As Double
        Get
            ' Rounded like Iv61X.
            Return CDbl(Format(pIv61Y, FormatPosStep))
        End Get
        Set(ByVal value As Double)
            pIv61Y = value
        End Set
    End Property

    Public Property Iv62Y() As Double
        Get
            ' Iv62Y shares its rounding with Iv61Y and reads 0 if never set.
            Return CDbl(Format(pIv62Y, FormatPosStep))
        End Get
        Set(ByVal value As Double)
            pIv62Y = value
        End Set
    End Property

    Public Property TachoDirectionY() As String
        Get
            Return pTachoDirectionY
        End Get
        Set(ByVal value As String)
            ' TachoDirectionY follows the same rules as TachoDirectionX: no trimming, no
            ' validation, and Nothing until set.
            pTachoDirectionY = value
        End Set
    End Property

    Public Property EncoderDirectionY() As String
        Get
            Return pEncoderDirectionY
        End Get
        Set(ByVal value As String)
            pEncoderDirectionY = value
        End Set
    End Property

    Public Property Ip30Z() As Double
        Get
            ' The Z block mirrors the X block: only Iv61Z and Iv62Z are rounded.
            Return pIp30Z
        End Get
        Set(ByVal value As Double)
            pIp30Z = value
        End Set
    End Property

    Public Property Ip31Z() As Double
        Get
            Return pIp31Z
        End Get
        Set(ByVal value As Double)
            pIp31Z = value
        End Set
    End Property

    Public Property Ip32Z() As Double
        Get
            Return pIp32Z
        End Get
        Set(ByVal value As Double)
            pIp32Z = value
        End Set
    End Property

    Public Property Ip33Z() As Double
        Get
            Return pIp33Z
        End Get
        Set(ByVal value As Double)
            pIp33Z = value
        End Set
    End Property

    Public Property Ip34Z() As Double
        Get
            Return pIp34Z
        End Get
        Set(ByVal value As Double)
            pIp34Z = value
        End Set
    End Property

    Public Property Ip35Z() As Double
        Get
            Return pIp35Z
        End Get
        Set(ByVal value As Double)
            pIp35Z = value
        End Set
    End Property

    Public Property Ip64Z() As Double
        Get
            Return pIp64Z
        End Get
        Set(ByVal value As Double)
            pIp64Z = value
        End Set
    End Property

    Public Property Ip65Z() As Double
        Get
            Return pIp65Z
        End Get
        Set(ByVal value As Double)
            ' This setter stores the value unrounded. Ip values in the Z block read back exactly
            ' as set.
            pIp65Z = value
        End Set
    End Property

    Public Property Iv30Z() As Double
        Get
            Return pIv30Z
        End Get
        Set(ByVal value As Double)
            pIv30Z = value
        End Set
    End Property

    Public Property Iv31Z() As Double
        Get
            Return pIv31Z
        End Get
        Set(ByVal value As Double)
            pIv31Z = value
        End Set
    End Property

    Public Property Iv32Z() As Double
        Get
            Return pIv32Z
        End Get
        Set(ByVal value As Double)
            pIv32Z = value
        End Set
    End Property

    Public Property Iv33Z() As Double
        Get
            Return pIv33Z
        End Get
        Set(ByVal value As Double)
            pIv33Z = value
        End Set
    End Property

    Public Property Iv61Z() As Double
        Get
            ' Rounded like Iv61X.
            Return CDbl(Format(pIv61Z, FormatPosStep))
        End Get
        Set(ByVal value As Double)
            pIv61Z = value
        End Set
    End Property

    Public Property Iv62Z() As Double
        Get
            ' Iv62Z is rounded on read like the other Iv62 getters. The field itself keeps every
            ' digit.
            Return CDbl(Format(pIv62Z, FormatPosStep))
        End Get
        Set(ByVal value As Double)
            pIv62Z = value
        End Set
    End Property

    Public Property TachoDirectionZ() As String
        Get
            Return pTachoDirectionZ
        End Get
        Set(ByVal value As String)
            ' Like the other direction setters, this stores the string as it arrives, so any case
            ' or spacing differences reach the report unchanged.
            pTachoDirectionZ = value
        End Set
    End Property

    Public Property EncoderDirectionZ() As String
        Get
            Return pEncoderDirectionZ
        End Get
        Set(ByVal value As String)
            pEncoderDirectionZ = value
        End Set
    End Property

    Public Property Ip30R() As Double
        Get
            ' The R block mirrors the X block: only Iv61R and Iv62R are rounded.
            Return pIp30R
        End Get
        Set(ByVal value As Double)
            ' R values are kept apart from X, Y and Z. An R block left unset reads 0 for each
            ' number and Nothing for each direction.
            pIp30R = value
        End Set
    End Property

    Public Property Ip31R() As Double
        Get
            Return pIp31R
        End Get
        Set(ByVal value As Double)
            pIp31R = value
        End Set
    End Property

    Public Property Ip32R() As Double
        Get
            Return pIp32R
        End Get
        Set(ByVal value As Double)
            pIp32R = value
        End Set
    End Property

    Public Property Ip33R() As Double
        Get
            Return pIp33R
        End Get
        Set(ByVal value As Double)
            pIp33R = value
        End Set
    End Property

    Public Property Ip34R() As Double
        Get
            Return pIp34R
        End Get
        Set(ByVal value As Double)
            pIp34R = value
        End Set
    End Property

    Public Property Ip35R() As Double
        Get
            Return pIp35R
        End Get
        Set(ByVal value As Double)
            pIp35R = value
        End Set
    End Property

    Public Property Ip64R() As Double
        Get
            ' Ip64R is returned unrounded, like every Ip getter.
            Return pIp64R
        End Get
        Set(ByVal value As Double)
            pIp64R = value
        End Set
    End Property

    Public Property Ip65R() As Double
        Get
            Return pIp65R
        End Get
        Set(ByVal value As Double)
            pIp65R = value
        End Set
    End Property

    Public Property Iv30R() As Double
        Get
            Return pIv30R
        End Get
        Set(ByVal value As Double)
            pIv30R = value
        End Set
    End Property

    Public Property Iv31R() As Double
        Get
            Return pIv31R
        End Get
        Set(ByVal value As Double)
            pIv31R = value
        End Set
    End Property

    Public Property Iv32R() As Double
        Get
            Return pIv32R
        End Get
        Set(ByVal value As Double)
            pIv32R = value
        End Set
    End Property

    Public Property Iv33R() As Double
        Get
            Return pIv33R
        End Get
        Set(ByVal value As Double)
            pIv33R = value
        End Set
    End Property

    Public Property Iv61R() As Double
        Get
            ' Rounded like Iv61X.
            Return CDbl(Format(pIv61R, FormatPosStep))
        End Get
        Set(ByVal value As Double)
            pIv61R = value
        End Set
    End Property

    Public Property Iv62R() As Double
        Get
            ' Formatting 0 gives 0 at any number of places, so an Iv62R that was never set reads
            ' as 0 rather than failing the parse.
            Return CDbl(Format(pIv62R, FormatPosStep))
        End Get
        Set(ByVal value As Double)
            pIv62R = value
        End Set
    End Property

    Public Property TachoDirectionR() As String
        Get
            Return pTachoDirectionR
        End Get
        Set(ByVal value As String)
            ' R tacho direction is stored as given, with no link to any encoder value.
            pTachoDirectionR = value
        End Set
    End Property

    Public Property EncoderDirectionR() As String
        Get
            Return pEncoderDirectionR
        End Get
        Set(ByVal value As String)
            ' The setter stores the encoder direction for R as given. A later set replaces it with
            ' no check.
            pEncoderDirectionR = value
        End Set
    End Property
End Class
