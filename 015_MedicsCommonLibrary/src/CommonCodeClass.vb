Option Explicit On
Option Strict On

Imports System.Drawing

<System.CLSCompliant(True)> _
Public Class CommonCodeClass

    'CommonCodeClass class -- This class contains common code definitions, reference values, etc...


    'Public Enumerations ------------------------------------------------------------

    Public Enum MatchTypeEnum
        None
        Start
        Full
        Exact = Full
        [Partial] = Start
    End Enum

    ''' <summary>
    ''' Y_N is the first member and so has the value 0, which makes it what an uninitialised value
    ''' of this type selects.
    ''' </summary>
    Public Enum BooleanOutputFormatEnum
        Y_N 'This is the default
        YES_NO
        T_F
        True_False
        One_Zero
        ZeroOneNA = One_Zero
    End Enum


    'Public Constants ---------------------------------------------------------------

    Public Const DELIMITER_DATABASE_COMMAND As String = "|"
    ''' <summary>
    ''' Each delimiter is one character. Field data that contains one of them would split in the
    ''' wrong place.
    ''' </summary>
    Public Const DELIMITER_DATABASE_RECORD As String = "æ"   'Used to separate rows (records) of data
    Public Const DELIMITER_DATABASE_FIELD As String = "ç"    'Used to separate columns (fields) of data
    Public Const DELIMITER_DATABASE_ATTRIBUTE As String = "è"
    Public Const DELIMITER_DATABASE_VALUE As String = "é"

    Public Const DELIMITER_DATABASE_MODE As String = "Æ"

    Public Const DELIMITER_DATABASE_234 As String = "ê"
    Public Const DELIMITER_DATABASE_235 As String = "ë"
    Public Const DELIMITER_DATABASE_236 As String = "ì"
    Public Const DELIMITER_DATABASE_237 As String = "í"
    Public Const DELIMITER_DATABASE_238 As String = "î"
    Public Const DELIMITER_DATABASE_239 As String = "ï"
    Public Const DELIMITER_DATABASE_240 As String = "ð"

    Public Const DELIMITER_GRID_FIELDS As String = ControlChars.Tab
    Public Const DELIMITER_GRID_LIST_ELEMENT As String = ControlChars.Lf

    Public Const CUSTOMCOLORLIST_SIZE As Integer = 5

    ''' <summary>
    ''' Zero is below PORT_VALUE_MINIMUM, so it can never be mistaken for a valid port.
    ''' </summary>
    Public Const PORT_VALUE_INVALID As Integer = 0

    Public Const PORT_VALUE_DEFAULT_SSL As Integer = 6012
    Public Const PORT_VALUE_DEFAULT_SERVER As Integer = 5012

    Public Const PORT_VALUE_MINIMUM As Integer = 5000 'Minimum allowed value
    Public Const PORT_VALUE_MAXIMUM As Integer = 65535 'Maximum allowed value, see GetPortValues comment

    ''' <summary>
    ''' The column numbers start at 1.
    ''' </summary>
    Public Const DATA_COLUMN_1_TYPE As Integer = 1
    Public Const DATA_COLUMN_2_PARAMETER As Integer = 2
    Public Const DATA_COLUMN_3_DATA As Integer = 3

    ''' <summary>
    ''' Both markers are 5 characters, "|OK||" and "|END|", which matches
    ''' DATABASE_ROW_STATUS_LENGTH.
    ''' </summary>
    Public Const DATABASE_ROW_STATUS_OK As String = DELIMITER_DATABASE_COMMAND + "OK" + DELIMITER_DATABASE_COMMAND + DELIMITER_DATABASE_COMMAND
    Public Const DATABASE_ROW_STATUS_END As String = DELIMITER_DATABASE_COMMAND + "END" + DELIMITER_DATABASE_COMMAND
    Public Const DATABASE_ROW_STATUS_LENGTH As Integer = 5

    'Private Constants --------------------------------------------------------------

    Private Const SHIFT_RED As Integer = 0
    Private Const SHIFT_GREEN As Integer = 8
    Private Const SHIFT_BLUE As Integer = 16

    Private Const DELIMITER_PORT_LIST As String = ":"

    'Public Methods -----------------------------------------------------------------

    Public Shared Function StringToBoolean(ByVal BooleanString_IN As String) As Boolean
        'Convert the string to boolean
        'Returns True if str = Y*, T*, or (numeric string other than 0)
        '
        Dim strValue As String
        Dim dblValue As Double
        Dim strFirstChar As String
        Dim boolReturnValue As Boolean = False


        'Make string look pretty
        strValue = BooleanString_IN.Trim()

        'Find the indicated value to see if dealing with character or integer boolean values
        Select Case strValue
            ' An empty or whitespace-only string returns False.
            Case ""
                'Do nothing
            Case Else
                ' For a numeric string, any non-zero value is True, so "2" is True and "0.0" and
                ' "-0" are False.
                If IsNumeric(strValue) Then
                    If Double.TryParse(strValue, dblValue) Then
                        If dblValue <> 0 Then
                            boolReturnValue = True
                        End If
                    End If
                Else
                    'Non numeric
                    strFirstChar = strValue.Substring(0, 1).ToUpper()
                    Select Case strFirstChar
                        Case "Y", "T"
                            boolReturnValue = True
                        Case Else
                            'Do nothing
                    End Select
                End If
        End Select

        Return boolReturnValue

    End Function 'StringToBoolean

    Public Shared Function StringToInteger(ByVal IntegerString_IN As String) As Integer

        Dim ReturnInteger As Integer

        ' Text such as "12.5" and values outside the Integer range return 0; they are not rounded
        ' or clamped.
        If Not Integer.TryParse(IntegerString_IN, ReturnInteger) Then
            ReturnInteger = 0
        End If

        Return ReturnInteger

    End Function 'StringToInteger

    Public Shared Function BooleanToString(ByVal BooleanValue_IN As Boolean) As String
        Return BooleanToString(BooleanValue_IN, BooleanOutputFormatEnum.Y_N)
    End Function 'BooleanToString

    Public Shared Function BooleanToString(ByVal BooleanValue_IN As Boolean, ByVal BooleanOutputFormat_IN As BooleanOutputFormatEnum) As String
        'Convert a boolean (True/False) value to a character string
        Select Case BooleanOutputFormat_IN
            Case BooleanOutputFormatEnum.Y_N
                If BooleanValue_IN Then
                    BooleanToString = "Y"
                Else
                    BooleanToString = "N"
                End If
            Case BooleanOutputFormatEnum.YES_NO
                If BooleanValue_IN Then
                    BooleanToString = "Yes"
                Else
                    BooleanToString = "No"
                End If
            Case BooleanOutputFormatEnum.T_F
                If BooleanValue_IN Then
                    BooleanToString = "T"
                Else
                    BooleanToString = "F"
                End If
            Case BooleanOutputFormatEnum.True_False
                If BooleanValue_IN Then
                    BooleanToString = "True"
                Else
                    BooleanToString = "False"
                End If
            Case BooleanOutputFormatEnum.One_Zero
                If BooleanValue_IN Then
                    BooleanToString = "1"
                Else
                    BooleanToString = "0"
                End If
            ' Values cast from integers outside the enum end up here and get the Y_N output.
            Case Else
                'Set default to "Y,N"
                If BooleanValue_IN Then
                    BooleanToString = "Y"
                Else
                    BooleanToString = "N"
                End If
        End Select

    End Function 'BooleanToString

    Public Shared Function StringToDate(ByVal DateString_IN As String) As Date
        'Returns the date in the specified string, or 12:00:00 midnight, December 30, 1899
        'if the expression is not the string representation of a valid date and time.

        Dim dateString As DateTime

        If Not Date.TryParse(DateString_IN, dateString) Then
            ' Date.FromOADate(0) is the failure value for every parser here. Callers must compare
            ' against it, not against Date.MinValue or Nothing.
            dateString = Date.FromOADate(0)
        End If

        Return dateString

    End Function 'StringToDate

    Public Shared Function StringToTime(ByVal TimeString_IN As String) As Date
        'Returns the time in the specified string on January 1, 0001, or 12:00:00 midnight, December 30, 1899
        'if the expression is not the string representation of a valid time.

        Dim timeString As DateTime
        Dim timeStringWithDate As String

        ' A fixed date with year 1 is put in front so a string holding only a time parses onto
        ' that day. A trailing A or P gets "m" added, so "7:15a" becomes "1/1/0001 7:15am".
        ' Parsing ignores case.
        timeStringWithDate = "1/1/0001 " + TimeString_IN

        ' Add the missing "M" to a 12 hour clock format
        If timeStringWithDate.ToUpper.EndsWith("A") OrElse timeStringWithDate.ToUpper.EndsWith("P") Then
            timeStringWithDate += "m"
        End If

        If DateTime.TryParse(timeStringWithDate, timeString) Then
            ' It's a date
        Else
            timeString = Date.FromOADate(0)
        End If

        Return timeString
    End Function 'Function StringToTime

    Public Shared Function StringToDoublewordFloat(ByVal DoublewordFloatString_IN As String) As Double
        'Convert the string to double value
        'Returns 0 if this is not a string representation of a number, or if it is too large to be a double.

        Dim dblValue As Double

        If Not Double.TryParse(DoublewordFloatString_IN, dblValue) Then
            dblValue = 0
        End If

        Return dblValue

    End Function 'StringToDoublewordFloat

    Public Shared Function StringToDecimal(ByVal DecimalString_IN As String) As Decimal
        'Convert the string to decimal value
        'Returns 0 if this is not a string representation of a number.

        Dim decimalValue As Decimal

        If Not Decimal.TryParse(DecimalString_IN, decimalValue) Then
            decimalValue = 0
        End If

        Return decimalValue

    End Function 'StringToDecimal

    Public Shared Function StringToLongwordInteger(ByVal LongwordString_IN As String) As Long
        'Convert the string to long value
        'Returns 0 if this is not a string representation of a number, or if it is too large to be a long.

        Dim longValue As Long

        If Not Long.TryParse(LongwordString_IN, longValue) Then
            longValue = 0
        End If

        Return longValue

    End Function 'StringToLongwordInteger

    Public Shared Function NumberToInteger(ByVal Decimal_IN As Decimal) As Integer
        'Convert the number to an integer
        'Return Int.MaxValue if number is to big to fit in an integer
        'Return Int.MinValue if number is to small to fit in an integer
        'Else return number

        Dim decimalValue As Decimal = Decimal_IN

        ' Out-of-range values are clamped instead of overflowing. In-range values go through CInt,
        ' which rounds halves to even, so 2.5 gives 2 and 3.5 gives 4.
        If decimalValue > Integer.MaxValue Then
            Return Integer.MaxValue
        ElseIf decimalValue < Integer.MinValue Then
            Return Integer.MinValue
        Else
            Return CInt(Decimal_IN)
        End If

    End Function 'NumberToInteger

    Public Shared Function NumberToInteger(ByVal Double_IN As Double) As Integer
        'Convert the number to an integer
        'Return Int.MaxValue if number is to big to fit in an integer
        'Return Int.MinValue if number is to small to fit in an integer
        'Else return number

        Dim doubleValue As Double = Double_IN

        If doubleValue > Integer.MaxValue Then
            Return Integer.MaxValue
        ElseIf doubleValue < Integer.MinValue Then
            Return Integer.MinValue
        Else
            Return CInt(Double_IN)
        End If

    End Function 'NumberToInteger

    Public Shared Function NumberToInteger(ByVal Single_IN As Single) As Integer
        'Convert the number to an integer
        'Return Int.MaxValue if number is to big to fit in an integer
        'Return Int.MinValue if number is to small to fit in an integer
        'Else return number

        Dim singleValue As Single = Single_IN

        If singleValue > Integer.MaxValue Then
            Return Integer.MaxValue
        ElseIf singleValue < Integer.MinValue Then
            Return Integer.MinValue
        Else
            Return CInt(Single_IN)
        End If

    End Function 'NumberToInteger

    Public Shared Function StringToSinglewordFloat(ByVal SinglewordFloatString_IN As String) As Single
        'Convert the string to single value
        'Returns 0 if this is not a string representation of a number, or if it is too large to be a single.

        Dim sngValue As Single

        If Not Single.TryParse(SinglewordFloatString_IN, sngValue) Then
            sngValue = 0
        End If

        Return sngValue

    End Function 'StringToSingleFloat

    Public Shared Function NumberToShort(ByVal Single_IN As Single) As Short
        'Convert the number to an short
        'Return Short.MaxValue if number is to big to fit in a short
        'Return Short.MinValue if number is to small to fit in an short
        'Else return number

        Dim singleValue As Single = Single_IN

        ' These bounds clamp the same way as NumberToInteger, and CShort rounds halves to even in
        ' the same way.
        If singleValue > Short.MaxValue Then
            Return Short.MaxValue
        ElseIf singleValue < Short.MinValue Then
            Return Short.MinValue
        Else
            Return CShort(Single_IN)
        End If

    End Function 'NumberToShort

    Public Shared Function NumberToShort(ByVal Integer_IN As Integer) As Short
        'Convert the number to an short
        'Return Short.MaxValue if number is to big to fit in a short
        'Return Short.MinValue if number is to small to fit in an short
        'Else return number

        If Integer_IN > Short.MaxValue Then
            Return Short.MaxValue
        ElseIf Integer_IN < Short.MinValue Then
            Return Short.MinValue
        Else
            Return CShort(Integer_IN)
        End If

    End Function 'NumberToShort

    Public Shared Function DBColor(ByVal ColorInteger_IN As Integer) As Color
        Dim ColorRed, ColorGreen, ColorBlue As Integer

        'Determine if system color
        If (ColorInteger_IN And &H80000000) <> 0 Then
            Return ColorTranslator.FromWin32(ColorInteger_IN)
        End If

        ' The stored layout has red in the low byte, green in the second and blue in the third.
        ' For example &HFF80 gives red 128, green 255 and blue 0.
        ColorRed = (ColorInteger_IN And &HFF) >> SHIFT_RED
        ColorGreen = (ColorInteger_IN And &HFF00) >> SHIFT_GREEN
        ColorBlue = (ColorInteger_IN And &HFF0000) >> SHIFT_BLUE

        Return Color.FromArgb(ColorRed, ColorGreen, ColorBlue)

    End Function 'DBColor


    ''' <summary>
    ''' This is the reverse of the Integer overload. Alpha is dropped and the top byte is always
    ''' zero, so a stored value never takes the system colour path on reading. A system colour is
    ''' stored as its current RGB, not as its identity.
    ''' </summary>
    Public Shared Function DBColor(ByVal ValueColor_IN As Color) As Integer

        Dim ColorRed, ColorGreen, ColorBlue As Integer
        Dim ColorInteger As Integer

        ColorRed = CInt(ValueColor_IN.R)
        ColorGreen = CInt(ValueColor_IN.G)
        ColorBlue = CInt(ValueColor_IN.B)

        ColorRed = ColorRed << SHIFT_RED
        ColorGreen = ColorGreen << SHIFT_GREEN
        ColorBlue = ColorBlue << SHIFT_BLUE

        ' Each channel sits in its own byte, so adding them gives the same result as Or. For
        ' example R=128, G=255, B=0 gives 128 + 65280 = 65408, and the highest possible value is
        ' 16777215.
        ColorInteger = ColorRed + ColorGreen + ColorBlue

        Return ColorInteger

    End Function 'DBColor

    Public Shared Function ColorNoTransparent(ByVal Color_IN As Color) As Color
        'Return a color that is not transparant

        Dim colorValue As Color = Color_IN

        ' Any alpha below 255 becomes fully opaque and keeps the same RGB. The three-argument
        ' FromArgb sets alpha to 255.
        If colorValue.A < 255 Then
            Return Color.FromArgb(colorValue.R, colorValue.G, colorValue.B)
        End If

        Return colorValue

    End Function 'ColorNoTransparent

    Public Shared Function DBDateStringToDate(ByVal DateString_IN As String) As Date
        'Returns the date in the specified DB string 
        'Returns 12:00:00 midnight, December 30, 1899 if the expression is an invalid date.

        Dim dateString As String
        Dim dateValue As Date

        If Len(DateString_IN) >= 8 Then
            ' The stored form is year, month, day as 8 characters. It is rebuilt as month/day/year
            ' and then parsed with the current culture's rules. The day is taken from the last two
            ' characters, so longer input still takes its month from positions 5 and 6.
            dateString = StringMid(DateString_IN, 5, 2) + "/" + StringRight(DateString_IN, 2) + "/" + StringLeft(DateString_IN, 4)
        Else
            ' Input shorter than 8 characters cannot be parsed, so it falls through to the 1899
            ' value.
            dateString = ""
        End If

        dateValue = StringToDate(dateString)

        Return dateValue

    End Function 'DBDateStringToDate

    Public Shared Function DBTimeStringToTime(ByVal TimeString_IN As String) As Date
        'Returns the time in the specified DB string 
        'Returns 12:00:00 midnight, December 30, 1899 if the expression is an invalid time.

        Dim timeString As String

        ' The stored form is hours, minutes and seconds as 6 characters. The VB Left and Mid calls
        ' return shorter or empty fields for short input instead of throwing, and IsDate then
        ' decides.
        timeString = StringLeft(TimeString_IN, 2) + ":" + StringMid(TimeString_IN, 3, 2) + ":" + StringMid(TimeString_IN, 5, 2)

        If IsDate(timeString) Then
            Return CDate(timeString)
        End If

        Return Date.FromOADate(0)

    End Function 'DBTimeStringToTime

    Public Shared Function StringCapitalCount(ByVal StringValue_IN As String) As Integer
        'Returns the number of characters in this string that are not lowercase

        Dim intCount As Integer = 0
        Dim strChar As String
        Dim intLoopCount As Integer

        ' Every character whose upper case equals itself is counted, so digits, spaces and
        ' punctuation count too. "Ab1 " gives 3.
        For intLoopCount = 0 To StringValue_IN.Length - 1
            strChar = StringValue_IN.Substring(intLoopCount, 1)
            If strChar.ToUpper() = strChar Then
                intCount += 1
            End If
        Next intLoopCount

        Return intCount

    End Function 'StringCapitalCount

    Public Shared Function StringElement(ByVal DelimitedValueString_IN As String, ByVal DelimiterString_IN As String, ByVal ElementNumberInteger_IN As Integer) As String
        'Returns the element in the specified delimited string

        Dim arValues() As String

        ' An empty value or an empty delimiter returns "". The index starts at 0, so "a|b|c" with
        ' "|" and 1 gives "b". A negative or too-large index also returns "".
        If DelimitedValueString_IN <> "" AndAlso DelimiterString_IN <> "" Then
            arValues = Split(DelimitedValueString_IN, DelimiterString_IN)
            If ElementNumberInteger_IN >= 0 AndAlso ElementNumberInteger_IN <= UBound(arValues) Then
                Return arValues(ElementNumberInteger_IN)
            End If
        End If

        Return ""

    End Function 'StringElement

    Public Shared Function StringDelimiterCount(ByVal DelimitedValueString_IN As String, ByVal DelimiterString_IN As String) As Integer
        'Returns the number of delimiters in the specified delimited string

        Dim arValues() As String

        ' The result is the element count minus one, so "a|b|c" gives 2 and an empty string gives
        ' 0.
        If DelimitedValueString_IN <> "" Then
            arValues = Split(DelimitedValueString_IN, DelimiterString_IN)
            Return UBound(arValues)
        End If

        Return 0

    End Function 'StringDelimiterCount

    Public Shared Function StringElementCount(ByVal DelimitedValueString_IN As String, ByVal DelimiterString_IN As String) As Integer
        'Returns the number of delimiters in the specified delimited string

        Dim arValues() As String

        ' This returns the same number as StringDelimiterCount, so "a|b|c" gives 2.
        If DelimitedValueString_IN <> "" Then
            arValues = Split(DelimitedValueString_IN, DelimiterString_IN)
            Return arValues.Length - 1
        End If

        Return 0

    End Function 'StringElementCount

    ''' <summary>
    ''' A negative length is clamped to 0, which returns "" instead of throwing.
    ''' </summary>
    Public Shared Function StringRight(ByVal ValueString_IN As String, ByVal StartPositionInteger_IN As Integer) As String
        'Returns the String with the number of starting character specified of the String

        Return Microsoft.VisualBasic.Right(ValueString_IN, IntegerPositive(StartPositionInteger_IN))

    End Function 'StringRight

    Public Shared Function StringLeft(ByVal ValueString_IN As String, ByVal StartPositionInteger_IN As Integer) As String
        'Returns the String with the string of StartPositionInteger_IN characters in the string

        Return Microsoft.VisualBasic.Left(ValueString_IN, IntegerPositive(StartPositionInteger_IN))

    End Function 'StringLeft

    Public Shared Function StringMid(ByVal ValueString_IN As String, ByVal StartPositionInteger_IN As Integer, Optional ByVal LengthInteger_IN As Integer = 0) As String
        'Returns the String from the StartPositionInteger_IN

        Dim intStart As Integer

        ' Mid throws for a start below 1, so such starts become 1.
        If StartPositionInteger_IN >= 2 Then
            intStart = StartPositionInteger_IN
        Else
            intStart = 1
        End If

        ' A length of exactly 0 means take the rest of the string. A negative length is clamped to
        ' 0 and returns "".
        If LengthInteger_IN = 0 Then
            Return Microsoft.VisualBasic.Mid(ValueString_IN, intStart)
        Else
            Return Microsoft.VisualBasic.Mid(ValueString_IN, intStart, IntegerPositive(LengthInteger_IN))
        End If

    End Function 'StringMid

    Public Shared Function StringNumeric(ByVal StringValue_IN As String, Optional ByVal AllowDecimalBoolean_IN As Boolean = False, Optional ByVal AllowNegativeBoolean_IN As Boolean = False) As String
        'Returns the numerals of any string of values

        Dim boolValue As Boolean
        Dim strChar As String
        Dim intLoopCount As Integer
        Dim strValue As String = ""

        ' Allowed characters are kept wherever they appear, and no number format is checked. With
        ' both options set, "a-1.2.3" gives "-1.2.3".
        For intLoopCount = 1 To StringValue_IN.Length
            strChar = Microsoft.VisualBasic.Mid(StringValue_IN, intLoopCount, 1)
            Select Case strChar
                Case "0" To "9"
                    boolValue = True
                Case "."
                    boolValue = AllowDecimalBoolean_IN
                Case "-"
                    boolValue = AllowNegativeBoolean_IN
                Case Else
                    boolValue = False
            End Select
            If boolValue Then
                strValue += strChar
            End If
        Next intLoopCount

        Return strValue

    End Function 'StringNumeric

    Public Shared Function IntegerPositive(ByVal Integer_IN As Integer) As Integer
        'Returns the positive value of the number

        If Integer_IN >= 0 Then
            Return Integer_IN
        Else
            Return 0
        End If

    End Function 'IntegerPositive


    Public Shared Function MinimumValue(ByVal ParamArray ValueIntegerA_IN() As Integer) As Integer
        'Returns the minimum value from an array

        Dim intMinimum As Integer
        Dim intLoop As Integer

        ' The search starts from the type's maximum, so an empty list returns Int32.MaxValue.
        ' Every MinimumValue and MaximumValue overload has the same rule with its own seed.
        intMinimum = Int32.MaxValue

        For intLoop = 0 To UBound(ValueIntegerA_IN)
            If ValueIntegerA_IN(intLoop) < intMinimum Then
                intMinimum = ValueIntegerA_IN(intLoop)
            End If
        Next intLoop

        Return intMinimum

    End Function 'MinimumValue

    Public Shared Function MinimumValue(ByVal ParamArray ValueSingleA_IN() As Single) As Single
        'Returns the minimum value from an array

        Dim sngMinimum As Single
        Dim intLoop As Integer

        sngMinimum = Single.MaxValue

        For intLoop = 0 To UBound(ValueSingleA_IN)
            If ValueSingleA_IN(intLoop) < sngMinimum Then
                sngMinimum = ValueSingleA_IN(intLoop)
            Else
                'Do nothing
            End If
        Next intLoop

        Return sngMinimum

    End Function 'MinimumValue

    Public Shared Function MinimumValue(ByVal ParamArray ValueDoubleA_IN() As Double) As Double
        'Returns the minimum value from an array

        Dim dblMinimum As Double
        Dim intLoop As Integer

        ' NaN fails every comparison, so it is skipped. A list holding only +Infinity returns
        ' Double.MaxValue.
        dblMinimum = Double.MaxValue

        For intLoop = 0 To UBound(ValueDoubleA_IN)
            If ValueDoubleA_IN(intLoop) < dblMinimum Then
                dblMinimum = ValueDoubleA_IN(intLoop)
            Else
                'Do nothing
            End If
        Next intLoop

        Return dblMinimum

    End Function 'MinimumValue

    Public Shared Function MinimumValue(ByVal ParamArray ValueDecimalA_IN() As Decimal) As Decimal
        'Returns the minimum value from an array

        Dim decMinimum As Decimal
        Dim intLoop As Integer

        decMinimum = Decimal.MaxValue

        For intLoop = 0 To UBound(ValueDecimalA_IN)
            If ValueDecimalA_IN(intLoop) < decMinimum Then
                decMinimum = ValueDecimalA_IN(intLoop)
            Else
                'Do nothing
            End If
        Next intLoop

        Return decMinimum

    End Function 'MinimumValue

    Public Shared Function MaximumValue(ByVal ParamArray ValueIntegerA_IN() As Integer) As Integer
        'Returns the maximum value from an array

        Dim intMaximum As Integer
        Dim intLoop As Integer

        intMaximum = Int32.MinValue

        For intLoop = 0 To UBound(ValueIntegerA_IN)
            If ValueIntegerA_IN(intLoop) > intMaximum Then
                intMaximum = ValueIntegerA_IN(intLoop)
            Else
                'Do nothing
            End If
        Next intLoop

        Return intMaximum

    End Function 'MaximumValue

    Public Shared Function MaximumValue(ByVal ParamArray ValueSingleA_IN() As Single) As Single
        'Returns the maximum value from an array

        Dim sngMaximum As Single
        Dim intLoop As Integer

        sngMaximum = Single.MinValue

        For intLoop = 0 To UBound(ValueSingleA_IN)
            If ValueSingleA_IN(intLoop) > sngMaximum Then
                sngMaximum = ValueSingleA_IN(intLoop)
            Else
                'Do nothing
            End If
        Next intLoop

        Return sngMaximum

    End Function 'MaximumValue

    Public Shared Function MaximumValue(ByVal ParamArray ValueDoubleA_IN() As Double) As Double
        'Returns the maximum value from an array

        Dim dblMaximum As Double
        Dim intLoop As Integer

        ' Double.MinValue is the most negative finite value, so a list holding only -Infinity
        ' returns it.
        dblMaximum = Double.MinValue

        For intLoop = 0 To UBound(ValueDoubleA_IN)
            If ValueDoubleA_IN(intLoop) > dblMaximum Then
                dblMaximum = ValueDoubleA_IN(intLoop)
            Else
                'Do nothing
            End If
        Next intLoop

        Return dblMaximum

    End Function 'MaximumValue

    Public Shared Function MaximumValue(ByVal ParamArray ValueDecimalA_IN() As Decimal) As Decimal
        'Returns the maximum value from an array

        Dim decMaximum As Decimal
        Dim intLoop As Integer

        decMaximum = Decimal.MinValue

        For intLoop = 0 To UBound(ValueDecimalA_IN)
            If ValueDecimalA_IN(intLoop) > decMaximum Then
                decMaximum = ValueDecimalA_IN(intLoop)
            Else
                'Do nothing
            End If
        Next intLoop

        Return decMaximum

    End Function 'MaximumValue

    Public Shared Function DisplayUnprintableCharacters(ByVal UnprintableString_IN As String) As String
        'Display string with any unprintable characters quoted according to their ASCII value

        Dim chrLowLimit As Char = Chr(32)             'Space
        Dim chrHighLimit As Char = Chr(126)           'Tilde
        Dim strDisplay As New System.Text.StringBuilder
        Dim chrUnknown As Char

        For Each chrUnknown In UnprintableString_IN.ToCharArray()
            If chrUnknown >= chrLowLimit AndAlso chrUnknown <= chrHighLimit Then
                strDisplay.Append(chrUnknown)
            Else
                strDisplay.Append("<" + Asc(chrUnknown).ToString() + ">")
            End If
        Next

        Return strDisplay.ToString()

    End Function 'DisplayUnprintableCharacters


    Public Shared Sub GetPortValues(ByVal PortString_IN As String, ByRef ServerPortInteger_OUT As Integer, ByRef SSLPortInteger_OUT As Integer, ByRef SSLEnabledBoolean_OUT As Boolean)

        Dim Port() As String

        'Translate the string to ints
        ServerPortInteger_OUT = PORT_VALUE_INVALID
        SSLPortInteger_OUT = PORT_VALUE_INVALID
        SSLEnabledBoolean_OUT = False

        If PortString_IN <> "" Then
            Port = Split(PortString_IN, DELIMITER_PORT_LIST)
            ServerPortInteger_OUT = PortValue(Port(0))
            If UBound(Port) >= 1 Then
                SSLPortInteger_OUT = PortValue(Port(1))
                ' SSL is on only when the second port parses and lies in range.
                SSLEnabledBoolean_OUT = (SSLPortInteger_OUT <> 0)
            End If
        End If

        'PORT CHECKING - To prevent any incompatibilities for different clients/servers, all port
        'values will be restricted to a range between PORT_VALUE_MINIMUM and PORT_VALUE_MAXIMUM
        'If a port value is determined to be invalid, it will be set to PORT_VALUE_INVALID and the 
        'client will attempt to use default port values.
    End Sub

    Public Shared Function PortValue(ByVal PortString_IN As String) As Integer

        Dim IntPort As Integer = 0

        If Integer.TryParse(PortString_IN, IntPort) Then
            ' The valid range is 5000 to 65535 inclusive. Values outside it and unparsable text
            ' become PORT_VALUE_INVALID, so for example "80" gives 0.
            If IntPort < PORT_VALUE_MINIMUM OrElse IntPort > PORT_VALUE_MAXIMUM Then
                IntPort = PORT_VALUE_INVALID
            End If
        Else
            IntPort = PORT_VALUE_INVALID
        End If

        Return IntPort

    End Function 'PortValue

End Class
