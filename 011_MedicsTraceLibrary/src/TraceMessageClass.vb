Option Explicit On
Option Strict On

''' <summary>
''' Pairs application info with trace info and packs both into one string: the class header, then
''' the application part, MESSAGE_DELIMITER, and the trace part. Parse reads the same layout, so the
''' order of parts must stay the same in both.
''' </summary>
<CLSCompliant(True)> Public Class TraceMessageClass

    ''' <summary>Class-name header of the delimited message string</summary>
    Private Const CLASS_NAME As String = "~TRACEMESSAGE~"

    ''' <summary>XML sub-header for ApplicationInfoClass</summary>
    Private Const MESSAGE_00_ApplicationInfo As Integer = 0

    ''' <summary>XML sub-header for TraceInfoClass</summary>
    Private Const MESSAGE_01_TraceInfo As Integer = 1

    ''' <summary>Highest message index supported by this class</summary>
    Private Const MESSAGE_SIZE As Integer = 1

    ''' <summary>Local ApplicationInfo property</summary>
    Private ApplicationInfoPM As ApplicationInfoClass = Nothing

    ''' <summary>Local TraceInfo property</summary>
    Private TraceInfoPM As TraceInfoClass = Nothing

#Region " Class CTOR and Overload CTOR's "

    ''' <summary>
    ''' Creates an new instance of a XML output message for trace output
    ''' </summary>
    Public Sub New()
        SetDefault()
    End Sub

    ''' <summary>
    ''' Creates an new instance of a XML output message for trace output
    ''' </summary>
    Public Sub New( _
                  ByVal DelimitedString_IN As String)
        ' A string without the class header leaves both members Nothing, as Parse then does
        ' nothing and SetDefault is not called.
        Parse(DelimitedString_IN)
    End Sub

    ''' <summary>
    ''' Creates an new instance of a XML output message for trace output
    ''' </summary>
    Public Sub New( _
                  ByVal ApplicationInfo_IN As ApplicationInfoClass, _
                  ByVal MessageTextString_IN As String)
        ' The application info is held by reference, so later changes to the caller's instance
        ' show up here.
        ApplicationInfo = ApplicationInfo_IN
        TraceInfo = New TraceInfoClass(MessageTextString_IN)
    End Sub

#End Region

#Region " ApplicationInfo to Error Info handlers"

    ''' <summary>Current class property for passing application-level information
    ''' through to trace.</summary>
    Public Property ApplicationInfo() As ApplicationInfoClass
        Get
            Return ApplicationInfoPM
        End Get
        Set(ByVal Value As ApplicationInfoClass)
            ApplicationInfoPM = Value
        End Set
    End Property

#End Region

#Region " TraceInfo to Error Info handlers"

    ''' <summary>Current class property for passing trace-level information
    ''' through to trace output, as requested by the Trace.Write/Line functions. </summary>
    Public Property TraceInfo() As TraceInfoClass
        Get
            Return TraceInfoPM
        End Get
        Set(ByVal Value As TraceInfoClass)
            TraceInfoPM = Value
        End Set
    End Property

#End Region

#Region " Message update and interrogation "


    ''' <summary>
    ''' Overload function to set all members to their default state
    ''' </summary>
    Public Sub SetDefault()
        ' MESSAGE_SIZE is the highest index, not a count, so this covers indices 0 and 1.
        For IndexInteger As Integer = 0 To MESSAGE_SIZE
            SetDefault(IndexInteger)
        Next
    End Sub

    ''' <summary>
    ''' Set specified member to its default state
    ''' </summary>
    Public Sub SetDefault( _
                  ByVal IndexInteger_IN As Integer)
        Select Case IndexInteger_IN
            Case MESSAGE_00_ApplicationInfo
                ' An existing instance is reset in place, so any other holder of the same object,
                ' such as a trace source sharing its application info, sees the reset too.
                If ApplicationInfo Is Nothing _
                Then ApplicationInfo = New ApplicationInfoClass() _
                Else ApplicationInfo.SetDefault()
            Case MESSAGE_01_TraceInfo
                If TraceInfo Is Nothing _
                Then TraceInfo = New TraceInfoClass() _
                Else TraceInfo.SetDefault()
        End Select
    End Sub

    ''' <summary>Returns the delimited string of all members</summary>
    Public Overloads Overrides Function ToString() As String
        ' Create an array size for all of the public internal classes:
        Dim TempStringArray(MESSAGE_SIZE) As String

        ' Populate the string array with each of the public internal class strings:
        TempStringArray(MESSAGE_00_ApplicationInfo) = ApplicationInfo.ToString()
        ' Both members must be set here, and the part order must match the indices Parse reads.
        TempStringArray(MESSAGE_01_TraceInfo) = TraceInfo.ToString()

        ' Join and re-return the result:
        ToString = ClassName & Join(TempStringArray, MESSAGE_DELIMITER)
    End Function

    ''' <summary>Parse and distribute the delimited string to its variable members</summary>
    Public Sub Parse(ByVal DelimitedString_IN As String)
        ' Strings without the header are ignored and leave the members unchanged.
        If (DelimitedString_IN.StartsWith(CLASS_NAME)) Then
            Dim TempStringArray() As String = _
                Split(DelimitedString_IN.Substring(CLASS_NAME.Length), MESSAGE_DELIMITER)
            Dim TempStringArrayMaxIndex As Integer = UBound(TempStringArray)

            If TempStringArrayMaxIndex >= MESSAGE_00_ApplicationInfo Then
                If ApplicationInfo IsNot Nothing Then
                    ApplicationInfo.Parse(TempStringArray(MESSAGE_00_ApplicationInfo))
                Else
                    ApplicationInfo = New ApplicationInfoClass(TempStringArray(MESSAGE_00_ApplicationInfo))
                End If
            Else
                SetDefault(MESSAGE_00_ApplicationInfo)
            End If
            ' A string with no MESSAGE_DELIMITER has no trace part, so the trace info is reset to its
            ' defaults.
            If TempStringArrayMaxIndex >= MESSAGE_01_TraceInfo Then
                If TraceInfo IsNot Nothing Then
                    TraceInfo.Parse(TempStringArray(MESSAGE_01_TraceInfo), TraceIndex.MessageHeader)
                Else
                    TraceInfo = New TraceInfoClass(TempStringArray(MESSAGE_01_TraceInfo))
                End If
            Else
                SetDefault(MESSAGE_01_TraceInfo)
            End If

        End If
    End Sub

    ''' <summary>Get this versions class-name header</summary>
    Public Shared ReadOnly Property ClassName() As String
        Get
            ' Shared so a listener can spot a packet by its prefix before creating an instance.
            Return CLASS_NAME
        End Get
    End Property

#End Region

End Class
