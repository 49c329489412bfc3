' Reads and rewrites an INI-style configuration file whose [mumps] section holds a local listening
' port under "accept" and a host:port pair under "connect". ConfigurationGet resolves the path
' with ConfigurationFileNameGet and reads both keys through SettingGet. ConfigurationSave calls
' SettingSave once per key. Each SettingSave call streams the whole file into a temporary file in
' the same folder, editing or inserting the key, then deletes the original and moves the temporary
' file into its place, so the second key's pass sees the first key's result.
Option Compare Binary
Option Explicit On
Option Strict On

Imports System.IO

Module MainCode
  Private Const DELIMITER_SECTION_NAME_START As String = "["
  Private Const DELIMITER_SECTION_NAME_END As String = "]"
  Private Const DELIMITER_SETTING_VALUE As String = "="
  Private Const DELIMITER_CONNECTION As String = ":"
  Private Const DELIMITER_QUOTES As String = """"
  ''' <summary>
  ''' Positions in the result of splitting a line on "=": element 0 is the key and element 1 the
  ''' value.
  ''' </summary>
  Private Const SETTING_INDEX_NAME As Integer = 0
  Private Const SETTING_INDEX_VALUE As Integer = 1

  ''' <summary>
  ''' Section and key names are matched case-insensitively, because both the file text and these
  ''' names are upper-cased before comparing.
  ''' </summary>
  Private Const CONFIG_SECTION_MUMPS As String = "mumps"
  Private Const CONFIG_KEY_LOCALPORT As String = "accept"
  Private Const CONFIG_KEY_CONNECTION As String = "connect"

  ''' <summary>
  ''' Builds the path under the machine-wide application data folder and creates the folder if it is
  ''' absent, so later writes there can succeed; the file itself is not created here.
  ''' </summary>
  Public Function ConfigurationFileNameGet() As String

    Dim FileNameString_LOCAL As String
    Dim PathString_LOCAL As String

    'Always return anything in the AppData directory
    PathString_LOCAL = System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & Path.DirectorySeparatorChar & "garvovan" & Path.DirectorySeparatorChar & "stunnel"
    If Not (Directory.Exists(PathString_LOCAL)) Then
      Directory.CreateDirectory(PathString_LOCAL)
    End If
    FileNameString_LOCAL = PathString_LOCAL & Path.DirectorySeparatorChar & "stunnel.conf"

    Return FileNameString_LOCAL

  End Function

  Public Sub ConfigurationSave(ByVal ConfigurationFileNameString_IN As String, _
                               ByVal ServerIPAddressString_IN As String, _
                               ByVal ServerPortInteger_IN As Integer, _
                               ByVal LocalPortInteger_IN As Integer)

    SettingSave(ConfigurationFileNameString_IN, CONFIG_SECTION_MUMPS, CONFIG_KEY_LOCALPORT, LocalPortInteger_IN.ToString)
    SettingSave(ConfigurationFileNameString_IN, CONFIG_SECTION_MUMPS, CONFIG_KEY_CONNECTION, ServerIPAddressString_IN.Trim & ":" & ServerPortInteger_IN.ToString)

  End Sub

  ''' <summary>
  ''' The file name parameter is output only and is always replaced by ConfigurationFileNameGet. If
  ''' "connect" is missing or empty, the server address and port outputs keep whatever the caller
  ''' passed in.
  ''' </summary>
  Public Sub ConfigurationGet(ByRef ConfigurationFileNameString_OUT As String, _
                              ByRef ServerIPAddressString_OUT As String, _
                              ByRef ServerPortInteger_OUT As Integer, _
                              ByRef LocalPortInteger_OUT As Integer)

    Dim ConnectionString_LOCAL As String
    Dim LocalPortString_LOCAL As String
    Dim ConnectionStringArray_LOCAL() As String

    ConfigurationFileNameString_OUT = ConfigurationFileNameGet()
    LocalPortString_LOCAL = SettingGet(ConfigurationFileNameString_OUT, CONFIG_SECTION_MUMPS, CONFIG_KEY_LOCALPORT)
    ConnectionString_LOCAL = SettingGet(ConfigurationFileNameString_OUT, CONFIG_SECTION_MUMPS, CONFIG_KEY_CONNECTION)
    ' A missing or non-numeric "accept" value gives 5000. SettingGet returns the text after "="
    ' untrimmed, and Int32.TryParse accepts surrounding spaces, so "accept = 6000" still yields
    ' 6000.
    If Not (Int32.TryParse(LocalPortString_LOCAL, LocalPortInteger_OUT)) Then LocalPortInteger_OUT = 5000
    If ConnectionString_LOCAL <> "" Then
      ConnectionStringArray_LOCAL = Split(Expression:=ConnectionString_LOCAL, Delimiter:=DELIMITER_CONNECTION, Compare:=CompareMethod.Binary)
      If UBound(ConnectionStringArray_LOCAL) >= 0 Then ServerIPAddressString_OUT = ConnectionStringArray_LOCAL(0)
      If UBound(ConnectionStringArray_LOCAL) >= 1 Then
        ' A value without a colon leaves the port output untouched, while a non-numeric port
        ' becomes 5000.
        If Not (Int32.TryParse(ConnectionStringArray_LOCAL(1), ServerPortInteger_OUT)) Then ServerPortInteger_OUT = 5000
      End If
    End If

  End Sub
  ''' <summary>
  ''' Returns the raw, untrimmed text after the first "=" on the first matching key line inside the
  ''' named section. Returns "" when the file, the section, the key or its "=" is absent.
  ''' </summary>
  Public Function SettingGet(ByVal ConfigurationFileNameString_IN As String, _
                             ByVal SectionNameString_IN As String, _
                             ByVal SettingNameString_IN As String) As String

    Dim ConfigurationStreamReader_LOCAL As StreamReader
    Dim ConfigurationLineString_LOCAL As String
    Dim ConfigurationStringArray_LOCAL As String()
    Dim SectionNameStringUpper_LOCAL As String
    Dim SettingNameStringUpper_LOCAL As String
    Dim SectionFound_LOCAL As Boolean
    Dim SectionContainsSetting_LOCAL As Boolean
    Dim SettingValueString_LOCAL As String

    SettingValueString_LOCAL = ""
    'Construct the string
    SectionNameStringUpper_LOCAL = DELIMITER_SECTION_NAME_START & SectionNameString_IN.ToUpper.Trim & DELIMITER_SECTION_NAME_END
    SettingNameStringUpper_LOCAL = SettingNameString_IN.ToUpper.Trim

    SectionFound_LOCAL = False
    SectionContainsSetting_LOCAL = False

    If File.Exists(Path:=ConfigurationFileNameString_IN) Then

      'Open a stream to the file STUNNEL.CONF
      ConfigurationStreamReader_LOCAL = New StreamReader(Path:=ConfigurationFileNameString_IN)

      ConfigurationLineString_LOCAL = ConfigurationStreamReader_LOCAL.ReadLine
      ReDim ConfigurationStringArray_LOCAL(-1)
      While Not (ConfigurationLineString_LOCAL Is Nothing)

        ' Any line containing "[" counts as a section header, and it matches the target when it
        ' contains "[NAME]" anywhere, case-insensitively.
        If ConfigurationLineString_LOCAL.IndexOf(value:=DELIMITER_SECTION_NAME_START) >= 0 Then

          If ConfigurationLineString_LOCAL.ToUpper.IndexOf(value:=SectionNameStringUpper_LOCAL) >= 0 Then
            SectionFound_LOCAL = True
            SectionContainsSetting_LOCAL = True
          Else
            SectionContainsSetting_LOCAL = False
          End If

        Else

          If SectionContainsSetting_LOCAL Then

            ' The substring test is only a quick filter. The exact comparison of the trimmed key
            ' below rejects lines such as "reconnect=..." when the search is for "connect".
            If ConfigurationLineString_LOCAL.ToUpper.IndexOf(value:=SettingNameStringUpper_LOCAL) >= 0 Then
              ConfigurationStringArray_LOCAL = Split(Expression:=ConfigurationLineString_LOCAL, Delimiter:=DELIMITER_SETTING_VALUE, Compare:=CompareMethod.Binary)
              If ConfigurationStringArray_LOCAL(SETTING_INDEX_NAME).Trim.ToUpper = SettingNameStringUpper_LOCAL Then
                ' A matching key line without "=" is skipped, and the search goes on to later
                ' lines.
                If UBound(ConfigurationStringArray_LOCAL) >= 1 Then
                  SettingValueString_LOCAL = ConfigurationStringArray_LOCAL(SETTING_INDEX_VALUE)
                  ' The first match wins, so later duplicates of the key are never read.
                  Exit While
                End If

              End If
            End If

          End If

        End If

        ConfigurationLineString_LOCAL = ConfigurationStreamReader_LOCAL.ReadLine

      End While

      'Close the stream
      ConfigurationStreamReader_LOCAL.Close()

    End If

    Return SettingValueString_LOCAL

  End Function

  ''' <summary>
  ''' Creates the file if needed, then copies it line by line into a temporary file. Inside the
  ''' target section it replaces the key's value. If the key is absent, it inserts it just before
  ''' the next header or at the end of the file; if the section is absent, it appends the section
  ''' and key. It also writes fixed cert and key lines ahead of the first section unless settings
  ''' with non-empty values already appear before it.
  ''' </summary>
  Public Sub SettingSave(ByVal ConfigurationFileNameString_IN As String, _
                         ByVal SectionNameString_IN As String, _
                         ByVal SettingNameString_IN As String, _
                         ByVal SettingValueString_IN As String)

    Dim ConfigurationStreamReader_LOCAL As StreamReader
    Dim ConfigurationStreamWriter_LOCAL As StreamWriter
    Dim ConfigurationLineString_LOCAL As String
    Dim ConfigurationStringArray_LOCAL As String()
    ' Upper-cased so they compare directly with the upper-cased key text of each line.
    Dim CertificateSettingNameString_LOCAL As String = "cert".ToUpper
    Dim CertificateSettingFound_LOCAL As Boolean = False
    Dim KeySettingNameString_LOCAL As String = "key".ToUpper
    Dim KeySettingFound_LOCAL As Boolean = False
    Dim SectionNameStringUpper_LOCAL As String = DELIMITER_SECTION_NAME_START & SectionNameString_IN.ToUpper.Trim & DELIMITER_SECTION_NAME_END
    Dim SettingNameStringUpper_LOCAL As String = SettingNameString_IN.ToUpper.Trim
    Dim SectionFound_LOCAL As Boolean = False
    Dim SectionContainsSetting_LOCAL As Boolean = False
    Dim SettingNameFound_LOCAL As Boolean = False
    Dim ConfigurationFileTemporaryNameString_LOCAL As String
    Dim ConfigurationFileTemplateNameString_LOCAL As String
    Dim ConfigurationFilePathString_LOCAL As String

    'If configuration file does not exist, copy it from "templates" otherwise check if the certificate and key are defined

    'Save the settings to file
    ConfigurationFilePathString_LOCAL = Path.GetDirectoryName(ConfigurationFileNameString_IN)
    If Not (Directory.Exists(ConfigurationFilePathString_LOCAL)) Then Directory.CreateDirectory(ConfigurationFilePathString_LOCAL)
    If Not (File.Exists(ConfigurationFileNameString_IN)) Then
      ' The template is looked up at "..\stunnel\stunnel.conf" relative to the executable's
      ' folder.
      ConfigurationFileTemplateNameString_LOCAL = Path.GetDirectoryName(Application.ExecutablePath) & Path.DirectorySeparatorChar & ".." & Path.DirectorySeparatorChar & "stunnel" & Path.DirectorySeparatorChar & "stunnel.conf"
      If (File.Exists(ConfigurationFileTemplateNameString_LOCAL)) Then
        File.Copy(ConfigurationFileTemplateNameString_LOCAL, ConfigurationFileNameString_IN)
      Else
        ' This fallback file has no section headers, so the pass below appends the cert and key
        ' lines, the section header and the key at its end.
        ConfigurationStreamWriter_LOCAL = New StreamWriter(ConfigurationFileNameString_IN)
        ConfigurationStreamWriter_LOCAL.WriteLine("socket=l:TCP_NODELAY=1")
        ConfigurationStreamWriter_LOCAL.WriteLine("socket=r:TCP_NODELAY=1")
        ConfigurationStreamWriter_LOCAL.WriteLine("client=yes")
        ConfigurationStreamWriter_LOCAL.WriteLine("taskbar=yes")
        ConfigurationStreamWriter_LOCAL.Close()
      End If
    End If

    'This file needs to be done with care given it will require administrative privileges
    ConfigurationFileTemporaryNameString_LOCAL = ConfigurationFilePathString_LOCAL & "\" & Path.GetRandomFileName
    ' The temporary file sits in the same folder as the target, so the final move renames within
    ' one directory.
    ConfigurationStreamWriter_LOCAL = New StreamWriter(ConfigurationFileTemporaryNameString_LOCAL)
    ConfigurationStreamReader_LOCAL = New StreamReader(ConfigurationFileNameString_IN)
    ConfigurationLineString_LOCAL = ConfigurationStreamReader_LOCAL.ReadLine
    ReDim ConfigurationStringArray_LOCAL(-1)

    While Not (ConfigurationLineString_LOCAL Is Nothing)

      ' At the first header, the cert and key lines are written before the header unless they were
      ' seen earlier. Both flags then become True, so this happens only once.
      If ConfigurationLineString_LOCAL.IndexOf(value:=DELIMITER_SECTION_NAME_START) >= 0 Then

        'Check if a certificate was added before the first section and if not, add it
        If Not (CertificateSettingFound_LOCAL) Then
          CertificateSettingFound_LOCAL = True
          ConfigurationStreamWriter_LOCAL.WriteLine("cert=cert/ADSPGAcert.pem")
        End If

        'Check if a key was added before the first section and if not, add it
        If Not (KeySettingFound_LOCAL) Then
          KeySettingFound_LOCAL = True
          ConfigurationStreamWriter_LOCAL.WriteLine("key=cert/VALLENEXKeyC.pem")
        End If

        If ConfigurationLineString_LOCAL.ToUpper.IndexOf(value:=SectionNameStringUpper_LOCAL) >= 0 Then
          SectionFound_LOCAL = True
          SectionContainsSetting_LOCAL = True
        Else
          'The setting was not found, just add it before the next section
          If SectionContainsSetting_LOCAL AndAlso Not (SettingNameFound_LOCAL) Then ConfigurationStreamWriter_LOCAL.WriteLine(SettingNameString_IN & DELIMITER_SETTING_VALUE & SettingValueString_IN)
          ' Leaving the target section: if its key was missing, it has just been written above
          ' this header, so it stays inside the section.
          SectionContainsSetting_LOCAL = False
        End If

      Else

        ' Inside the target section, an existing key line is rewritten in place. Other lines pass
        ' through unchanged.
        If SectionContainsSetting_LOCAL Then

          'Check if it contains the setting name
          If ConfigurationLineString_LOCAL.ToUpper.IndexOf(value:=SettingNameStringUpper_LOCAL) >= 0 Then

            'Contains the feature name, but does not guarantee it is the one we are looking for
            ConfigurationStringArray_LOCAL = Split(Expression:=ConfigurationLineString_LOCAL, Delimiter:=DELIMITER_SETTING_VALUE, Compare:=CompareMethod.Binary)

            'First check if this is really the setting we are looking for
            If ConfigurationStringArray_LOCAL(SETTING_INDEX_NAME).Trim.ToUpper = SettingNameStringUpper_LOCAL Then

              'Set a flag that indicates the setting was found
              SettingNameFound_LOCAL = True

              'Check if the value already has something (to preserve the value name)
              If UBound(ConfigurationStringArray_LOCAL) >= 1 Then

                'If it is, replace the setting value (keep it simple and don't support certs for multiple SSL endpoints)
                ConfigurationStringArray_LOCAL(SETTING_INDEX_VALUE) = SettingValueString_IN
                ' Spacing around the key is kept: "accept = 5000" splits into "accept " and "
                ' 5000", and with "6000" it becomes "accept =6000". Any further "=" parts are
                ' rejoined after the new value.
                ConfigurationLineString_LOCAL = Strings.Join(SourceArray:=ConfigurationStringArray_LOCAL, Delimiter:=DELIMITER_SETTING_VALUE)

              Else

                'Build the new setting value
                ConfigurationLineString_LOCAL = ConfigurationStringArray_LOCAL(SETTING_INDEX_NAME) & DELIMITER_SETTING_VALUE & SettingValueString_IN

              End If

            End If

          End If

        Else

          ' Both flags turn True at the first header, so only lines before any section are
          ' inspected for existing cert and key settings.
          If Not (CertificateSettingFound_LOCAL) Or Not (KeySettingFound_LOCAL) Then

            'Check if it contains the setting name
            ConfigurationStringArray_LOCAL = Split(Expression:=ConfigurationLineString_LOCAL, Delimiter:=DELIMITER_SETTING_VALUE, Compare:=CompareMethod.Binary)

            'First check if this is really the setting we are looking for
            If ConfigurationStringArray_LOCAL(SETTING_INDEX_NAME).ToUpper.Trim = CertificateSettingNameString_LOCAL Then
              If UBound(ConfigurationStringArray_LOCAL) >= 1 Then
                ' "cert=" with an empty value does not count, so the fixed cert line is still
                ' inserted.
                If ConfigurationStringArray_LOCAL(SETTING_INDEX_VALUE) <> "" Then
                  CertificateSettingFound_LOCAL = True
                End If
              End If
            End If

            'Check if a key is already defined before the first section
            If ConfigurationStringArray_LOCAL(SETTING_INDEX_NAME).ToUpper.Trim = KeySettingNameString_LOCAL Then
              If UBound(ConfigurationStringArray_LOCAL) >= 1 Then
                If ConfigurationStringArray_LOCAL(SETTING_INDEX_VALUE) <> "" Then
                  KeySettingFound_LOCAL = True
                End If
              End If
            End If

          End If


        End If

      End If

      'Write a line that was read and possibly altered
      ConfigurationStreamWriter_LOCAL.WriteLine(ConfigurationLineString_LOCAL)

      'Read the next line
      ConfigurationLineString_LOCAL = ConfigurationStreamReader_LOCAL.ReadLine

    End While

    'Close the read and write streams
    ConfigurationStreamReader_LOCAL.Close()

    'Has it just reached the end of the file?
    If SectionContainsSetting_LOCAL Then
      ' The file ended while still inside the target section, so a missing key is appended as the
      ' last line.
      If Not (SettingNameFound_LOCAL) Then ConfigurationStreamWriter_LOCAL.WriteLine(SettingNameString_IN & DELIMITER_SETTING_VALUE & SettingValueString_IN)
    Else

      'Append a section and a feature at the end of the file
      If Not (SectionFound_LOCAL) AndAlso Not (SettingNameFound_LOCAL) Then

        'Check if a certificate was added before the first section and if not, add it
        If Not (CertificateSettingFound_LOCAL) Then
          CertificateSettingFound_LOCAL = True
          ' Reached when no header matched the target. If the file had no headers at all, the cert
          ' and key lines were never written, so they go ahead of the new section.
          ConfigurationStreamWriter_LOCAL.WriteLine("cert=cert/ADSPGAcert.pem")
        End If

        'Check if a key was added before the first section and if not, add it
        If Not (KeySettingFound_LOCAL) Then
          KeySettingFound_LOCAL = True
          ConfigurationStreamWriter_LOCAL.WriteLine("key=cert/VALLENEXKeyC.pem")
        End If

        ' The header keeps the caller's casing, trimmed, even though matching ignores case.
        ConfigurationStreamWriter_LOCAL.WriteLine(DELIMITER_SECTION_NAME_START & SectionNameString_IN.Trim & DELIMITER_SECTION_NAME_END)
        ConfigurationStreamWriter_LOCAL.WriteLine(SettingNameString_IN & DELIMITER_SETTING_VALUE & SettingValueString_IN)

      End If
    End If
    ' The writer must be closed before the original is deleted and the temporary file is moved
    ' over it.
    ConfigurationStreamWriter_LOCAL.Close()

    'Now replace the configuration file
    Dim FileMovedBoolean_LOCAL As Boolean = False
    Dim FileAttributesObject_LOCAL As FileAttributes
    Dim FileAttributesSetObject_LOCAL As FileAttributes
    Dim FileAttributesResetObject_LOCAL As FileAttributes
    Dim FileIsReadOnlyBoolean_LOCAL As Boolean

    Try
      ' The file is replaced by deleting it and then moving, rather than by overwriting.
      ' File.Delete fails on a read-only file, so that flag is cleared first by masking it out of
      ' the existing attributes.
      FileAttributesObject_LOCAL = File.GetAttributes(ConfigurationFileNameString_IN)
      FileIsReadOnlyBoolean_LOCAL = ((FileAttributesObject_LOCAL And FileAttributes.ReadOnly) = FileAttributes.ReadOnly)
      If FileIsReadOnlyBoolean_LOCAL Then
        FileAttributesResetObject_LOCAL = Not FileAttributes.ReadOnly
        FileAttributesSetObject_LOCAL = FileAttributesObject_LOCAL And FileAttributesResetObject_LOCAL
        File.SetAttributes(ConfigurationFileNameString_IN, FileAttributesSetObject_LOCAL)
      End If
      File.Delete(ConfigurationFileNameString_IN)
      ' Set only after a successful delete. On any failure the original stays, and the temporary
      ' file is removed below instead of moved.
      FileMovedBoolean_LOCAL = True
    Catch uaex As UnauthorizedAccessException
      ' Failures are shown to the user and not rethrown, so callers cannot tell that the save did
      ' not happen.
      MessageBox.Show("Cannot update SSL configuration file, please check file access")
    Catch ex As Exception
      MessageBox.Show("Unknown error '" & ex.Message & "' when updating SSL configuration file")
    End Try

    If FileMovedBoolean_LOCAL Then
      Try
        ' If this move fails after the delete succeeded, the configuration file is gone and the
        ' temporary file remains under its random name.
        File.Move(ConfigurationFileTemporaryNameString_LOCAL, ConfigurationFileNameString_IN)
      Catch ex As Exception
        MessageBox.Show("Unknown error '" & ex.Message & "' when moving SSL configuration file")
      End Try
    Else
      Try
        File.Delete(ConfigurationFileTemporaryNameString_LOCAL)
      Catch ex As Exception
        MessageBox.Show("Unknown error '" & ex.Message & "' when deleting unused SSL configuration file")
      End Try
    End If

  End Sub

End Module
