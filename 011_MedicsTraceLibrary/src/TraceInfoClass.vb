' Holds one trace record (source, level, time stamp, message ID, text and stack location) and
' converts it to and from a prefixed string whose fields are joined with INNER_DELIMITER. Parse
' also accepts three other inputs: a trace listener header such as "source level: id : ", a line
' starting with "Callstack=", and any other text, which is appended to the message while the
' caller's source location becomes Stack. Since those branches update only some fields, repeated
' Parse calls on one instance can assemble a record from several pieces. SourceLineInfo picks the
' caller by skipping tracing frames by method name, and FormattedSourceLineInfo renders a frame as
' text.
Option Explicit On
Option Strict On
Imports System.Diagnostics
Imports System.Text
Imports MedicsCommonLibrary.CommonCodeClass

<CLSCompliant(True)> _
Public Class TraceInfoClass
    'Local
    Private Const CLASS_NAME As String = "~TRACEINFO~"
    ''' <summary>
    ''' Prefix of a line that carries only stack text; Parse stores what follows it in Stack.
    ''' </summary>
    Private Const CALLSTACK_OPTION As String = "Callstack="
    Private Const TRACE_00_Source As Integer = 0
    Private Const TRACE_01_SourceLevel As Integer = 1
    Private Const TRACE_02_DateStamp As Integer = 2
    Private Const TRACE_03_MessageID As Integer = 3
    Private Const TRACE_04_MessageText As Integer = 4
    Private Const TRACE_05_Stack As Integer = 5
    ''' <summary>
    ''' Highest field index, not a count: the array in ToString and the loop in SetDefault both span
    ''' 0 To 5, which is six fields.
    ''' </summary>
    Private Const TRACE_SIZE As Integer = 5
    Private Const FORMAT_DELIMITER As String = ":"
    ''' <summary>
    ''' IsTraceSourceFormat requires StringElementCount on FORMAT_DELIMITER to equal this value.
    ''' </summary>
    Private Const FORMAT_COUNT As Integer = 2

    Private SourceStringPM As String
    Private SourceLevelPM As System.Diagnostics.SourceLevels
    ''' <summary>
    ''' Set at creation, so an instance whose Parse never reaches the DateStamp field keeps the
    ''' moment it was created.
    ''' </summary>
    Private DateStampPM As Date = Now
    Private MessageIDintegerPM As Integer
    Private MessageTextStringPM As String
    Private StackStringPM As String

    '********************************************************************************
    '   New
    '********************************************************************************
    Public Sub New()
        SetDefault()
    End Sub

    ''' <summary>
    ''' Unlike the default constructor this skips SetDefault, so when the text takes a
    ''' non-serialized Parse branch the untouched string fields stay Nothing and SourceLevel stays
    ''' 0, which is SourceLevels.Off rather than All.
    ''' </summary>
    Public Sub New(ByVal MessageString_IN As String)
        Parse(MessageString_IN, TRACE_SIZE + 1)
    End Sub

    Public Property Source() As String
        Get
            Return SourceStringPM
        End Get
        Set(ByVal value As String)
            SourceStringPM = value
        End Set
    End Property
    Public Property SourceLevel() As System.Diagnostics.SourceLevels
        Get
            Return SourceLevelPM
        End Get
        Set(ByVal value As System.Diagnostics.SourceLevels)
            SourceLevelPM = value
        End Set
    End Property
    Public Property DateStamp() As Date
        Get
            Return DateStampPM
        End Get
        Set(ByVal value As Date)
            DateStampPM = value
        End Set
    End Property
    Public Property MessageID() As Integer
        Get
            Return MessageIDintegerPM
        End Get
        Set(ByVal value As Integer)
            MessageIDintegerPM = value
        End Set
    End Property
    Public Property MessageText() As String
        Get
            Return MessageTextStringPM
        End Get
        Set(ByVal value As String)
            MessageTextStringPM = value
        End Set
    End Property
    Public Property Stack() As String
        Get
            Return StackStringPM
        End Get
        Set(ByVal value As String)
            StackStringPM = value
        End Set
    End Property

    ''' <summary>
    ''' Appends without a separator, so Parse("Hello ") followed by Parse("world") leaves "Hello
    ''' world"; a Nothing MessageText concatenates as empty text.
    ''' </summary>
    Public Sub MessageAppend(ByVal AppendMessageTextString_IN As String)
        MessageText &= AppendMessageTextString_IN
    End Sub

    '********************************************************************************
    '   SetDefault
    '********************************************************************************
    Public Sub SetDefault()
        Dim IndexInteger As Integer

        For IndexInteger = 0 To TRACE_SIZE
            SetDefault(IndexInteger)
        Next
    End Sub

    Public Sub SetDefault(ByVal IndexInteger_IN As Integer)
        Select Case IndexInteger_IN
            Case TRACE_00_Source
                Source = ""
            Case TRACE_01_SourceLevel
                ' All is the fallback level, also used when Parse meets a level number that
                ' SourceLevels does not define.
                SourceLevel = SourceLevels.All
            Case TRACE_02_DateStamp
                DateStamp = Now
            Case TRACE_03_MessageID
                MessageID = 0
            Case TRACE_04_MessageText
                MessageText = ""
            Case TRACE_05_Stack
                Stack = ""
        End Select
    End Sub

    ''' <summary>
    ''' A string counts as trace source text only when StringElementCount on ":" returns
    ''' FORMAT_COUNT and it ends in ": ", as the listener header "Billing Warning: 42 : " does, so
    ''' plain text such as "Due at: 10:30" stays message text. TraceSourceFormatParse relies on this
    ''' to read elements 0 and 1.
    ''' </summary>
    Public Shared Function IsTraceSourceFormat(ByVal FormattedTraceInfoString_IN As String) As Boolean
        Return StringElementCount(FormattedTraceInfoString_IN, FORMAT_DELIMITER) = FORMAT_COUNT _
            AndAlso FormattedTraceInfoString_IN.EndsWith(FORMAT_DELIMITER & " ")
    End Function
    ''' <summary>
    ''' Case-sensitive prefix check; a Nothing argument throws.
    ''' </summary>
    Public Shared Function IsCallstackFormat(ByVal CallstackString_IN As String) As Boolean
        Return CallstackString_IN.StartsWith(CALLSTACK_OPTION)
    End Function
    Public Shared Function SourceLineInfo() As String
        'Includes File, Method, linenumber and column number 
        Dim stackCurrent as new System.Diagnostics.StackTrace(True)
        if stackCurrent.FrameCount >= 1
            Dim frameCurrent as System.Diagnostics.StackFrame
            Dim methodnameString as String
            Dim indexInteger as Integer=0
            ' Frame 0 is normally this method itself, which the first branch of the loop skips.
            frameCurrent = stackCurrent.GetFrame(indexInteger)
            methodnameString=frameCurrent.GetMethod.Name
            'Ignore the tracing methods in stacktrace
            Do while indexInteger < stackCurrent.FrameCount
                If methodnameString = "SourceLineInfo" then
                    indexInteger +=1
                    frameCurrent = stackCurrent.GetFrame(indexInteger)
                    methodnameString=frameCurrent.GetMethod.Name
                ElseIf methodnameString = "Parse" then
                    indexInteger +=1
                    frameCurrent = stackCurrent.GetFrame(indexInteger)
                    methodnameString=frameCurrent.GetMethod.Name
                ElseIf methodnameString = ".ctor" then
                    indexInteger +=1
                    frameCurrent = stackCurrent.GetFrame(indexInteger)
                    methodnameString=frameCurrent.GetMethod.Name
                ElseIf methodnameString = "TraceMessageLoad" then
                    indexInteger +=1
                    frameCurrent = stackCurrent.GetFrame(indexInteger)
                    methodnameString=frameCurrent.GetMethod.Name
                ElseIf methodnameString = "WriteLine" then
                    indexInteger +=1
                    frameCurrent = stackCurrent.GetFrame(indexInteger)
                    methodnameString=frameCurrent.GetMethod.Name
                ElseIf methodnameString = "TraceEvent" then
                    indexInteger +=1
                    frameCurrent = stackCurrent.GetFrame(indexInteger)
                    methodnameString=frameCurrent.GetMethod.Name
                ElseIf methodnameString = "TraceExceptionInternal" then
                    indexInteger +=1
                    frameCurrent = stackCurrent.GetFrame(indexInteger)
                    methodnameString=frameCurrent.GetMethod.Name
                ElseIf methodnameString = "TraceException" then
                    indexInteger +=1
                    frameCurrent = stackCurrent.GetFrame(indexInteger)
                    methodnameString=frameCurrent.GetMethod.Name
                Else
                    Exit Do
                End If
            Loop
            'Write to console
            If indexInteger < stackCurrent.FrameCount Then
                ' Also echoes the chosen method and line to the console on every call that finds a
                ' caller.
                Console.WriteLine(string.Format("Method: {0}, Line: {1}",  frameCurrent.GetMethod,  frameCurrent.GetFileLineNumber))
                Return FormattedSourceLineInfo(frameCurrent)
            Else
                ' Reached when every frame had one of the skipped names.
                Return ""
            End If
        Else
            Return ""
        End If
    End Function
    ''' <summary>
    ''' Uses frame 0 of the exception's own stack trace, the method where it was thrown; an
    ''' exception that was never thrown has no frames and gives empty text.
    ''' </summary>
    Public Shared Function SourceLineInfo(ByVal Exception_IN As System.Exception) As String
        'Includes File, Method, linenumber and column number
        Dim methodStack As New System.Diagnostics.StackTrace(Exception_IN, True)
        If methodStack.FrameCount >= 1 Then
            Dim methodFrame As System.Diagnostics.StackFrame = methodStack.GetFrames()(0)
            Return FormattedSourceLineInfo(methodFrame)
        Else
            Return ""
        End If
    End Function
    ''' <summary>
    ''' Joins only the parts that are present, separated by ", ". Without debug symbols the file
    ''' name is missing and line and column are 0, so a frame yields just "Method: Main" instead of
    ''' "File: ..., Method: Main, Line: 12, Column: 9".
    ''' </summary>
    Private Shared Function FormattedSourceLineInfo(ByVal StackFrame_IN As System.Diagnostics.StackFrame) As String
        Dim fileNameString As String = StackFrame_IN.GetFileName()
        Dim methodNameString As String = StackFrame_IN.GetMethod().Name
        Dim lineNumberInteger As Integer = StackFrame_IN.GetFileLineNumber()
        Dim columnNumberInteger As Integer = StackFrame_IN.GetFileColumnNumber()
        Dim infoBuilder As New StringBuilder
        ' In Visual Basic a Nothing string compares equal to "", so a missing file name is skipped
        ' here as well.
        If fileNameString <> "" Then
            If infoBuilder.Length > 0 Then infoBuilder.Append(", ")
            infoBuilder.Append("File: ")
            infoBuilder.Append(fileNameString)
        End If
        If methodNameString <> "" Then
            If infoBuilder.Length > 0 Then infoBuilder.Append(", ")
            infoBuilder.Append("Method: ")
            infoBuilder.Append(methodNameString)
        End If
        If lineNumberInteger <> 0 Then
            If infoBuilder.Length > 0 Then infoBuilder.Append(", ")
            infoBuilder.Append("Line: ")
            infoBuilder.Append(lineNumberInteger.ToString)
        End If
        If columnNumberInteger <> 0 Then
            If infoBuilder.Length > 0 Then infoBuilder.Append(", ")
            infoBuilder.Append("Column: ")
            infoBuilder.Append(columnNumberInteger.ToString)
        End If

        Return infoBuilder.ToString
    End Function

    ''' <summary>
    ''' Splits the text before ":" on single spaces into source and level name. For "Billing
    ''' Warning: 42 : " this gives Source "Billing" and SourceLevel Warning, and " 42 " is passed to
    ''' StringToInteger for MessageID.
    ''' </summary>
    Public Sub TraceSourceFormatParse(ByVal FormattedTraceInfoString_IN As String)
        If IsTraceSourceFormat(FormattedTraceInfoString_IN) Then
            ' Element 0 holds the source and level names and element 1 holds the message ID text.
            Dim stringSourceLevelBuilder() As String = Split(FormattedTraceInfoString_IN, FORMAT_DELIMITER)
            ' Splits on single spaces, so a leading space yields an empty first element and an
            ' empty Source, and a source name containing a space pushes the level name out of
            ' position 1.
            Dim stringSourceBuilder() As String = Split(stringSourceLevelBuilder(0), " ")
            Dim upperBoundInteger As Integer = UBound(stringSourceBuilder)
            If upperBoundInteger >= 0 Then Source = stringSourceBuilder(0)
            If upperBoundInteger >= 1 Then
                ' GetNames and GetValues list the members in the same order, so an index found
                ' among the names selects the matching value.
                Dim namesStrings() As String = [Enum].GetNames(GetType(SourceLevels))
                Dim valuesSourceLevels() As SourceLevels = CType([Enum].GetValues(GetType(SourceLevels)), SourceLevels())
                ' Exact, case-sensitive match; a name that is not a SourceLevels member, such as
                ' an event type like Start or Stop, leaves SourceLevel unchanged.
                Dim indexInteger As Integer = Array.IndexOf(namesStrings, stringSourceBuilder(1))
                If indexInteger >= 0 Then
                    SourceLevel = valuesSourceLevels(indexInteger)
                End If
            End If
            MessageID = StringToInteger(stringSourceLevelBuilder(1))
        End If
    End Sub

    '********************************************************************************
    '   ToString
    '********************************************************************************
    Public Overrides Function ToString() As String
        Dim StringBuilder As String() = New String(TRACE_SIZE) {}

        StringBuilder(TRACE_00_Source) = Source
        ' The level is written as its integer value, such as 7 for Warning and -1 for All, which
        ' Parse checks with Enum.IsDefined.
        StringBuilder(TRACE_01_SourceLevel) = CInt(SourceLevel).ToString
        ' FORMAT_DATE keeps six fractional digits of the seconds; Parse hands this text to
        ' StringToDate.
        StringBuilder(TRACE_02_DateStamp) = DateStamp.ToString(FORMAT_DATE)
        StringBuilder(TRACE_03_MessageID) = MessageID.ToString
        StringBuilder(TRACE_04_MessageText) = MessageText
        StringBuilder(TRACE_05_Stack) = Stack

        Return CLASS_NAME & Join(StringBuilder, INNER_DELIMITER)
    End Function
    '********************************************************************************
    '   Parse
    '********************************************************************************
    Public Sub Parse(ByVal DelimitedString_IN As String, Optional ByVal RetraceCountInteger_IN As Integer = 0)
        ' The branches are tried in this order, so a serialized string is never read as a header
        ' or as message text; a Nothing argument throws here because nothing catches it.
        If DelimitedString_IN.StartsWith(CLASS_NAME) Then
            ' Fields missing from the end of the split fall back to their SetDefault values one at
            ' a time.
            Dim StringBuilder() As String = Split(DelimitedString_IN.Substring(CLASS_NAME.Length), INNER_DELIMITER)
            Dim MaxBound As Integer = UBound(StringBuilder)
            Dim EnumValue As Integer
            '--->Index Source
            If MaxBound >= TRACE_00_Source Then
                Source = StringBuilder(TRACE_00_Source)
            Else
                SetDefault(TRACE_00_Source)
            End If
            '--->Index SourceLevel
            If MaxBound >= TRACE_01_SourceLevel Then
                EnumValue = StringToInteger(StringBuilder(TRACE_01_SourceLevel))
                ' Only single defined values pass: 7 becomes Warning, while 5, or a combination
                ' such as Warning with ActivityTracing, falls back to All.
                If [Enum].IsDefined(GetType(SourceLevels), EnumValue) Then
                    SourceLevel = CType(EnumValue, SourceLevels)
                Else
                    SetDefault(TRACE_01_SourceLevel)
                End If
            Else
                SetDefault(TRACE_01_SourceLevel)
            End If
            '--->Index DateStamp
            If MaxBound >= TRACE_02_DateStamp Then
                DateStamp = StringToDate(StringBuilder(TRACE_02_DateStamp))
            Else
                SetDefault(TRACE_02_DateStamp)
            End If
            '--->Index MessageID
            If MaxBound >= TRACE_03_MessageID Then
                MessageID = StringToInteger(StringBuilder(TRACE_03_MessageID))
            Else
                SetDefault(TRACE_03_MessageID)
            End If
            '--->Index MessageText
            If MaxBound >= TRACE_04_MessageText Then
                MessageText = StringBuilder(TRACE_04_MessageText)
            Else
                SetDefault(TRACE_04_MessageText)
            End If
            '--->Index Stack
            If MaxBound >= TRACE_05_Stack Then
                Stack = StringBuilder(TRACE_05_Stack)
            Else
                SetDefault(TRACE_05_Stack)
            End If
        ElseIf IsTraceSourceFormat(DelimitedString_IN) Then
            TraceSourceFormatParse(DelimitedString_IN)
        ElseIf IsCallstackFormat(DelimitedString_IN) Then
            ' Replaces Stack with everything after "Callstack=" and leaves the other fields
            ' untouched.
            Stack = DelimitedString_IN.Substring(CALLSTACK_OPTION.Length)
            'If Message is not formated to be a trace info object, 
            '  then assume the text is part of the message.
        Else
            ' Each plain-text call appends to the message and overwrites Stack with the location
            ' of the first caller outside the tracing methods, so the last such call sets the
            ' recorded location.
            MessageAppend(DelimitedString_IN)
            Stack = SourceLineInfo()
        End If
    End Sub

    ''' <summary>
    ''' Lets other code recognize a serialized TraceInfoClass string by its prefix without creating
    ''' an instance.
    ''' </summary>
    Public Shared ReadOnly Property ClassName() As String
        Get
            Return CLASS_NAME
        End Get
    End Property

End Class
