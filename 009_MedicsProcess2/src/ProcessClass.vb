' Wraps one System.Diagnostics.Process for COM clients. The Start overloads launch a command,
' optionally with arguments and other credentials, and every later query, Kill or WaitForExit call
' works on the process held in InternalProcessM, which each successful Start replaces. All Start
' overloads go through ProcessStart, which redirects output only when a client already has a
' handler on OutputDataReceived or ErrorDataReceived, so handlers must be attached before Start.
' Events from the process are re-raised as this class's own events. The Start, query, Kill and
' wait methods catch exceptions from the process work, trace them and return a fixed fallback
' value instead of throwing to the caller.
Imports System.Security

Imports MedicsTraceLibrary

''' <summary>
''' Exposed to COM under the fixed GUIDs below, with the three Public events forming the COM source
''' interface that clients sink.
''' </summary>
<ComClass(ProcessClass.ClassId, ProcessClass.InterfaceId, ProcessClass.EventsId)> _
Public Class ProcessClass
    Implements IDisposable


#Region "Enums"

#End Region

#Region "Constants, Public"

    'These GUIDs must remain constant from version to version.
    'Clients "bind" to these constants.
    Public Const ClassId As String = "54516298-FB9E-41a4-B7BA-6FC9BB30C6D4"
    Public Const EventsId As String = "B6F525DE-9194-4589-AC1D-FD1C906B2F93"
    Public Const InterfaceId As String = "0047AFB8-EB77-4c77-AE0E-CDF1CD7A4356"

#End Region 'Constants, Public

#Region "Constants, Private"

#End Region 'Constants, Private

#Region "Variables, Public"

#End Region 'Variables, Public

#Region "Variables, Private"

#End Region 'Variables, Private

#Region "Events, Public"

    ''' <summary>
    ''' Raised with one line of standard error per call, on a thread-pool thread rather than the
    ''' caller's. When the stream closes, the library passes Nothing once, and it is forwarded as
    ''' is.
    ''' </summary>
    Public Event ErrorDataReceived(ByVal ErrorDataString_IN As String)
    ''' <summary>
    ''' Raised when the process ends, made possible by every Start overload setting
    ''' EnableRaisingEvents, and also delivered on a thread-pool thread.
    ''' </summary>
    Public Event Exited()
    ''' <summary>
    ''' Like ErrorDataReceived but for standard output. A handler on either event makes ProcessStart
    ''' redirect and read both streams.
    ''' </summary>
    Public Event OutputDataReceived(ByVal OutputDataString_IN As String)

#End Region 'Events, Public

#Region "Events, Private"

#End Region 'Events, Private

#Region "Properties, Friend"

#End Region 'Properties, Friend

#Region "Properties, Private"

    ''' <summary>
    ''' Most recently started process, or Nothing before the first successful Start. Because it is
    ''' WithEvents, assigning a new Process moves the Handles bindings to it and detaches them from
    ''' the previous one.
    ''' </summary>
    Private WithEvents InternalProcessM As Process

#End Region 'Properties, Private


    Public Sub New()
        MyBase.New()

        CommonCodeModule.TracingStart()
    End Sub

#Region "Start"

    Public Function Start(ByVal CommandString_IN As String) As Boolean
        Try
            ' Each method traces under its own event ID, stepping by 10 from 10 to 200, so trace
            ' entries can be grouped by method.
            TraceSourceG.TraceEvent(TraceEventType.Information, 10, _
                                    String.Format("Start '{0}' - Starting", _
                                                  CommandString_IN))
            ' No credentials are set here, so unless an output event has a handler the default
            ' UseShellExecute stays in effect. With shell execute, Process.Start can return
            ' Nothing when no new process is started, and the next line then throws and Start
            ' returns False.
            ProcessStart(New ProcessStartInfo(CommandString_IN))
            ' Set after ProcessStart because only from then on does InternalProcessM refer to the
            ' new process. It is what lets InternalProcessM_Exited fire.
            InternalProcessM.EnableRaisingEvents = True

            TraceSourceG.TraceEvent(TraceEventType.Verbose, 10, "Success")

            ' True means a process was started. False means an exception was traced; if
            ' Process.Start itself threw, the earlier process is still held.
            Return True
        Catch __Exception As Exception
            TraceSourceG.TraceException(10, __Exception)

            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same flow as the one-argument Start, with ArgumentsString_IN passed unchanged as the
    ''' argument string.
    ''' </summary>
    Public Function Start(ByVal CommandString_IN As String, ByVal ArgumentsString_IN As String) As Boolean
        Try
            TraceSourceG.TraceEvent(TraceEventType.Information, 20, _
                                    String.Format("Start '{0} {1}' - Starting", _
                                                  CommandString_IN, _
                                                  ArgumentsString_IN))
            ProcessStart(New ProcessStartInfo(CommandString_IN, _
                                              ArgumentsString_IN))
            InternalProcessM.EnableRaisingEvents = True

            TraceSourceG.TraceEvent(TraceEventType.Verbose, 20, "Success")

            Return True
        Catch __Exception As Exception
            TraceSourceG.TraceException(20, __Exception)

            Return False
        End Try
    End Function

    Public Function Start(ByVal CommandString_IN As String, ByVal UsernameString_IN As String, ByVal PasswordString_IN As String, ByVal DomainString_IN As String) As Boolean
        Try
            ' The password is replaced by a fixed mask so it never reaches the trace, while user
            ' name and domain are logged as given.
            TraceSourceG.TraceEvent(TraceEventType.Information, 30, _
                                    String.Format("Start '{0} {1} {2} {3}' - Starting", _
                                                  CommandString_IN, _
                                                  UsernameString_IN, _
                                                  "********", _
                                                  DomainString_IN))

            Dim Password As SecureString

            ' ProcessStartInfo.Password takes a SecureString, and ProcessStart disposes it after
            ' use. A Nothing password is traced by the conversion and yields Nothing.
            Password = StringToSecureString(PasswordString_IN)

            ' Process.Start throws InvalidOperationException when UserName is set with
            ' UseShellExecute True, so it is forced False here even when no output event has a
            ' handler.
            ProcessStart(New ProcessStartInfo(CommandString_IN) With { _
                             .UserName = UsernameString_IN, _
                             .Password = Password, _
                             .Domain = DomainString_IN, _
                             .UseShellExecute = False})
            InternalProcessM.EnableRaisingEvents = True

            TraceSourceG.TraceEvent(TraceEventType.Verbose, 30, "Success")

            Return True
        Catch __Exception As Exception
            TraceSourceG.TraceException(30, __Exception)

            Return False
        End Try
    End Function

    ''' <summary>
    ''' Combines the arguments overload with the credential overload in one ProcessStartInfo, under
    ''' the same UseShellExecute rule.
    ''' </summary>
    Public Function Start(ByVal CommandString_IN As String, ByVal ArgumentsString_IN As String, ByVal UsernameString_IN As String, ByVal PasswordString_IN As String, ByVal DomainString_IN As String) As Boolean
        TraceSourceG.TraceEvent(TraceEventType.Information, 40, _
                                String.Format("Start '{0} {1} {2} {3} {4}' - Starting", _
                                              CommandString_IN, _
                                              ArgumentsString_IN, _
                                              UsernameString_IN, _
                                              "********", _
                                              DomainString_IN))
        Try
            Dim Password As SecureString

            Password = StringToSecureString(PasswordString_IN)

            ProcessStart(New ProcessStartInfo(CommandString_IN, ArgumentsString_IN) With { _
                             .UserName = UsernameString_IN, _
                             .Password = Password, _
                             .Domain = DomainString_IN, _
                             .UseShellExecute = False})
            InternalProcessM.EnableRaisingEvents = True

            TraceSourceG.TraceEvent(TraceEventType.Verbose, 40, "Success")

            Return True
        Catch __Exception As Exception
            TraceSourceG.TraceException(40, __Exception)

            Return False
        End Try
    End Function

    ''' <summary>
    ''' Starts the process for the Start overloads and releases the one started before. While a
    ''' client sinks OutputDataReceived or ErrorDataReceived, output is redirected (so not shell
    ''' executed) and read into those events. The password, if any, is released once used.
    ''' </summary>
    Private Sub ProcessStart(ByVal StartInfo_IN As ProcessStartInfo)
        ' OutputDataReceivedEvent and ErrorDataReceivedEvent are the hidden delegate fields VB
        ' keeps for the events, each Nothing until a client adds a handler. The check runs only at
        ' start time, so handlers added after Start get no output from that process.
        Dim RedirectBoolean As Boolean = OutputDataReceivedEvent IsNot Nothing OrElse ErrorDataReceivedEvent IsNot Nothing
        Dim StartedProcess As Process

        If RedirectBoolean Then
            ' Redirection requires UseShellExecute False, and both streams are redirected together
            ' because both are read below.
            StartInfo_IN.UseShellExecute = False
            StartInfo_IN.RedirectStandardOutput = True
            StartInfo_IN.RedirectStandardError = True
        End If
        Try
            ' If this throws, the exception reaches the calling Start, which traces it and returns
            ' False, and InternalProcessM is left unchanged.
            StartedProcess = Process.Start(StartInfo_IN)
        Finally
            ' In Finally so the SecureString is disposed whether or not Process.Start succeeded.
            ' Overloads without credentials leave Password as Nothing and skip this.
            If StartInfo_IN.Password IsNot Nothing Then StartInfo_IN.Password.Dispose()
        End Try
        ' The previous process is disposed only after the new one has started, which releases its
        ' handle but does not end it.
        If InternalProcessM IsNot Nothing Then InternalProcessM.Dispose()
        ' Assigned before the reads begin so the WithEvents handlers are already attached when the
        ' first line arrives.
        InternalProcessM = StartedProcess
        If RedirectBoolean Then
            ' Starts asynchronous line reading. Each completed line raises the matching event
            ' through the Handles methods below.
            InternalProcessM.BeginOutputReadLine()
            InternalProcessM.BeginErrorReadLine()
        End If
    End Sub

#End Region

#Region "Kill"

    ''' <summary>
    ''' Returns True both after requesting termination and when no process was ever started, and
    ''' False when Process.Kill throws. Kill does not wait for the process to end, so follow it with
    ''' WaitForExit when that matters.
    ''' </summary>
    Public Function Kill() As Boolean
        Try
            TraceSourceG.TraceEvent(TraceEventType.Information, 50, "Starting")

            If InternalProcessM Is Nothing Then
                TraceSourceG.TraceEvent(TraceEventType.Verbose, 50, "Missing process")
            Else
                InternalProcessM.Kill()

                TraceSourceG.TraceEvent(TraceEventType.Verbose, 50, "Success")
            End If

            Return True
        Catch __Exception As Exception
            TraceSourceG.TraceException(50, __Exception)

            Return False
        End Try
    End Function

#End Region

#Region "StringToSecureString"

    ''' <summary>
    ''' Copies the string one character at a time into a new SecureString. For example, "abc" has
    ''' UBound 2, so indexes 0 to 2 are appended. An empty string has UBound -1 and gives an empty
    ''' SecureString. Nothing throws at ToCharArray, is traced, and returns Nothing.
    ''' </summary>
    Private Function StringToSecureString(ByVal StringValue_IN As String) As SecureString
        Dim Counter As Integer
        Dim SecureStringValue As SecureString
        Dim StringValue() As Char

        Try
            TraceSourceG.TraceEvent(TraceEventType.Information, 60, "Starting")

            StringValue = StringValue_IN.ToCharArray

            SecureStringValue = New SecureString

            For Counter = 0 To UBound(StringValue)
                SecureStringValue.AppendChar(StringValue(Counter))
            Next

            ' SecureString does not override ToString, so this logs the type name rather than the
            ' characters.
            TraceSourceG.TraceEvent(TraceEventType.Verbose, 60, _
                                    String.Format("Value: '{0}' - Success", _
                                                  SecureStringValue.ToString))

            ' The caller owns the returned SecureString, and ProcessStart disposes it once
            ' Process.Start has run.
            Return SecureStringValue
        Catch __Exception As Exception
            TraceSourceG.TraceException(60, __Exception)

            Return Nothing
        End Try
    End Function

#End Region

#Region "HasExited"

    ''' <summary>
    ''' Reports True when no process is held or when reading HasExited throws, so a polling loop
    ''' treats both as finished rather than waiting forever.
    ''' </summary>
    Public Function HasExited() As Boolean
        Try
            TraceSourceG.TraceEvent(TraceEventType.Information, 70, "Starting")

            If InternalProcessM Is Nothing Then
                TraceSourceG.TraceEvent(TraceEventType.Verbose, 70, "Missing process")

                Return True
            Else
                TraceSourceG.TraceEvent(TraceEventType.Verbose, 70, _
                                        String.Format("Value: {0} - Success", _
                                                      InternalProcessM.HasExited))

                Return InternalProcessM.HasExited
            End If
        Catch __Exception As Exception
            TraceSourceG.TraceException(70, __Exception)

            Return True
        End Try
    End Function

#End Region

#Region "ExitTime"

    ''' <summary>
    ''' Date.MinValue stands for no process or an error. Reading ExitTime on a process that is still
    ''' running throws, so that case also gives Date.MinValue.
    ''' </summary>
    Public Function ExitTime() As Date
        Try
            TraceSourceG.TraceEvent(TraceEventType.Information, 80, "Starting")

            If InternalProcessM Is Nothing Then
                TraceSourceG.TraceEvent(TraceEventType.Verbose, 80, "Missing process")

                Return Date.MinValue
            Else
                TraceSourceG.TraceEvent(TraceEventType.Verbose, 80, _
                                        String.Format("Value: {0} - Success", _
                                                      InternalProcessM.ExitTime))

                Return InternalProcessM.ExitTime
            End If
        Catch __Exception As Exception
            TraceSourceG.TraceException(80, __Exception)

            Return Date.MinValue
        End Try
    End Function

#End Region

#Region "ExitCode"

    ''' <summary>
    ''' 0 comes back for no process, for a running process (reading ExitCode throws and is caught)
    ''' and for a real exit code of 0, so check HasExited first to tell these apart.
    ''' </summary>
    Public Function ExitCode() As Integer
        Try
            TraceSourceG.TraceEvent(TraceEventType.Information, 90, "Starting")

            If InternalProcessM Is Nothing Then
                TraceSourceG.TraceEvent(TraceEventType.Verbose, 90, "Missing process")

                Return 0
            Else
                TraceSourceG.TraceEvent(TraceEventType.Verbose, 90, _
                                        String.Format("Value: {0} - Success", _
                                                      InternalProcessM.ExitCode))

                Return InternalProcessM.ExitCode
            End If
        Catch __Exception As Exception
            TraceSourceG.TraceException(90, __Exception)

            Return 0
        End Try
    End Function

#End Region

#Region "Id"

    ''' <summary>
    ''' 0 means no process is held or reading Id threw.
    ''' </summary>
    Public Function ProcessID() As Integer
        Try
            TraceSourceG.TraceEvent(TraceEventType.Information, 100, "Starting")

            If InternalProcessM Is Nothing Then
                TraceSourceG.TraceEvent(TraceEventType.Verbose, 100, "Missing process")

                Return 0
            Else
                TraceSourceG.TraceEvent(TraceEventType.Verbose, 100, _
                                        String.Format("Value: {0} - Success", _
                                                      InternalProcessM.Id))

                Return InternalProcessM.Id
            End If
        Catch __Exception As Exception
            TraceSourceG.TraceException(100, __Exception)

            Return 0
        End Try
    End Function

#End Region

#Region "ProcessName"

    ''' <summary>
    ''' Returns an empty string when no process is held but Nothing when reading ProcessName throws,
    ''' so callers should test for both.
    ''' </summary>
    Public Function ProcessName() As String
        Try
            TraceSourceG.TraceEvent(TraceEventType.Information, 110, "Starting")

            If InternalProcessM Is Nothing Then
                TraceSourceG.TraceEvent(TraceEventType.Verbose, 110, "Missing process")

                Return ""
            Else
                TraceSourceG.TraceEvent(TraceEventType.Verbose, 110, _
                                        String.Format("Value: {0} - Success", _
                                                      InternalProcessM.ProcessName))

                Return InternalProcessM.ProcessName
            End If
        Catch __Exception As Exception
            TraceSourceG.TraceException(110, __Exception)

            Return Nothing
        End Try
    End Function

#End Region

#Region "MainWindowHandle"

    ''' <summary>
    ''' ReturnValue is never assigned, so the error path gives IntPtr.Zero, the same as the
    ''' missing-process path and as a process without a main window.
    ''' </summary>
    Public Function MainWindowHandle() As IntPtr
        Dim ReturnValue As IntPtr

        Try
            TraceSourceG.TraceEvent(TraceEventType.Information, 120, "Starting")

            If InternalProcessM Is Nothing Then
                TraceSourceG.TraceEvent(TraceEventType.Verbose, 120, "Missing process")

                Return IntPtr.Zero
            Else
                TraceSourceG.TraceEvent(TraceEventType.Verbose, 120, _
                                        String.Format("Value: {0} - Success", _
                                                      InternalProcessM.MainWindowHandle))

                Return InternalProcessM.MainWindowHandle
            End If
        Catch __Exception As Exception
            TraceSourceG.TraceException(120, __Exception)

            Return ReturnValue
        End Try
    End Function

#End Region

#Region "MainWindowTitle"

    ''' <summary>
    ''' Gives an empty string when no process is held and Nothing when reading the title throws. For
    ''' a process without a main window, the library itself returns an empty string.
    ''' </summary>
    Public Function MainWindowTitle() As String
        Try
            TraceSourceG.TraceEvent(TraceEventType.Information, 130, "Starting")

            If InternalProcessM Is Nothing Then
                TraceSourceG.TraceEvent(TraceEventType.Verbose, 130, "Missing process")

                Return ""
            Else
                TraceSourceG.TraceEvent(TraceEventType.Verbose, 130, _
                                        String.Format("Value: {0} - Success", _
                                                      InternalProcessM.MainWindowTitle))

                Return InternalProcessM.MainWindowTitle
            End If
        Catch __Exception As Exception
            TraceSourceG.TraceException(130, __Exception)

            Return Nothing
        End Try
    End Function

#End Region

#Region "Responding"

    ''' <summary>
    ''' False for no process or an error. For a process with no main window the library reports
    ''' True, so a console process reads as responding.
    ''' </summary>
    Public Function IsResponding() As Boolean
        Try
            TraceSourceG.TraceEvent(TraceEventType.Information, 140, "Starting")

            If InternalProcessM Is Nothing Then
                TraceSourceG.TraceEvent(TraceEventType.Verbose, 140, "Missing process")

                Return False
            Else
                TraceSourceG.TraceEvent(TraceEventType.Verbose, 140, _
                                        String.Format("Value: {0} - Success", _
                                                      InternalProcessM.Responding))

                Return InternalProcessM.Responding
            End If
        Catch __Exception As Exception
            TraceSourceG.TraceException(140, __Exception)

            Return False
        End Try
    End Function

#End Region

#Region "StartTime"

    ''' <summary>
    ''' Date.MinValue marks no process or an error while reading StartTime.
    ''' </summary>
    Public Function StartTime() As Date
        Try
            TraceSourceG.TraceEvent(TraceEventType.Information, 150, "Starting")

            If InternalProcessM Is Nothing Then
                TraceSourceG.TraceEvent(TraceEventType.Verbose, 150, "Missing process")

                Return Date.MinValue
            Else
                TraceSourceG.TraceEvent(TraceEventType.Verbose, 150, _
                                        String.Format("Value: {0} - Success", _
                                                      InternalProcessM.StartTime))

                Return InternalProcessM.StartTime
            End If
        Catch __Exception As Exception
            TraceSourceG.TraceException(150, __Exception)

            Return Date.MinValue
        End Try
    End Function

#End Region

#Region "WaitForExit"

    ''' <summary>
    ''' Blocks without a limit until the process ends, and returns at once when none is held. With
    ''' redirected output, this overload also waits until both streams have been read to their end,
    ''' so every data event has been raised by the time it returns.
    ''' </summary>
    Public Sub WaitForExit()
        Try
            TraceSourceG.TraceEvent(TraceEventType.Information, 160, "Starting")

            If Not InternalProcessM Is Nothing Then
                TraceSourceG.TraceEvent(TraceEventType.Verbose, 160, "Setting wait")

                InternalProcessM.WaitForExit()
            End If
        Catch __Exception As Exception
            TraceSourceG.TraceException(160, __Exception)
        End Try
    End Sub

    ''' <summary>
    ''' Waits up to MillisecondsInteger_IN milliseconds and returns True if the process ended in
    ''' that time, while -1 waits without limit. Returns True when no process is held or on error,
    ''' matching HasExited.
    ''' </summary>
    Public Function WaitForExit(ByVal MillisecondsInteger_IN As Integer) As Boolean
        Try
            TraceSourceG.TraceEvent(TraceEventType.Information, 170, "Starting")

            If InternalProcessM Is Nothing Then
                TraceSourceG.TraceEvent(TraceEventType.Verbose, 170, "Missing process")

                Return True
            Else
                TraceSourceG.TraceEvent(TraceEventType.Verbose, 170, "Setting wait")

                Return InternalProcessM.WaitForExit(MillisecondsInteger_IN)
            End If
        Catch __Exception As Exception
            TraceSourceG.TraceException(170, __Exception)

            Return True
        End Try
    End Function

#End Region

#Region "InternalProcessM_ErrorDataReceived"

    ''' <summary>
    ''' Forwards each standard error line. e.Data is Nothing on the final call, made when the stream
    ''' closes.
    ''' </summary>
    Private Sub InternalProcessM_ErrorDataReceived(ByVal sender As Object, ByVal e As System.Diagnostics.DataReceivedEventArgs) Handles InternalProcessM.ErrorDataReceived
        TraceSourceG.TraceEvent(TraceEventType.Information, 180, "Starting")

        RaiseEvent ErrorDataReceived(e.Data)
    End Sub

#End Region 'InternalProcessM_ErrorDataReceived

#Region "InternalProcessM_Exited"

    ''' <summary>
    ''' Re-raised without arguments, so clients read ExitCode or ExitTime through this object to
    ''' learn how the process ended.
    ''' </summary>
    Private Sub InternalProcessM_Exited(ByVal sender As Object, ByVal e As System.EventArgs) Handles InternalProcessM.Exited
        TraceSourceG.TraceEvent(TraceEventType.Information, 190, "Starting")

        RaiseEvent Exited()
    End Sub

#End Region 'InternalProcessM_Exited

#Region "InternalProcessM_OutputDataReceived"

    ''' <summary>
    ''' Forwards each standard output line on the thread the library reads on, with Nothing in the
    ''' last call.
    ''' </summary>
    Private Sub InternalProcessM_OutputDataReceived(ByVal sender As Object, ByVal e As System.Diagnostics.DataReceivedEventArgs) Handles InternalProcessM.OutputDataReceived
        TraceSourceG.TraceEvent(TraceEventType.Information, 200, "Starting")

        RaiseEvent OutputDataReceived(e.Data)
    End Sub

#End Region 'InternalProcessM_OutputDataReceived


#Region "IDisposable Support"
    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Only the first call does work. Disposing the held process releases its resources but
        ' leaves the process running.
        If Not Me.disposedValue Then
            ' No finalizer is declared, so within this class the disposing branch is reached only
            ' through Dispose().
            If disposing Then
                If InternalProcessM IsNot Nothing Then
                    InternalProcessM.Dispose()
                End If
            End If
        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' Do not change or add Overridable to these methods.
    ' Put cleanup code in Dispose(ByVal disposing As Boolean).
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

#End Region


End Class
