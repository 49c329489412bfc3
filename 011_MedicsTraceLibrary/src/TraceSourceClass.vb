Option Explicit On
Option Strict On

''' <summary>
''' Wraps a TraceSource and sends each event as a TraceMessageClass packet carrying this source's
''' application info, so a TraceListenerBaseclass listener can take it apart.
''' </summary>
Public Class TraceSourceClass

#Region "Class Property Memory and related private members"

    ''' <summary>Local TraceSource storage</summary>
    Private InternalTraceSourceM As TraceSource = Nothing

    ''' <summary>Local Property Memory</summary>
    Private ApplicationInfoPM As ApplicationInfoClass = Nothing

    ''' <summary>Local Property Memory</summary>
    Private TraceNameStringPM As String = ""

#End Region

#Region "Class constructor and overloads"

    ''' <summary>Create a new instance, specifying trace name and application-level trace info </summary>
    Public Sub New( _
                  ByVal ApplicationInfo_IN As ApplicationInfoClass, _
                  ByVal TraceNameString_IN As String)
        ' Without a given level the switch starts at Error, so TraceEvent passes only Critical and
        ' Error events.
        InternalTraceSourceM = New TraceSource(TraceNameString_IN, SourceLevels.Error)
        ApplicationInfoPM = ApplicationInfo_IN
        TraceNameStringPM = TraceNameString_IN
    End Sub

    ''' <summary>Create a new instance, specifying trace name and application-level trace info </summary>
    Public Sub New( _
                  ByVal ApplicationInfo_IN As ApplicationInfoClass, _
                  ByVal TraceNameString_IN As String, _
                  ByVal DefaultDiagnosticLevel_IN As SourceLevels)
        InternalTraceSourceM = New TraceSource(TraceNameString_IN, DefaultDiagnosticLevel_IN)
        ApplicationInfoPM = ApplicationInfo_IN
        TraceNameStringPM = TraceNameString_IN
    End Sub

#End Region

    ''' <summary>Returns the local ApplicationInfo class property</summary>
    Public ReadOnly Property ApplicationInfo() As ApplicationInfoClass
        Get
            Return ApplicationInfoPM
        End Get
    End Property

    ''' <summary>Returns the original trace/class name</summary>
    Public ReadOnly Property TraceName() As String
        Get
            Return TraceNameStringPM
        End Get
    End Property

    ''' <summary>Returns the underlying TraceSource default settings</summary>
    Public ReadOnly Property DefaultDiagnosticLevel() As SourceLevels
        Get
            ' Reads the live switch, which may differ from the constructor's level if the switch
            ' is changed later.
            Return InternalTraceSourceM.Switch.Level
        End Get
    End Property

    ''' <summary>Common interface for new TraceEvent function</summary>
    Public Sub TraceEvent( _
              ByVal TraceEventType_IN As TraceEventType, _
              ByVal SourceIDinteger_IN As Integer, _
              ByVal MessageTextString_IN As String)
        ' The switch decides whether the event type is within its level: at Warning, Critical,
        ' Error and Warning pass, Information does not. Filtered events never build a packet.
        If InternalTraceSourceM.Switch.ShouldTrace(TraceEventType_IN) Then
            With New TraceMessageClass(ApplicationInfoPM, MessageTextString_IN)
                InternalTraceSourceM.TraceEvent( _
                    TraceEventType_IN, _
                    SourceIDinteger_IN, .ToString())
            End With
        End If
    End Sub

    ''' <summary>Common interface to the internal Exception Message parsing</summary>
    Public Sub TraceException( _
              ByVal MessageIDinteger_IN As Integer, _
              ByVal Exception_IN As Exception)
        ' Each exception in the chain is written as its own Error event with the same message ID.
        TraceExceptionInternal( _
            MessageIDinteger_IN, _
            Exception_IN, _
            0)
    End Sub

    ''' <summary>Handles the recursive calls for enumerating Inner-Exception messages</summary>
    Private Sub TraceExceptionInternal( _
              ByVal MessageIDinteger_IN As Integer, _
              ByVal Exception_IN As Exception, _
              ByVal InnerLevelInteger_IN As Integer)
        If (Exception_IN IsNot Nothing) Then
            ' The parameterless constructor creates the trace info, which the With block below
            ' needs.
            With New TraceMessageClass()
                .ApplicationInfo = ApplicationInfoPM
                With .TraceInfo

                    ' Set the TraceEVENT fields:
                    .Source = TraceName()
                    ' Always tagged Error, whatever the switch level; this path does not check the
                    ' switch before building the packet.
                    .SourceLevel = SourceLevels.Error
                    .MessageID = MessageIDinteger_IN
                    .MessageText = Exception_IN.GetType().Name & " - " & Exception_IN.Message
                    .Stack = Exception_IN.StackTrace
                    ' Inner exceptions get their depth as a prefix, e.g. "[1] ArgumentException -
                    ' ..." for the first inner one; the outermost has none.
                    If InnerLevelInteger_IN > 0 _
                    Then .MessageText = "[" & InnerLevelInteger_IN.ToString() & "] " & .MessageText

                End With
                InternalTraceSourceM.TraceEvent( _
                    TraceEventType.Error, _
                    MessageIDinteger_IN, _
                    .ToString)
            End With

            ' Recursive call for INNER level Exceptions:
            InnerLevelInteger_IN += 1
            ' The chain ends when InnerException is Nothing, which the check at the top stops at.
            TraceExceptionInternal( _
                MessageIDinteger_IN, _
                Exception_IN.InnerException, _
                InnerLevelInteger_IN)

        End If
    End Sub

End Class
