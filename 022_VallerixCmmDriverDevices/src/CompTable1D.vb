''' <summary>
''' Compensation Table entry. For each entry an instance of this class exists.
''' </summary>
''' <remarks>
''' </remarks>
Public Class CompTable1D
    ''' <summary>
    ''' Source and Target stay None when the parsing constructor gives up, and ToPMACFormat then
    ''' returns an empty string.
    ''' </summary>
    Public Source As CmcMotors = CmcMotors.None
    Public Target As CmcMotors = CmcMotors.None
    ''' <summary>
    ''' Range is the span of the table in encoder counts and Entries the number of table rows;
    ''' -1 marks a table that was never filled.
    ''' </summary>
    Public Range As Integer = -1
    Public Entries As Integer = -1
    Public Corrections As List(Of Integer)

    ''' <summary>
    ''' Constructor of class CompTable1D. Creates a new PMAC Compensation Table.
    ''' </summary>
    ''' <param name="sourceMotor">Must be same as target. Cross compensation is not implemented yet.</param>
    ''' <param name="targetMotor">Must be same as source. Cross compensation is not implemented yet.</param>
    ''' <param name="scaleResSource">Resolution in [mm] or [deg] per encoder count of source motor.</param>
    ''' <param name="startCoord">The source motor position [mm] or [deg] where the compensation should start.</param>
    ''' <param name="endCoord">The source motor position [mm] or [deg] where the compensation should end.</param>
    ''' <param name="stepsize">The stepsize that is used to sample the correction map. Stepsize of the Compensation Table. [mm] or [deg] (pos)</param>
    ''' <param name="dimension">The table dimension.</param>
    ''' <param name="corr">The correction map that was sampled with stepsize "stepsize". The unit is [mm] or [deg]</param>
    ''' <remarks>
    ''' Any Exception is driective for later time. (pos)
    ''' </remarks>
    Public Sub New(ByVal sourceMotor As CmcMotors, ByVal targetMotor As CmcMotors, _
                   ByVal scaleResSource As Double, ByVal startCoord As Double, _
                   ByVal endCoord As Double, ByVal stepsize As Double, _
                   ByVal dimension As Integer, ByVal corr As List(Of Double))

        ' corr must hold the sample at startCoord at index 0, then samples on whole multiples
        ' of stepsize with the zero position at index som_neg, and the sample at endCoord
        ' last. Example: start -12, end 12, step 5 gives samples at -12, -10, -5, 0, 5, 10,
        ' 12.
        Source = sourceMotor
        Target = targetMotor
        Entries = dimension
        ' Span in encoder counts. Example: 7 entries of 5 mm at 0.0001 mm per count give
        ' 350000. Math.Round rounds halves to even, and a result beyond the Integer range
        ' throws OverflowException on assignment.
        Range = System.Math.Round(dimension * stepsize / scaleResSource, 0)
        If endCoord < startCoord Then Throw New NotImplementedException()
        Dim som_neg As Integer = 0
        Dim temp As Double

        temp = startCoord
        ' Counts the whole steps from startCoord up to zero. Example: -12 with step 5 gives 3.
        ' stepsize must be positive, or this loop does not end for a negative start.
        Do While temp < 0.0
            som_neg += 1
            temp += stepsize
        Loop

        ' Every entry is stored relative to the sample at zero, so the zero position itself
        ' always reads 0.
        Dim table_zero_Sinc As Double = corr(som_neg)
        ' Entries are written in sixteenths of an encoder count. Example: 0.0005 mm at 0.0001
        ' mm per count is 5 counts, stored as 80.
        Dim pmacres As Double = 16.0 'acc. to Manual for pmac1

        Corrections = New List(Of Integer)()
        Dim positiveSideIndex As Integer
        ' Grid points above zero come first. The last sample, at endCoord, is handled below
        ' because it may lie off the grid.
        For positiveSideIndex = som_neg + 1 To corr.Count - 2
            Corrections.Add(CInt(System.Math.Round(((corr(positiveSideIndex) - table_zero_Sinc) / scaleResSource * pmacres), 0)))
        Next

        ' endCoord off the grid: the slope between the last grid point and endCoord is
        ' stretched to a full step, so the entry stands for the next grid point beyond
        ' endCoord. Example: last grid point 10, endCoord 12, step 5 gives delta_pos 0.4 and a
        ' value for 15.
        If (System.Math.Abs(endCoord Mod stepsize)) > (0.0) Then
            Dim delta_pos As Double = endCoord - (corr.Count - 2 - som_neg) * stepsize
            delta_pos = delta_pos / stepsize
            Dim addSteps As Double = ((corr(corr.Count - 1) - corr(corr.Count - 2)) / delta_pos)
            Dim limitCorr As Double = corr(corr.Count - 2) + addSteps
            Corrections.Add(CInt(System.Math.Round(((limitCorr - table_zero_Sinc) / scaleResSource * pmacres), 0)))
        ElseIf (System.Math.Abs(endCoord)) > (0.0) Then
            Corrections.Add(CInt(System.Math.Round(((corr(corr.Count - 1) - table_zero_Sinc) / scaleResSource * pmacres), 0)))
        End If

        ' Same extrapolation outward past startCoord. delta_neg is negative: start -12 with
        ' first grid point -10 gives -0.4, so the entry stands for -15.
        If (System.Math.Abs(startCoord Mod stepsize)) > (0.0) Then
            Dim delta_neg As Double = startCoord - (1 - som_neg) * stepsize
            delta_neg = delta_neg / stepsize
            Dim addSteps As Double = ((corr(1) - corr(0)) / delta_neg)
            Dim limitCorr As Double = corr(1) + addSteps
            Corrections.Add(CInt(System.Math.Round(((limitCorr - table_zero_Sinc) / scaleResSource * pmacres), 0)))
        Else
            Corrections.Add(CInt(System.Math.Round(((corr(0) - table_zero_Sinc) / scaleResSource * pmacres), 0)))
        End If

        Dim negativeSideIndex As Integer
        ' The negative side follows in ascending order and ends with the zero sample. The
        ' table therefore starts one step above zero and wraps round. With a nonzero endCoord
        ' it holds corr.Count entries, and dimension must match that count for ToPMACFormat to
        ' accept it.
        For negativeSideIndex = 1 To som_neg
            Corrections.Add(CInt(System.Math.Round(((corr(negativeSideIndex) - table_zero_Sinc) / scaleResSource * pmacres), 0)))
        Next

    End Sub

    ''' <summary>
    ''' This constructor is equal to FormatForPMAC (reverse). It corrects the errors, that were discovered in the intensive Tests
    ''' </summary>
    ''' <param name="pmacFormat">Format of PMAC.</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal pmacFormat As String())
        ' pmacFormat(0) must be the DEFINE COMP line, followed by Entries value lines. The
        ' comment line that ToPMACFormat writes first has to be dropped before parsing. Input
        ' that is too short leaves every field at its default.
        If pmacFormat.Length < 3 Then Exit Sub
        Dim startind As Integer
        Dim endind As Integer
        Dim tempstring As String
        Try
            tempstring = pmacFormat(0)
            startind = tempstring.IndexOf("#") + 1

            endind = tempstring.IndexOf("DEFINE")

            If startind < 0 Or endind < 0 Then Exit Sub
            If endind - startind <= 0 Then Exit Sub
            ' Example: "#1 DEFINE COMP 7, 350000" gives motor 1, 7 entries and range 350000.
            Dim TempUse As Integer = Convert.ToInt32(tempstring.Substring(startind, endind - startind).Trim())
            Target = CType(TempUse, CmcMotors)
            Source = Target

            startind = tempstring.IndexOf("COMP") + 4
            endind = tempstring.IndexOf(",")

            If startind < 0 Or endind < 0 Then Exit Sub
            If endind - startind <= 0 Then Exit Sub
            Dim TempUse2 As Integer = Convert.ToInt32(tempstring.Substring(startind, endind - startind).Trim())
            Entries = TempUse2

            startind = tempstring.IndexOf(",") + 1
            ' At least two characters must follow the comma; ToPMACFormat always writes a
            ' space there.
            If startind < 0 Or (tempstring.Length - startind - 1) <= 0 Then Exit Sub
            Dim TempUse3 As Integer = Convert.ToInt32(tempstring.Substring(startind).Trim())
            Range = TempUse3

            Corrections = New List(Of Integer)

            Dim tempcount As Integer
            ' Missing or non-numeric value lines throw and end in the catch below.
            For tempcount = 1 To Entries
                tempstring = pmacFormat(tempcount).Trim()
                Corrections.Add(Convert.ToInt32(tempstring))
            Next
        Catch ex As Exception
            Target = CmcMotors.None
            Source = CmcMotors.None
        End Try
    End Sub

    ''' <summary>
    ''' This function is used to send the table to the Controller. The format is strictly like comp.pmc
    ''' </summary>
    ''' <returns>Correction Table. One Item for each row of the table</returns>
    ''' <remarks></remarks>
    Public Function ToPMACFormat() As String
        ' An unfilled table, or one whose entry count disagrees with Entries, yields an empty
        ' string rather than a partial table.
        If Source = CmcMotors.None Or Target = CmcMotors.None Or Entries = -1 Then Return String.Empty
        If Corrections.Count <> Entries Then Return String.Empty

        Dim ReturnString As String = String.Empty
        Dim tempcount As Integer

        ReturnString = ReturnString & ";#" & CInt(Target) & " " & CType(Target, CmcMotors).ToString() + " Axis" & _
                    Environment.NewLine
        ' Only tables in which a motor compensates itself can be written; cross tables throw.
        If Source = Target Then
            ReturnString = ReturnString & "#" & CInt(Target) & " DEFINE COMP " & Entries & ", " & Range & Environment.NewLine
        Else
            Throw New NotImplementedException()
        End If
        For tempcount = 0 To Entries - 1
            ReturnString = ReturnString & Corrections(tempcount).ToString() & Environment.NewLine
        Next
        Return ReturnString
    End Function

    ''' <summary>
    ''' Call the member function, using this object as the correction table of the source motor, and as the correction and stepsize of the source motor.
    ''' NOTE: TARGET MUST NOT BE SAME AS CONTROLLER OBJECT DESCRIBES
    ''' </summary>
    ''' <param name="scaleResSource"></param>
    ''' <param name="startCoord"></param>
    ''' <param name="endCoord"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetCorrectionMap(ByVal scaleResSource As Double, ByVal startCoord As Double, ByVal endCoord As Double) As Double(,)
        ' Recovers the step size the table was built with. Example: 350000 counts at 0.0001 mm
        ' over 7 entries gives 5 mm.
        Dim dstep As Double = (Me.Range * scaleResSource) / Me.Entries
        If endCoord < startCoord Or dstep < 0 Or scaleResSource <= 0 Then Return Nothing
        Return CompTable1D.Decipher(Corrections.ToArray(), scaleResSource, startCoord, endCoord, dstep, Me.Entries)
    End Function

    ''' <summary>
    ''' Deciphers Correctionstable and returns X,Y with X als [mm] or[deg] and Y als [mm] or [deg]
    ''' </summary>
    ''' <param name="corr"></param>
    ''' <param name="scaleRes"></param>
    ''' <param name="coord_min"></param>
    ''' <param name="coord_max"></param>
    ''' <param name="dstep"></param>
    ''' <param name="dimension"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function Decipher(ByVal corr As Integer(), ByVal scaleRes As Double, ByVal coord_min As Double, ByVal coord_max As Double, ByVal dstep As Double, ByVal dimension As Integer) As Double(,)

        ' Turns table entries back into rows of position and correction in mm or deg. Table
        ' index 0 is one step above zero and the zero point is last, as the constructor writes
        ' them. dstep must be positive, or the counting loops below may not end.
        Dim pmacres As Double = 16.0 'acc. to Manual for pmac1
        ' Tolerance for treating coord_min or coord_max as exactly zero.
        Dim tablebasepoint As Double = 1.0E-06
        Dim direction As Double
        Dim tempdouble As Double
        direction = 0 - coord_min
        Dim totalcount As Double
        Dim neg_entries As Integer = 0
        tempdouble = 0.0
        ' Counts whole steps to reach at or below coord_min, and below at or above coord_max.
        ' Example: -12 to 12 with step 5 gives 3 and 3.
        Do While tempdouble > coord_min
            neg_entries += 1
            tempdouble -= dstep
        Loop
        totalcount = coord_max
        Dim pos_entries As Integer = 0
        tempdouble = 0.0
        Do While tempdouble < coord_max
            pos_entries += 1
            tempdouble += dstep
        Loop

        ' One row per entry: column 0 holds the position, column 1 the correction. Unfilled
        ' rows stay zero, and so does the whole map when the bounds fit none of the cases
        ' below.
        Dim map(dimension - 1, 1) As Double
        Dim entrycount_inx As Integer
        If dimension = 2 Then
            entrycount_inx = 0
            ' Converts sixteenths of a count back into mm or deg. Example: 80 at 0.0001 mm per
            ' count is 0.0005 mm.
            Dim conv As Double = scaleRes / pmacres
            ' In a two-entry table the zero point is always index 1, whichever end lies at
            ' zero.
            If System.Math.Abs(coord_min) < tablebasepoint Then
                map(entrycount_inx, 0) = coord_min
                map(entrycount_inx, 1) = corr(1) * conv
                entrycount_inx += 1
                map(entrycount_inx, 0) = coord_max
                map(entrycount_inx, 1) = corr(0) * conv
            ElseIf System.Math.Abs(coord_max) < tablebasepoint Then
                map(entrycount_inx, 0) = coord_min
                map(entrycount_inx, 1) = corr(0) * conv
                entrycount_inx += 1
                map(entrycount_inx, 0) = coord_max
                map(entrycount_inx, 1) = corr(1) * conv
            End If

        ElseIf dimension = 3 Then
            entrycount_inx = 0
            Dim conv As Double = scaleRes / pmacres
            If System.Math.Abs(coord_min) < tablebasepoint Then
                map(entrycount_inx, 0) = coord_min
                map(entrycount_inx, 1) = corr(2) * conv
                entrycount_inx += 1
                map(entrycount_inx, 0) = dstep
                map(entrycount_inx, 1) = corr(0) * conv
                entrycount_inx += 1
                map(entrycount_inx, 0) = coord_max
                map(entrycount_inx, 1) = corr(1) * conv
            ElseIf System.Math.Abs(coord_max) < tablebasepoint Then
                map(entrycount_inx, 0) = coord_min
                map(entrycount_inx, 1) = ((coord_min + dstep * neg_entries) / dstep * (corr(1) - corr(0)))
                map(entrycount_inx, 1) = corr(0) + map(entrycount_inx, 1)
                map(entrycount_inx, 1) = (map(entrycount_inx, 1) * conv)
                entrycount_inx += 1
                map(entrycount_inx, 0) = -dstep
                map(entrycount_inx, 1) = (corr(1) * conv)
                entrycount_inx += 1
                map(entrycount_inx, 0) = coord_max
                map(entrycount_inx, 1) = (corr(2) * conv)
            Else
                map(entrycount_inx, 0) = coord_min
                map(entrycount_inx, 1) = ((coord_min + dstep * neg_entries) / dstep * (corr(2) - corr(1)))
                map(entrycount_inx, 1) = corr(1) + map(entrycount_inx, 1)
                map(entrycount_inx, 1) = (map(entrycount_inx, 1) * conv)
                entrycount_inx += 1
                map(entrycount_inx, 0) = 0
                map(entrycount_inx, 1) = (corr(2) * conv)
                entrycount_inx += 1
                map(entrycount_inx, 0) = coord_max
                map(entrycount_inx, 1) = (-coord_max / dstep * (corr(2) - corr(0)))
                map(entrycount_inx, 1) = corr(2) + map(entrycount_inx, 1)
                map(entrycount_inx, 1) = (map(entrycount_inx, 1) * conv)
            End If
        ElseIf neg_entries + pos_entries + 1 = dimension Or neg_entries + pos_entries = dimension Then
            Dim tobecont As Integer = pos_entries
            entrycount_inx = 0
            Dim conv As Double = scaleRes / pmacres
            If neg_entries + pos_entries = dimension Then tobecont -= 1
            Dim calcref As Integer = tobecont + 1
            ' Wraps to index 0 when tobecont is the last entry.
            If (tobecont + 1) >= dimension Then calcref = 0
            map(entrycount_inx, 0) = coord_min
            map(entrycount_inx, 1) = ((coord_min + dstep * neg_entries) / dstep)
            map(entrycount_inx, 1) = map(entrycount_inx, 1) * (corr(calcref) - corr(tobecont))
            map(entrycount_inx, 1) = corr(tobecont) + map(entrycount_inx, 1)
            map(entrycount_inx, 1) = (map(entrycount_inx, 1) * conv)
            entrycount_inx += 1
            Dim hilfscount As Integer
            If (tobecont + 1) <= dimension - 1 Then
                For hilfscount = (tobecont + 1) To (dimension - 1)
                    ' Row neg_entries lands on position zero; earlier rows are negative.
                    map(entrycount_inx, 0) = (dstep * (entrycount_inx - neg_entries))
                    map(entrycount_inx, 1) = corr(hilfscount) * conv
                    entrycount_inx += 1
                Next
            End If
            If tobecont > 1 Then
                Dim diff_neg As Integer = 0
                For hilfscount = diff_neg To (tobecont - 2)
                    map(entrycount_inx, 0) = (dstep * (entrycount_inx - neg_entries))
                    map(entrycount_inx, 1) = corr(hilfscount) * conv
                    entrycount_inx += 1
                Next
                map(entrycount_inx, 0) = coord_max
                map(entrycount_inx, 1) = ((coord_max - dstep * (pos_entries - 1)) / dstep * (corr(tobecont - 1) - corr(tobecont - 2)))
                map(entrycount_inx, 1) = corr(tobecont - 2) + map(entrycount_inx, 1)
                map(entrycount_inx, 1) = (map(entrycount_inx, 1) * conv)
            ElseIf coord_max > 0 Then
                map(entrycount_inx, 0) = coord_max
                map(entrycount_inx, 1) = coord_max / dstep * corr(0)
                map(entrycount_inx, 1) = map(entrycount_inx, 1) * conv
            End If
        End If

        Return map
    End Function
End Class
