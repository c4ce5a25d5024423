Option Explicit On
Option Compare Binary
Imports System.Text.RegularExpressions

''' <summary>
''' Formats one value through the first printf-like token in the format string (%u %lu %d %ld %s %b
''' %lb %x %lx %k %lt, with an optional width). Each call rewrites instance fields, so concurrent
''' calls on one instance interfere.
''' </summary>
<Serializable()> Public Class Courier_formatter
    Private Const SUPPORTED_PRECISION As Integer = 3

#Region " Member Variables "

    Private mFormat_string As String

    ' These tables are designed for creating mantissa in range
    ' 1>AbsX>=0.001 in no more than two steps. If these are
    ' each held separately then the table must be big enough
    ' to shift the largest and smallest possible types to
    ' within this range: -256 to + 300. If these are collated
    ' then the tables only need to be big enough to represent
    ' the much more limited exponent. If the resolution of the
    ' mantissa is limited to within 0.001 then the exponent
    ' will be a multiple of three. If the exponent is stated
    ' as negative then [powers of 1000] should be inverted and
    ' treated as multipliers.
    '
    ' A more space efficient way of multiplying as a
    ' sequence of powers of two with an accumulator which
    ' stores the powers until the last one gets used. The
    ' first power in the series gives the permissible range
    ' of the multiplication, the subsequent powers are successive
    ' powers of the factor that extends the range times two.
    '
    Private mExp_neg_table() As Double = {}
    Private mExp_pos_table() As Double = {}

    Private MAX_POWER As Integer

    Private mMult_neg_table() As Char = {}
    Private mMult_pos_table() As Char = {}

    ''' <summary>
    ''' Holds the token with width digits removed. The ArrayList overload reads it straight after
    ''' its own call, so no other formatting may happen in between.
    ''' </summary>
    Private mLocal_format_str As String

#End Region

#Region " Construction/destruction "

    Public Sub New(ByVal Format_string As String)
        mFormat_string = Format_string
        mLocal_format_str = ""

        mExp_neg_table = New Double() {1.0E-256, 1.0E-128, 1.0E-64, 1.0E-32, _
                                       1.0E-16, 0.00000001, 0.0001, 0.01, 0.1, 1}
        mExp_pos_table = New Double() {1.0E+256, 1.0E+128, 1.0E+64, 1.0E+32, _
                                       1.0E+16, 100000000, 10000, 100, 10, 1}
        mMult_neg_table = New Char() {"m"c, "u"c, "n"c, "p"c, "f"c, "a"c}
        mMult_pos_table = New Char() {"k"c, "M"c, "G"c, "T"c, "P"c, "E"c}

        ' You can set this once the lower limit is known to make the mathematics easier
        MAX_POWER = CInt(Math.Log10(mExp_pos_table(0)))
    End Sub

#End Region

#Region " Properties "

    Public Property Format_string() As String
        Get
            Return mFormat_string
        End Get
        Set(ByVal Value As String)
            mFormat_string = Value
        End Set
    End Property
#End Region

#Region " Methods "


    Public Overridable Function Format_value(ByVal The_value As Object) As String
        Dim Returned As String = ""
        Dim Formatted As String = ""
        Dim Precision As Integer = -1

        ' VB compares a Nothing string as equal to "", so a missing format string also returns "".
        If The_value Is Nothing Or mFormat_string = "" Then
            Return ""
        End If

        ' Pull out any precision number
        Formatted = Regex.Match(mFormat_string, "%[.0-9ludsbxtk]+").Value

        ' Remove any precision number from the format string
        mLocal_format_str = Regex.Replace(Formatted, "[.0-9]", "")
        If (mLocal_format_str <> Formatted) Then
            ' The "0" prefix turns an empty match into 0, and "%16b" gives "016", i.e. 16.
            ' Precision stays -1 when the token has no digits.
            Precision = "0" + Regex.Match(Formatted, "[0-9]+(?=.)").Value
        End If

        If (mLocal_format_str = "%u") Then
            Returned = CType(The_value, UInteger)

        ElseIf (mLocal_format_str = "%lu") Then
            Returned = CType(The_value, ULong)

        ElseIf (mLocal_format_str = "%d") Then
            Returned = CType(The_value, Integer)

        ElseIf (mLocal_format_str = "%ld") Then
            Returned = CType(The_value, Long)

        ElseIf (mLocal_format_str = "%s") Then
            Returned = CType(The_value, String)

        ElseIf (mLocal_format_str = "%b") Or (mLocal_format_str = "%lb") Then
            ' Without a width (Precision -1) the bit string is empty. Widths above 32 overflow
            ' CUInt.
            Returned = Convert_Int_to_Bitstring(CType(The_value, UInteger), Precision)

        ElseIf (mLocal_format_str = "%x") Or (mLocal_format_str = "%lx") Then
            ' 255 with "%4x" gives "00FF". With no width it gives "FF".
            Returned = CType(The_value, UInteger).ToString("X" & IIf(Precision > 0, Precision.ToString("D"), ""))
        ElseIf (mLocal_format_str = "%k") Then
            Returned = Convert_Courier_num_to_string(CType(The_value, ArrayList))
        ElseIf (mLocal_format_str = "%lt") Then
            Returned = Convert_Date_and_time(CType(The_value, ArrayList), True)
        Else
            ' Also raised when the format string holds no % token at all.
            Throw New Exception("Courier_formatter::Format_value()  -- Unrecognised format string '" & mFormat_string & "'")
        End If

        ' Every occurrence of the token is replaced.
        Returned = Replace(mFormat_string, Formatted, Returned)

        Return Returned
    End Function

    Public Overridable Function Format_value(ByVal The_value As Object, _
                                             ByVal Courier_DT As Byte) As String

        Dim Returned As String
        Dim Entry_Format_string As String = mFormat_string

        ' Undefined and unknown codes set an empty format, so the result is "" rather than an
        ' exception.
        Select Case (Courier_DT)
            Case 24 ' U8
                mFormat_string = "%s"
            Case 28 ' I8
                mFormat_string = "%s"
            Case 32 ' Bitstring
                mFormat_string = "%16b"
            Case 36 ' unsigned integer
                mFormat_string = "%u"
            Case 40 ' signed integer
                mFormat_string = "%ld"
            Case 44 ' Physical value
                mFormat_string = "%k"
            Case 60 ' Date Time
                mFormat_string = "%lt"
            Case 68 ' Hex Dump
                mFormat_string = "[%4x]"
            Case 80 ' String
                mFormat_string = "%s"
            Case 25, 27, 29, 31, 33, 35, 37, 39, 41, 43, _
               45, 47, 48, 49, 50, 51, 52, 53, 54, 55, _
               56, 57, 58, 59, 61, 63, 64, 65, 66, 67, _
               69, 71, 72, 73, 74, 75, 76, 77, 78, 79 ' Undefined
                mFormat_string = ""
            Case Else
                mFormat_string = ""
        End Select

        ' Restores the caller's format string, also when formatting throws.
        Try
            Returned = Format_value(The_value)
        Finally
            mFormat_string = Entry_Format_string
        End Try
        Return Returned
    End Function

    Public Overridable Function Format_value(ByVal The_value As Object, _
                                             ByVal Strings As ArrayList) As String

        Dim Returned As String
        Dim Index As Integer

        Returned = Format_value(The_value)

        ' If we have access to strings then output as strings is more sensible.
        If (mLocal_format_str = "%b") Or (mLocal_format_str = "%lb") Then
            Dim This_char() As Char = Returned.ToCharArray
            Dim Work_str As String
            Returned = ""
            For Index = 0 To Strings.Count - 1
                Work_str = Strings.Item(Index) & vbTab
                If This_char(UBound(This_char) - Index) = "1"c Then
                    Work_str &= "ON"
                Else
                    Work_str &= "OFF"
                End If
                Returned &= vbTab & Work_str & vbCrLf
            Next
        Else
            Returned = Returned
        End If

        Return Returned
    End Function
#End Region

#Region " Private methods "

    ''' <summary>
    ''' Most significant bit first: 5 with 4 bits gives "0101". Higher bits are ignored, and 0 or
    ''' fewer bits give "".
    ''' </summary>
    Private Function Convert_Int_to_Bitstring(ByVal The_integer As UInteger, _
                                              ByVal Number_of_bits As Integer) _
                                              As String
        Dim Bit_num As Integer = 1
        Dim Bit As UInteger
        Dim Returned As String = ""

        ' The first mask is 2^(n-1), computed in Double, so n up to 32 fits a UInteger.
        Bit = CUInt(2 ^ Number_of_bits / 2)
        While (Bit_num <= Number_of_bits)
            If (The_integer And Bit) = Bit Then
                Returned &= "1"
            Else
                Returned &= "0"
            End If
            Bit = CUInt(Bit / 2)
            Bit_num += 1
        End While

        Return Returned
    End Function

    Private Structure COURIER_NUMBER_DATA
        Dim Value As Double
        Dim Exponent As Integer
        Dim Multiplier As Char
        Dim Units As String
        Dim Is_negative As Boolean
        Dim DP_Offset As Integer
        Dim strNumber As String
    End Structure

    ' Deals with all permutations of the following:
    '   Courier number without multiplier
    '   Courier number wit  multiplier
    '   Pure number
    '   Strings
    Private Function Convert_Courier_num_to_string(ByVal Courier_value As ArrayList) As String
        ' Item 0 is the numeric value and item 1 the units, so the list needs at least two items.
        Dim Courier_data As COURIER_NUMBER_DATA
        Dim Process_as_number As Boolean = False

        With Courier_data
            .strNumber = ""
            .Value = CDbl(Courier_value.Item(0))
            .Units = CStr(Courier_value.Item(1))
            .Is_negative = False
        End With

        ' If the number evaluates to 0 just display it as is
        If Courier_data.Value = 0 Then
            ' Zero skips normalisation. With prefixed units a space follows, giving "    0 A".
            Courier_data.strNumber = "    0"
            Process_as_number = False
        Else
            ' Test for pure number or straight string
            If (Courier_data.Units <> "%") _
                AndAlso ((Courier_data.Units <> "") _
                Or ((Courier_data.Units = "") And (Courier_data.Value >= 1))) _
                Then
                Process_as_number = Process_Courier_data_common(Courier_data)
            Else
                ' Half num handled as string
                Courier_data.strNumber = Courier_data.Value.ToString
                If Courier_data.strNumber.IndexOf("."c) <> -1 Then
                    Dim Parts() As String = Courier_data.strNumber.Split(CType(".", Char))
                    ' Keeps exactly three decimals, cut rather than rounded: 0.5 gives "0.500" and
                    ' 0.12345 gives "0.123". ToString already carries any minus sign, and
                    ' Is_negative stays False.
                    Courier_data.strNumber = Parts(0) & "." & Parts(1).PadRight(3, "0"c).Substring(0, 3)
                Else
                    Courier_data.strNumber = ""
                    ' No point in the text means a whole number, which takes the number path.
                    Process_as_number = Process_Courier_data_common(Courier_data)
                End If
            End If
        End If

        ' Final conversion of data to string.
        If (Process_as_number = True) Then
            ' If we can use a multiplier then do so.
            If (Is_multiplier_used(Courier_data.Units) = True) Then
                If (Get_multiplier(Courier_data) = True) Then
                    Courier_data.strNumber = Courier_data.strNumber & CStr(Courier_data.Multiplier)
                Else
                    Add_exponent(Courier_data)
                End If
            Else
                ' User doesn't expect multiple to be used and we cannot.
                Add_exponent(Courier_data)
            End If
        Else
            ' A space stands where a prefix would go, so the units still follow a gap.
            If (Is_multiplier_used(Courier_data.Units) = True) Then
                ' we have a number that needs no Multiplier. Need a space though
                Courier_data.strNumber = Courier_data.strNumber & " "
            End If
        End If

        ' Normalise_number split the sign off, so it is put back in front of the finished digits.
        If Courier_data.Is_negative Then
            Courier_data.strNumber = "-" & Courier_data.strNumber
        End If

        Courier_data.strNumber = Courier_data.strNumber & Courier_data.Units

        Return (Courier_data.strNumber)
    End Function

    ''' <summary>
    ''' Item 0 holds day, month (1 to 12) and year, and item 1 holds hours, minutes, seconds and
    ''' milliseconds. Years below 1994 get 2000 added, so {7,3,24},{9,5,2,40} gives "07 Mar 2024
    ''' 09:05:02.040".
    ''' </summary>
    Private Function Convert_Date_and_time(ByVal DateTime As ArrayList, _
                                           ByVal Long_format As Boolean) As String
        Dim dtCourierDate(2) As Integer         ' dd mmm yyyy
        Dim dtCourierTime(3) As Integer         ' hh:mm:ss.mil
        Dim strOutput As String

        ' unpack..
        dtCourierDate = CType(DateTime.Item(0), Integer())
        dtCourierTime = CType(DateTime.Item(1), Integer())

        strOutput = String.Format("{0:00} {1} {2:0000} {3:00}:{4:00}:{5:00}.{6:000}", _
                                    dtCourierDate(0), _
                                    MonthName(dtCourierDate(1), True), _
                                    IIf(dtCourierDate(2) >= 1994, _
                                        dtCourierDate(2), _
                                        dtCourierDate(2) + 2000), _
                                    dtCourierTime(0), _
                                    dtCourierTime(1), _
                                    dtCourierTime(2), _
                                    dtCourierTime(3))

        Return (strOutput)
    End Function

    ' Max Range to be considered as Ringing stable
    ' is the sig_digits plus one.
    ' This causes rounding up to shift the number
    ' of whole digits upwards. Its an issue for small   numbers!
    '
    Private Function Process_Courier_data_common( _
        ByRef Courier_data As COURIER_NUMBER_DATA) As Boolean

        ' Returns False when the value is written plainly and True when the caller must add a
        ' prefix or exponent. Either way strNumber holds digits including the point.
        Dim Original_exponent As Integer
        Dim Original_value As Double

        Process_Courier_data_common = True

        Normalise_number(Courier_data)

        ' Keep copy of the raw data incase form 0.1 presentation image.
        Original_value = Courier_data.Value
        Original_exponent = Courier_data.Exponent

        ' Pad out the digits
        If (Courier_data.Exponent >= -1) _
           And (Courier_data.Exponent < SUPPORTED_PRECISION) Then
            ' First do full width presentation (0.1 if required)
            If Produce_SigFig_Digits_and_round(Courier_data, SUPPORTED_PRECISION) Then
                ' A carry turned 9.99.. into 10.0, so one more whole digit.
                Courier_data.DP_Offset += 1
                Courier_data.Exponent += 1
            End If
            ' Only exponents 0 to 2 after rounding are printed plainly, e.g. 123.456 A gives 123.5
            ' A. Four digits appear because the digit loop runs to Sig_digits inclusive.
            If (Courier_data.Exponent >= 0) _
                And (Courier_data.Exponent < SUPPORTED_PRECISION) Then
                Process_Courier_data_common = False
                Truncate_and_pad(Courier_data, SUPPORTED_PRECISION)
                Add_Decimal_Point(Courier_data)
            End If
        End If

        If Process_Courier_data_common = True Then
            ' Back to original number
            Courier_data.Value = Original_value
            Courier_data.Exponent = Original_exponent

            Make_exp_multiple_of_three(Courier_data)
            If Produce_SigFig_Digits_and_round(Courier_data, SUPPORTED_PRECISION) Then
                Courier_data.DP_Offset += 1
                ' The carry added a whole digit. At three or more whole digits, the point moves to
                ' the front and the exponent steps up by three, so 999.96 A gives .1000kA.
                If Courier_data.DP_Offset >= SUPPORTED_PRECISION Then
                    Courier_data.DP_Offset = 0
                    Courier_data.Exponent += 3
                End If
            End If
            Truncate_and_pad(Courier_data, SUPPORTED_PRECISION)
            Add_Decimal_Point(Courier_data)
        End If

    End Function

    ' Modifies the structure element containing the
    ' value so that it lies between 1 and 9.99999999999
    ' or is a zero and adjusts the remaining elements of
    ' the structure accordingly.
    Private Sub Normalise_number(ByRef Courier_data As COURIER_NUMBER_DATA)
        Dim Mult_Index As Integer
        Dim Shift As UInteger

        If (Courier_data.Value < 0) Then
            Courier_data.Is_negative = True
            Courier_data.Value = -Courier_data.Value
        End If

        If (Courier_data.Value = 0) Then
            Courier_data.Exponent = 0
            Courier_data.DP_Offset = 0
            Return
        End If

        ' Use a binary search routine to find required power
        ' for negative powers
        Shift = CUInt(MAX_POWER)
        Mult_Index = 0
        Courier_data.Exponent = 0
        While (Courier_data.Value < 1)
            While (Courier_data.Value < mExp_neg_table(Mult_Index + 1))
                Courier_data.Value /= mExp_neg_table(Mult_Index)
                Courier_data.Exponent -= CInt(Shift)
            End While
            Shift >>= 1
            Mult_Index += 1
        End While

        ' Use a binary search routine to find required power
        Mult_Index = 0
        Shift = CUInt(MAX_POWER)
        ' For example, 123.456 becomes 1.23456 with exponent 2.
        While (Courier_data.Value >= 10)
            While (Courier_data.Value >= mExp_pos_table(Mult_Index))
                Courier_data.Value /= mExp_pos_table(Mult_Index)
                Courier_data.Exponent += CInt(Shift)
            End While
            Shift >>= 1
            Mult_Index += 1
        End While

        ' Counts the whole digits once the exponent is lowered to a multiple of three: 2 gives 3,
        ' 4 gives 2, -1 gives 3, -3 gives 1. VB Mod keeps the dividend's sign, hence the +3 and
        ' the fold from 4 back to 1.
        If (Courier_data.Exponent >= 0) Then
            Courier_data.DP_Offset = (Courier_data.Exponent Mod 3) + 1
        Else
            Courier_data.DP_Offset = (Courier_data.Exponent Mod 3) + 3 + 1
            If (Courier_data.DP_Offset = 4) Then
                Courier_data.DP_Offset = 1
            End If
        End If

    End Sub

    ' Returns True if rounding affected the whole digits
    Private Function Produce_SigFig_Digits_and_round(ByRef Courier_data As COURIER_NUMBER_DATA, _
                                                     ByVal Sig_digits As Integer) As Boolean
        ' assert Courier_data.Value >> 0 and is not zero
        ' assert Sig_digits >= 1
        ' return strNumber with digits representing Value rounded off at Sig_digits.
        ' ie: 2.7655 -> 2.77 for Sig_digits = 2.

        Dim LRound As Integer
        Dim Loop_index As Integer
        Dim Round_digit As Integer
        Dim Saved_digits() As Char
        Dim Ringing As Boolean = False

        Courier_data.strNumber = " "

        ' Writes Sig_digits+1 digits after a leading space, e.g. 1.23456 with 3 gives " 1235"
        ' after rounding. Add_Decimal_Point later shifts the space out.
        For Loop_index = 0 To Sig_digits
            Round_digit = CInt(Fix(Courier_data.Value))
            Courier_data.strNumber &= Chr(Round_digit + AscW("0"c))
            Courier_data.Value = (Courier_data.Value - Round_digit) * 10
        Next

        Saved_digits = Courier_data.strNumber.ToCharArray
        LRound = UBound(Saved_digits)

        ' If first supressed digit equals or exceeds 5 then round
        If (Fix(Courier_data.Value) >= 5) Then
            Do
                If (Asc(Saved_digits(LRound)) >= AscW("9"c)) Then
                    If LRound <= 1 Then
                        Saved_digits(LRound) = "1"c
                        Ringing = True
                    Else
                        Saved_digits(LRound) = "0"c
                    End If
                Else
                    Saved_digits(LRound) = Chr(Asc(Saved_digits(LRound)) + 1)
                    Exit Do
                End If
                LRound -= 1
            Loop While (LRound > 0)
        End If
        Courier_data.strNumber = New String(Saved_digits)
        Return (Ringing)
    End Function

    ' Prior to adding  places to remove ambiguities by
    ' Establishing a full width field. (ie: Dont' return
    ' 100mA as 1.00mA possible in major league presentations.
    ' we have to store the number as a 0.1 presentation as well. eg: 100mA OK
    Private Sub Truncate_and_pad(ByRef Courier_data As COURIER_NUMBER_DATA, _
                                 ByVal Sig_digits As Integer)
        Dim The_digits() As Char
        Dim Loop_index As Integer

        ' Pad out array to include and extra index if required
        The_digits = Courier_data.strNumber.ToCharArray()
        ' Makes index DP_Offset+1 exist so whole digits can sit before the point.
        If (The_digits.GetUpperBound(0) < Courier_data.DP_Offset + 1) Then
            ReDim Preserve The_digits(Courier_data.DP_Offset + 1)
        End If


        For Loop_index = Sig_digits To Courier_data.DP_Offset
            If (String.IsNullOrEmpty(The_digits(1 + Loop_index))) Then
                The_digits(1 + Loop_index) = "0"c
            End If
        Next
        Courier_data.strNumber = New String(The_digits)
    End Sub

    ' Works with strNumber.
    ' Inserts a decimal point at DP_Offset,
    ' Ensures that the field is always one character longer
    ' than Sig_digits.
    ' ie: no implied decimal point here!!
    Private Sub Add_Decimal_Point(ByRef Courier_data As COURIER_NUMBER_DATA)
        Dim Loop_index As Integer
        Dim The_digits() As Char

        ' Shifts every character left by one, dropping the leading space, then writes '.' at
        ' DP_Offset. If that is the last index, the last character is cut instead, leaving a whole
        ' number. And binds tighter than Or in the test below.
        The_digits = Courier_data.strNumber.ToCharArray()
        If (The_digits.GetUpperBound(0) <= Courier_data.DP_Offset + 1) Then
            ReDim Preserve The_digits(Courier_data.DP_Offset + 1)
        End If

        For Loop_index = 0 To Courier_data.DP_Offset
            The_digits(Loop_index) = The_digits(1 + Loop_index)
        Next
        Loop_index = Courier_data.DP_Offset
        If (Loop_index < The_digits.GetUpperBound(0)) _
           Or (Courier_data.DP_Offset < 0) _
           And (The_digits.GetUpperBound(0) - 1 > 0) Then
            The_digits(Loop_index) = "."c
        Else
            ReDim Preserve The_digits(The_digits.GetUpperBound(0) - 1)
        End If
        Courier_data.strNumber = New String(The_digits)
    End Sub

    ' Forces exponent to next numeric value that will be
    ' divisible by three and adjust the mantissa accordingly.
    ' Allows expression of mantissa as a digit series that
    ' implicitly includes the decimal point.
    '
    Private Sub Make_exp_multiple_of_three(ByRef Courier_data As COURIER_NUMBER_DATA)
        ' Exponent -1 becomes -3 with DP_Offset 3, so 5 reads as 500.0 with prefix m. Exponent 4
        ' becomes 3 with DP_Offset 2.
        Courier_data.DP_Offset = 0

        Do While (Courier_data.Exponent - Courier_data.DP_Offset) Mod 3 <> 0
            Courier_data.DP_Offset += 1
        Loop

        Courier_data.Exponent -= Courier_data.DP_Offset
        Courier_data.DP_Offset += 1     ' normalise implied decimal point at start of field
    End Sub
    ' Works on the principal that the Units are an indicator of normalised units.
    '
    Private Function Is_multiplier_used(ByVal Units As String) As Boolean
        Select Case Units
            Case "A", "V", "Deg", "Ohms"
                Return True
            Case "W", "VA", "VAr"
                Return True
            Case "m", "s", "C", "Hz"
                Return True
            Case "A2", "Wh", "VAh", "VArh"
                Return True
            Case "S"
                Return True
            Case "V/Hz", "Hz/s", "J", "A2s", "m/s", "rev/s"
                Return True
            Case "K", "F", "F"
                Return True
            Case "V/s"
                Return True
        End Select

        Return False
    End Function

    ' Uses as a reference table such that at best a factor of 100
    ' is lost.
    Private Function Get_multiplier(ByRef Courier_data As COURIER_NUMBER_DATA) As Boolean
        Dim Temp_exp As Integer
        Dim Deviation As Integer

        Get_multiplier = False

        ' Establish Deviation
        Temp_exp = Courier_data.Exponent
        ' The number path always hands over a multiple of three. Deviations of 1 to 6 take a prefix
        ' (m, u, n, p, f, a or k, M, G, T, P, E). Anything larger falls to exponent form, and
        ' deviation 0 gives a space.
        If (Temp_exp / 3 * 3) = Temp_exp Then
            Deviation = CInt(Temp_exp / 3)
            If (Deviation = 0) Then
                Courier_data.Multiplier = " "c
                Return True
            ElseIf (Deviation < 0) _
                    And (-Deviation <= mMult_neg_table.Length) Then
                Courier_data.Multiplier = mMult_neg_table(-Deviation - 1)
                Return True
            ElseIf (Deviation > 0) _
                    And (Deviation <= mMult_pos_table.Length) Then
                Courier_data.Multiplier = mMult_pos_table(Deviation - 1)
                Return True
            End If
        End If

        ' do not process this one with a multiplier..
    End Function

    ''' <summary>
    ''' Appends "e", a "-" for negative exponents, then digits without leading zeros, e.g. -6 gives
    ''' "e-6". The exponent is negated in place, and 0 adds nothing.
    ''' </summary>
    Private Sub Add_exponent(ByRef Courier_data As COURIER_NUMBER_DATA)
        ' BUT...the algorithm should ensure that this routine NOT be used for any
        ' Voltage number other than 0.
        ' Add  units. no multiplier
        If (Courier_data.Exponent <> 0) Then
            Courier_data.strNumber &= "e"
            If (Courier_data.Exponent < 0) Then
                Courier_data.strNumber &= "-"
                Courier_data.Exponent = -Courier_data.Exponent
            End If
            If (Courier_data.Exponent > 99) Then
                Courier_data.strNumber &= Chr(Courier_data.Exponent \ 100 + AscW("0"c))
            End If
            If (Courier_data.Exponent > 9) Then
                Courier_data.strNumber &= Chr((Courier_data.Exponent Mod 100) \ 10 + AscW("0"c))
            End If
            Courier_data.strNumber &= Chr(Courier_data.Exponent Mod 10 + AscW("0"c))
        End If
    End Sub

#End Region

End Class
