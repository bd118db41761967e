' Percentages, culture-invariant parsing and formatting of numbers and dates, an ascending sort,
' and tolerance checks for numbers and colours. The TryParse-style functions return a success flag
' and on failure write a fallback into the ByRef result (NaN, 0, Decimal.MinValue, Int32.MinValue
' or DateTime.MinValue, depending on the function), so only the flag tells success. IsOnTolerance
' sizes its rounding with NrOfDecimalPoints, rounds through FormatNumber's invariant text and
' reads it back with DoubleTryParse; RoundToIntegerOrHalf also rounds through FormatNumber, and
' TryRound builds on DecimalTryParse.
Imports System.Globalization
Public NotInheritable Class lib_Math

#Region "reports"

    Public Shared Function PercentOf(ivVal100 As Double, ivValSegment As Double) As Double
        Dim lvTmp As Double
        Try
            ' Percent that ivValSegment is of ivVal100, e.g. (200, 50) gives 25; a zero total
            ' makes Double arithmetic give Infinity, or NaN for 0 of 0, without throwing.
            lvTmp = (ivValSegment * 100 / ivVal100)
        Catch ex As Exception
            lvTmp = Double.NaN
        End Try
        Return lvTmp
    End Function

    Public Shared Function PercentCalc(ivVal100 As Double, ivPercentSegment As Double) As Double
        Dim lvTmp As Double
        Try
            lvTmp = ivVal100 * ivPercentSegment / 100
        Catch ex As Exception
            lvTmp = Double.NaN
        End Try
        Return lvTmp
    End Function

#End Region


#Region "Convert"
    Public Shared Function TryRound(ivDouble As Double, ivDecimals As Integer, ByRef iovNumber As Decimal) As Boolean
        Try
            ' Text in exponent form, such as 1E-05, and NaN or Infinity fail Decimal.Parse's
            ' default style, so such values give False.
            If DecimalTryParse(ivDouble.ToString(CultureInfo.InvariantCulture), iovNumber) = True Then
                ' Decimal.Round rounds halves to even: 2.345 at 2 decimals gives 2.34; a decimal
                ' count outside 0 to 28 throws and gives False.
                iovNumber = Decimal.Round(iovNumber, ivDecimals)
                Return True
            End If
        Catch ex As Exception

        End Try
        iovNumber = Decimal.MinValue
        Return False
    End Function

    Public Shared Function DoubleTryParse(ivValue As String, ByRef iovResult As Double) As Boolean
        Try
            If String.IsNullOrWhiteSpace(ivValue) Then
                Throw New Exception
            End If
            iovResult = Double.Parse(ivValue, CultureInfo.InvariantCulture)
            Return True
        Catch ex As Exception
            iovResult = Double.NaN
            Return False
        End Try
    End Function

    Public Shared Function DoubleTryParse(ivValue As String, ivNumberStyle As CultureInfo, ByRef iovResult As Double) As Boolean
        Try
            If String.IsNullOrWhiteSpace(ivValue) Then
                Throw New Exception
            End If
            iovResult = Double.Parse(ivValue, ivNumberStyle)
            Return True
        Catch ex As Exception
            iovResult = Double.NaN
            Return False
        End Try
    End Function

    Public Shared Function DoubleTryParse(ivValue As Decimal, ByRef iovResult As Double) As Boolean
        Try
            iovResult = Convert.ToDouble(ivValue)
            Return True
        Catch ex As Exception
            iovResult = Double.NaN
            Return False
        End Try
    End Function

    Public Shared Function DecimalTryParse(ivValue As String, ByRef iovResult As Decimal) As Boolean
        Try
            If String.IsNullOrWhiteSpace(ivValue) Then
                Throw New Exception
            End If
            iovResult = Decimal.Parse(ivValue, CultureInfo.InvariantCulture)
            Return True
        Catch ex As Exception
            iovResult = Nothing
            Return False
        End Try
    End Function

    Public Shared Function DecimalTryParse(ivValue As Double, ByRef iovResult As Decimal) As Boolean
        Try
            ' Convert.ToDecimal throws for NaN, infinities and values beyond Decimal's range,
            ' which gives False and 0.
            iovResult = Convert.ToDecimal(ivValue)
            Return True
        Catch ex As Exception
            iovResult = Nothing
            Return False
        End Try
    End Function

    Public Shared Function IntegerTryParse(ivValue As String, ByRef iovResult As Integer) As Boolean
        Try
            If String.IsNullOrWhiteSpace(ivValue) Then
                Throw New Exception
            End If
            ' The default integer style accepts surrounding white space and a leading sign only,
            ' so "1.5" and "3000000000" both fail.
            iovResult = Integer.Parse(ivValue, CultureInfo.InvariantCulture)
            Return True
        Catch ex As Exception
            iovResult = Int32.MinValue
            Return False
        End Try
    End Function

    Public Shared Function FormatNumber(ivValue As Double, ivDecimalResolution As Integer) As String
        Dim lvResult As String
        Dim lvInternal As Integer
        Dim lvFormatNuberStr As String
        Try
            If ivDecimalResolution = 0 Then
                ' Convert.ToInt32 rounds halves to even (2.5 gives "2", 3.5 gives "4") and throws
                ' for NaN or values outside Int32, giving Nothing.
                lvInternal = Convert.ToInt32(ivValue)
                Return lvInternal.ToString
            End If

            ' One zero per decimal: 2 gives "0.00", so 3.14159 becomes "3.14", always with "."
            ' because of the invariant culture.
            lvFormatNuberStr = "0."
            For lvi = 1 To ivDecimalResolution
                lvFormatNuberStr = lvFormatNuberStr & "0"
            Next
            lvResult = ivValue.ToString(lvFormatNuberStr, CultureInfo.InvariantCulture)

        Catch ex As Exception
            Return Nothing
        End Try
        Return lvResult
    End Function

    Public Shared Function FormatDate(ivValue As DateTime) As String
        Dim lvResult As String
        Try
            ' Comparing with Nothing tests for DateTime.MinValue, so an unset date, including the
            ' one a failed DateTryParse leaves, gives Nothing.
            If ivValue = Nothing Then
                Throw New Exception
            End If
            lvResult = ivValue.ToString("o", CultureInfo.InvariantCulture)
        Catch ex As Exception
            Return Nothing
        End Try
        Return lvResult
    End Function

    Public Shared Function DateTryParse(ivValue As String, ByRef iovResult As DateTime) As Boolean
        Try
            If String.IsNullOrWhiteSpace(ivValue) Then
                Throw New Exception
            End If
            iovResult = DateTime.Parse(ivValue, CultureInfo.InvariantCulture)
            Return True
        Catch ex As Exception
            iovResult = Nothing
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Selection sort: each pass moves the smallest remaining value from ivValues to the result, so
    ''' the caller's list ends empty; [3, 1, 2] yields 1, 2, 3, and duplicates are kept. An empty or
    ''' null list throws in the loop and gives Nothing.
    ''' </summary>
    Public Shared Function OrderValues(ivValues As List(Of Integer)) As List(Of Integer)
        Try
            Dim lvList As New List(Of Integer)
            Dim lvPointer As Integer
            Dim lvLastValue As Integer

            Do While 1 = 1
                lvPointer = 0
                lvLastValue = Integer.MaxValue
                For lvi = 0 To ivValues.Count - 1
                    ' The strict comparison starting from Integer.MaxValue takes the first of
                    ' equal minimums; if every remaining value is MaxValue, the pointer stays 0,
                    ' which holds one too.
                    If lvLastValue > ivValues(lvi) Then
                        lvLastValue = ivValues(lvi)
                        lvPointer = lvi
                    End If
                Next
                lvList.Add(ivValues(lvPointer))
                ivValues.RemoveAt(lvPointer)
                If ivValues.Count = 0 Then
                    Exit Do
                End If
            Loop

            Return lvList

        Catch ex As Exception

        End Try
        Return Nothing
    End Function

#End Region


#Region "Evaluation"

    ''' <summary>
    ''' Unset means no comparison could be made; Higher and Lower tell where the first value lies
    ''' against the second.
    ''' </summary>
    Public Enum eToleranceResult
        Unset = 0
        OnTolerance = 1
        Higher = 2
        Lower = 3
    End Enum

    Public Shared Function IsOnTolerance(ivValue1 As Double, ivValue2 As Double, ivTolerance As Double) As eToleranceResult
        Dim lvDecimals As Integer
        Dim lvValue1 As String
        Dim lvValue2 As String
        Dim lvParsedValue1 As Double
        Dim lvParsedValue2 As Double
        Try
            ' Both values are rounded to the tolerance's own decimal count, e.g. one decimal for
            ' 0.5, and parsed back from that text.
            lvDecimals = NrOfDecimalPoints(ivTolerance)
            lvValue1 = FormatNumber(ivValue1, lvDecimals)
            lvValue2 = FormatNumber(ivValue2, lvDecimals)

            ' With a whole-number tolerance FormatNumber works at zero decimals and returns
            ' Nothing for a value outside Int32, so the parse fails and the result is Unset.
            If Not DoubleTryParse(lvValue1, lvParsedValue1) Then
                Return eToleranceResult.Unset
            End If
            If Not DoubleTryParse(lvValue2, lvParsedValue2) Then
                Return eToleranceResult.Unset
            End If

            ' With tolerance 0.5, 10.0 and 10.54 round to 10.0 and 10.5, exactly 0.5 apart, so
            ' OnTolerance although the raw gap is 0.54; 10.0 against 10.6 gives Lower.
            If Math.Abs(lvParsedValue1 - lvParsedValue2) <= ivTolerance Then
                Return eToleranceResult.OnTolerance
            End If
            If Math.Abs(lvParsedValue2 - lvParsedValue1) <= ivTolerance Then
                Return eToleranceResult.OnTolerance
            End If
            If lvParsedValue1 > lvParsedValue2 Then
                Return eToleranceResult.Higher
            Else
                Return eToleranceResult.Lower
            End If

        Catch ex As Exception
            'ignore
        End Try
        Return eToleranceResult.Unset
    End Function

    ''' <summary>
    ''' Counts the digits after "." in the shortest plain invariant text, never in exponent form: 0.25
    ''' gives 2, 3 gives 0 and 1E-05 gives 5. The result is -1 only when formatting throws.
    ''' </summary>
    Public Shared Function NrOfDecimalPoints(ivDouble As Double) As Integer
        Dim lvDecimal() As String = Nothing
        Dim lovCultureInfo As CultureInfo
        Try
            lovCultureInfo = CultureInfo.InvariantCulture
            lvDecimal = ivDouble.ToString("0." & New String("#"c, 340), lovCultureInfo).Split(lovCultureInfo.NumberFormat.NumberDecimalSeparator)
            ' Integers and the NaN and Infinity texts contain no ".", so the split yields one part
            ' and the count is 0.
            If lvDecimal Is Nothing OrElse lvDecimal.Length <> 2 Then
                Return 0
            Else
                Return lvDecimal(1).Length
            End If
        Catch ex As Exception
            Return -1
        End Try
    End Function

    Public Shared Function IsInteger(ivExpression As String) As Boolean
        Dim lvValue As Integer
        Try
            If String.IsNullOrWhiteSpace(ivExpression) Then
                Throw New Exception
            End If

            ' Accepts ASCII digits (codes 48 to 57) plus one "-" in first place with more after
            ' it: "-5" and "007" pass, "-", "5-", "+5" and " 5" fail. Only characters are checked,
            ' so digits beyond Integer's range still give True.
            For lvi = 0 To ivExpression.Length - 1
                lvValue = Asc(ivExpression.Substring(lvi, 1))
                If lvValue <> 45 Then
                    '45 = "-"
                    If lvValue < 48 OrElse lvValue > 57 Then
                        Throw New Exception
                    End If
                Else
                    If lvi > 0 OrElse ivExpression.Length = 1 Then
                        Throw New Exception
                    End If
                End If
            Next
        Catch ex As Exception
            Return False
        End Try

        Return True
    End Function

    Public Shared Function RoundToIntegerOrHalf(ByRef iovValue As Double) As Boolean
        Dim lvTemp() As String = Nothing
        Dim lvTempValue As String
        Try
            ' One decimal of invariant text splits into integer part and tenth digit, e.g. 2.26
            ' gives "2" and "3".
            lvTempValue = FormatNumber(iovValue, 1)

            If lvTempValue.IndexOf(",") > 0 Then
                lvTemp = lvTempValue.Split(Char.Parse(","))
            ElseIf lvTempValue.IndexOf(".") > 0 Then
                lvTemp = lvTempValue.Split(Char.Parse("."))
            End If

            ' NaN and infinities format without ".", so the value stays unchanged and the result
            ' is still True.
            If lvTemp Is Nothing OrElse lvTemp.Length <> 2 Then
                Return True
            Else
                ' Tenths 0 to 2 drop to the integer part, 8 and 9 step one away from zero, 3 to 7
                ' become the half: 2.24 gives 2, 2.26 gives 2.5, 2.79 gives 3, -2.3 gives -2.5.
                If lvTemp(1) = "0" Or lvTemp(1) = "1" Or lvTemp(1) = "2" Then
                    iovValue = CDbl(lvTemp(0))
                ElseIf lvTemp(1) = "8" Or lvTemp(1) = "9" Then
                    ' The sign comes from the text because "-0" parses to zero: -0.9 formats as
                    ' "-0.9" and must become -1.
                    iovValue = CDbl(lvTemp(0)) + If(lvTemp(0).StartsWith("-"), -1, 1)
                Else
                    iovValue = Double.Parse(lvTemp(0) & ".5", CultureInfo.InvariantCulture)
                End If
            End If

            Return True
        Catch ex As Exception
            'ignore
        End Try
        Return False
    End Function

    Public Shared Function ColorEquals(ivColor1 As Color, ivColor2 As Color, ivTolerance As Double, ivIgnoreAlphaChannel As Boolean) As Boolean
        Dim lvDifference As Int16
        Dim lvMaxDifference As Int16
        Try
            If ivColor1.IsEmpty Then
                Throw New Exception
            End If
            If ivColor2.IsEmpty Then
                Throw New Exception
            End If
            ' Sums the absolute channel differences; 765 and 1020 are the largest possible sums
            ' for three and four channels. Without alpha, gaps of 10 in R and 5 in B give 15 / 765
            ' * 100, about 1.96 percent, passing a tolerance of 2 and failing 1.5.
            lvDifference = Math.Abs(CShort(ivColor1.R) - CShort(ivColor2.R))
            lvDifference += Math.Abs(CShort(ivColor1.G) - CShort(ivColor2.G))
            lvDifference += Math.Abs(CShort(ivColor1.B) - CShort(ivColor2.B))

            If ivIgnoreAlphaChannel = True Then
                lvMaxDifference = 768 - 3
            Else
                lvMaxDifference = 1024 - 4
                lvDifference += Math.Abs(CShort(ivColor1.A) - CShort(ivColor2.A))
            End If

            ' Identical colours match even at zero or negative tolerance; any difference with such
            ' a tolerance gives False, as does Color.Empty on either side.
            If lvDifference = 0 Then
                Return True
            End If
            If ivTolerance <= 0 AndAlso lvDifference > 0 Then
                Throw New Exception
            End If

            Return (lvDifference / lvMaxDifference) * 100 <= ivTolerance
        Catch ex As Exception
            'ignore
        End Try
        Return False
    End Function


#End Region

End Class
