Option Explicit On
Option Strict On

''' <summary>Abstract baseclass for Medics Trace Listeners to inherit from</summary>
<CLSCompliant(True)> Public MustInherit Class TraceListenerBaseclass
    Inherits TraceListener

    ' Local Property Memory:
    Private TraceMessagePM As TraceMessageClass = Nothing


#Region "Overrideable protected members and properties"

    ''' <summary>Pure virtual function to be overriden by inheriting class that outputs to specific media</summary>
    Protected MustOverride Sub WriteOutputLine()

    ''' <summary>Local TraceMessageClass property to handle automatic call-stack output</summary>
    Protected Property TraceMessage() As TraceMessageClass
        Get
            Return TraceMessagePM
        End Get
        Set(ByVal Value As TraceMessageClass)
            TraceMessagePM = Value
        End Set
    End Property

#End Region

    ''' <summary>Write(message) overload which loads the message without flushing it</summary>
    Public Overrides Sub Write(ByVal message As String)
        ' Write only adds to the pending packet; nothing is written out until WriteLine.
        TraceMessageLoad(message)
    End Sub

    ''' <summary>Implements base-class pure function WriteLine</summary>
    Public Overrides Sub WriteLine(ByVal message As String)
        TraceMessageLoad(message)
        ' Flush the internal message cache:
        Dim CallstackFlag As Boolean = (TraceOutputOptions And TraceOptions.Callstack) = TraceOptions.Callstack
        If TraceMessage IsNot Nothing Then
            ' With the Callstack option on, output waits until some piece has supplied a stack, so
            ' parts keep collecting across WriteLine calls until then.
            If Not CallstackFlag OrElse (CallstackFlag AndAlso TraceMessage.TraceInfo.Stack <> "") Then
                WriteOutputLine()
                ' Clearing the packet after output makes the next Write or WriteLine start a new
                ' message.
                TraceMessage = Nothing
            End If
        End If
    End Sub

#Region "Generic TraceMessageX packet handling:"

    ''' <summary>Load the message string into the TraceMessage local property</summary>
    Protected Overridable Sub TraceMessageLoad( _
              ByVal MessageString_IN As String)
        Dim NewMessage As String = MessageString_IN
        Dim NewFlag As Boolean = False

        ' A full packet starts with the class header. With nothing pending it is taken whole and
        ' not merged again; otherwise only its application info replaces the pending one and its
        ' trace info (source, ID, text and stack) goes through the merge below.
        If NewMessage.StartsWith(TraceMessageClass.ClassName) Then
            Dim NewTraceMessage As New TraceMessageClass(NewMessage)
            If TraceMessage Is Nothing Then
                TraceMessage = NewTraceMessage
                NewFlag = True
            Else
                TraceMessage.ApplicationInfo = NewTraceMessage.ApplicationInfo
                NewMessage = NewTraceMessage.TraceInfo.ToString
            End If
        Else
            ' Plain text with nothing pending starts an empty packet to merge into.
            If TraceMessage Is Nothing Then TraceMessage = New TraceMessageClass()
        End If

        If Not NewFlag Then
            ' Source, message ID and stack keep the first non-empty value seen; message text is
            ' always appended.
            With New TraceInfoClass(NewMessage)
                If (TraceMessage.TraceInfo.Source = "") Then
                    If (.Source <> "") Then
                        TraceMessage.TraceInfo.Source = .Source
                        TraceMessage.TraceInfo.SourceLevel = .SourceLevel
                    End If
                End If
                ' A message ID of zero counts as unset.
                If TraceMessage.TraceInfo.MessageID = 0 Then _
                If .MessageID <> 0 Then _
                    TraceMessage.TraceInfo.MessageID = .MessageID
                TraceMessage.TraceInfo.MessageAppend(.MessageText)
                If (TraceMessage.TraceInfo.Stack = "") Then
                    If (.Stack <> "") Then
                        TraceMessage.TraceInfo.Stack = .Stack
                    End If
                End If
            End With
        End If

    End Sub

#End Region

End Class
