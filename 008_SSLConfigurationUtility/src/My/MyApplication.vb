Option Compare Binary
Option Explicit On
Option Strict On

Namespace My
  Partial Class MyApplication

    ''' <summary>
    ''' More than one copy may run at once, and the process ends when the main form closes.
    ''' </summary>
    Public Sub New()
      MyBase.New(ApplicationServices.AuthenticationMode.Windows)
      Me.IsSingleInstance = False
      Me.EnableVisualStyles = True
      Me.SaveMySettingsOnExit = True
      Me.ShutdownStyle = ApplicationServices.ShutdownMode.AfterMainFormCloses
    End Sub

    Protected Overrides Sub OnCreateMainForm()
      Me.MainForm = My.Forms.MainForm
    End Sub

    ''' <summary>
    ''' Any argument starts parsing. The window opens as usual unless all four values come out
    ''' valid.
    ''' </summary>
    Private Sub MyApplication_Startup(sender As Object, e As ApplicationServices.StartupEventArgs) Handles Me.Startup

      Dim CommandLineArgumentsReadOnlyCollectionString As System.Collections.ObjectModel.ReadOnlyCollection(Of String)
      Dim ArgumentInteger As Integer

      Dim ConfigurationArgumentString_OUT As String
      Dim ServerIpAddressArgumentString_OUT As String
      Dim ServerPortArgumentInteger_OUT As Integer
      Dim LocalPortArgumentInteger_OUT As Integer

      CommandLineArgumentsReadOnlyCollectionString = Me.CommandLineArgs()
      If (CommandLineArgumentsReadOnlyCollectionString.Count >= 1) Then 'could contain more than one parameter
        ConfigurationArgumentString_OUT = ConfigurationFileNameGet()
        ServerIpAddressArgumentString_OUT = ""
        ' Ports start at 0, so both ports and the address must be given. The file defaults to the
        ' standard path, which is created here.
        ServerPortArgumentInteger_OUT = 0
        LocalPortArgumentInteger_OUT = 0
        For Each ArgumentString_LOCAL As String In CommandLineArgumentsReadOnlyCollectionString

          'Perform initial parse -  all vb arguments are prefixed with /
          Dim KeyIndexInteger_LOCAL As Integer = ArgumentString_LOCAL.IndexOf(":")
          Dim KeyString_LOCAL As String
          Dim ValueString_LOCAL As String

          ' Splits at the first colon only, so "/CONFIGFILE:C:\cfg\x.conf" keeps "C:\cfg\x.conf"
          ' as its value.
          If (KeyIndexInteger_LOCAL >= 0) Then
            KeyString_LOCAL = ArgumentString_LOCAL.Substring(0, KeyIndexInteger_LOCAL)
            ValueString_LOCAL = ArgumentString_LOCAL.Substring(KeyIndexInteger_LOCAL + 1)
          Else
            KeyString_LOCAL = ArgumentString_LOCAL
            ValueString_LOCAL = ""
          End If

          ' Keys ignore case. Unknown keys and empty values are skipped, and a repeated key keeps
          ' its last value.
          If (KeyString_LOCAL <> "") Then
            Select Case KeyString_LOCAL.Trim.ToUpper()
              Case "/CONFIGFILE"
                If (ValueString_LOCAL <> "") Then ConfigurationArgumentString_OUT = ValueString_LOCAL
              Case "/SERVERIP"
                If (ValueString_LOCAL <> "") Then ServerIpAddressArgumentString_OUT = ValueString_LOCAL
              Case "/SERVERPORT"
                If (ValueString_LOCAL <> "") Then
                  If Not (Int32.TryParse(ValueString_LOCAL, ServerPortArgumentInteger_OUT)) Then ServerPortArgumentInteger_OUT = 0 ' invalidate value has to be >= 5000 anyway below
                End If
              Case "/LOCALPORT"
                If (ValueString_LOCAL <> "") Then
                  If Not (Int32.TryParse(ValueString_LOCAL, LocalPortArgumentInteger_OUT)) Then LocalPortArgumentInteger_OUT = 0 ' invalidate value has to be >= 5000 anyway below
                End If
            End Select
          End If

        Next
        ' A port outside 5000 to 65535 also leaves the window to open.
        If (ConfigurationArgumentString_OUT <> "") AndAlso (ServerIpAddressArgumentString_OUT <> "") AndAlso (ServerPortArgumentInteger_OUT >= 5000) AndAlso (LocalPortArgumentInteger_OUT >= 5000) AndAlso (ServerPortArgumentInteger_OUT <= 65535) AndAlso (LocalPortArgumentInteger_OUT <= 65535) Then
          'Do not launch the application and instead save the values
          ConfigurationSave(ConfigurationArgumentString_OUT, ServerIpAddressArgumentString_OUT, ServerPortArgumentInteger_OUT, LocalPortArgumentInteger_OUT)
          ' Cancelling startup exits before the main form is created, so no window is shown.
          e.Cancel = True ' Prevents Shutdown on closing since we exit early here - the .Net framework runtime shutdowns by saving settings if this is false
        End If
      End If
    End Sub

  End Class
End Namespace
