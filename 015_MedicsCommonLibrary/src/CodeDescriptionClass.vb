''' <summary>
''' Holds one code and description pair for a combo box. The pair is shown as code, display
''' delimiter, description, and saved as code, data delimiter, description.
''' </summary>
<CLSCompliant(True)>
Public Class CodeDescriptionClass
    'class for code description combo box
    Private Const CODE_DESCRIPTION_0_CODE As Integer = 0           'index to code in CodeDescriptionA
    Private Const CODE_DESCRIPTION_1_DESCRIPTION As Integer = 1    'index to description in CodeDescriptionA
    Private Const CODE_DESCRIPTION_SIZE As Integer = 1              'max index
    Private Const SETTING_0_CODE As Integer = 0           'index to value in SettingString_IN
    Private Const SETTING_1_DESCRIPTION As Integer = 1    'index to description in SettingString_IN
    Private Const SETTING_2_DATA_DELIMITER As Integer = 2    'index to delimiter in SettingString_IN
    Private Const SETTING_3_DISPLAY_DELIMITER As Integer = 3    'index to delimiter in SettingString_IN
    Private Const SETTING_SIZE As Integer = 3              'max index
    ''' <summary>
    ''' Two spaces. The one-argument array constructor passes the same literal rather than this
    ''' constant.
    ''' </summary>
    Private Const DATA_DELIMITER_DEFAULT As String = "  "
    Private Const DISPLAY_DELIMITER_DEFAULT As String = " - "
    Private CodeStringPM As String = ""
    Private DescriptionStringPM As String = ""
    Private DataDelimiterStringPM As String = DATA_DELIMITER_DEFAULT
    Private DisplayDelimiterStringPM As String = DISPLAY_DELIMITER_DEFAULT
    Public Sub New()
    End Sub
    Public Sub New(ByVal CodesString_IN As String, ByVal DescriptionString_IN As String)
        Me.Code = CodesString_IN
        Me.Description = DescriptionString_IN
        ' With an empty data delimiter, CodeToString() returns "" and CodeParse() clears both
        ' fields until a delimiter is set.
        Me.DataDelimiter = ""
    End Sub
    Public Sub New(ByVal CodesString_IN As String, ByVal DescriptionString_IN As String, ByVal DataDelimiterString_IN As String)
        Me.Code = CodesString_IN
        Me.Description = DescriptionString_IN
        Me.DataDelimiter = DataDelimiterString_IN
    End Sub
    Public Sub New(ByVal CodeDescriptionStringA_IN As String())
        Me.New(CodeDescriptionStringA_IN, "  ")
    End Sub
    Public Sub New(ByVal CodeDescriptionStringA_IN As String(), ByVal DataDelimiterString_IN As String)

        Me.DataDelimiter = DataDelimiterString_IN
        ' Entries after the second are ignored. A one-entry array gives a code with an empty
        ' description, and an empty array clears both. Unlike CodeParse, no Swap is applied here.
        Select Case UBound(CodeDescriptionStringA_IN)
            Case Is >= CODE_DESCRIPTION_1_DESCRIPTION
                Code = CodeDescriptionStringA_IN(CODE_DESCRIPTION_0_CODE)
                Description = CodeDescriptionStringA_IN(CODE_DESCRIPTION_1_DESCRIPTION)
            Case CODE_DESCRIPTION_0_CODE
                Code = CodeDescriptionStringA_IN(CODE_DESCRIPTION_0_CODE)
                Description = ""
            Case Else
                Code = ""
                Description = ""
        End Select
    End Sub
    Public Property Code() As String
        Get
            Code = CodeStringPM
        End Get
        Set(ByVal CodeString_IN As String)
            CodeStringPM = CodeString_IN
        End Set
    End Property
    Public Property Description() As String
        Get
            Description = DescriptionStringPM
        End Get
        Set(ByVal DescriptionString_IN As String)
            DescriptionStringPM = DescriptionString_IN
        End Set
    End Property
    Public Property DataDelimiter() As String
        Get
            DataDelimiter = DataDelimiterStringPM
        End Get
        Set(ByVal DataDelimiterString_IN As String)
            DataDelimiterStringPM = DataDelimiterString_IN
        End Set
    End Property
    Public Property DisplayDelimiter() As String
        Get
            DisplayDelimiter = DisplayDelimiterStringPM
        End Get
        Set(ByVal DisplayDelimiterString_IN As String)
            DisplayDelimiterStringPM = DisplayDelimiterString_IN
        End Set
    End Property
    Public Overrides Function ToString() As String
        ToString = Me.Code & Me.DisplayDelimiter & Me.Description
    End Function
    ''' <summary>
    ''' Both sides are trimmed and upper-cased before comparing. For example, code "ABC" against
    ''' "ab" gives Start. A blank input matches any code as Start, and gives Full when the code is
    ''' blank too. Nothing as input raises an exception.
    ''' </summary>
    Public Function CodeMatchType(ByVal CodeString_IN As String) As CommonCodeClass.MatchTypeEnum
        Dim CompareString As String = CodeString_IN.Trim.ToUpper

        If CompareString = Me.Code.Trim.ToUpper Then
            CodeMatchType = CommonCodeClass.MatchTypeEnum.Full
        ElseIf Me.Code.Trim.ToUpper.StartsWith(CompareString) Then
            CodeMatchType = CommonCodeClass.MatchTypeEnum.Start
        Else
            CodeMatchType = CommonCodeClass.MatchTypeEnum.None
        End If
    End Function
    Public Sub CodeParse(ByVal CodeDescriptionString_IN As String)
        'parses a description and code from a single string.
        'The data delimiter should be the one that this object is configured to use
        If Me.DataDelimiter <> "" Then
            CodeParse(CodeDescriptionString_IN, Me.DataDelimiter)
        Else
            Code = ""
            Description = ""
        End If
    End Sub
    Public Sub CodeParse(ByVal CodeDescriptionString_IN As String, ByVal DataDelimiterString_IN As String)
        'parses a description and code from a single string.
        'string should be in the following format
        'code(DataDelimiterString_IN)description
        Dim OutStringA As String()
        Dim UBoundInteger_TMP As Integer

        Try
            UBoundInteger_TMP = -1
            ReDim OutStringA(-1)
            ' An empty text or empty delimiter leaves the upper bound at -1, so both fields are
            ' cleared.
            If CodeDescriptionString_IN <> "" AndAlso DataDelimiterString_IN <> "" Then
                ' Text after a second delimiter is dropped. For example, "A1  Asthma" with two
                ' spaces gives code "A1" and description "Asthma". Text with no delimiter becomes
                ' the code alone.
                OutStringA = Split(CodeDescriptionString_IN, DataDelimiterString_IN)
                UBoundInteger_TMP = UBound(OutStringA)
            End If

            'test UBound values
            If UBoundInteger_TMP >= CODE_DESCRIPTION_0_CODE Then
                'it is safe to try to read the value
                Code = OutStringA(CODE_DESCRIPTION_0_CODE)
            Else
                Code = ""
            End If
            If UBoundInteger_TMP >= CODE_DESCRIPTION_1_DESCRIPTION Then
                'it is safe to try to read the value
                Description = OutStringA(CODE_DESCRIPTION_1_DESCRIPTION)
            Else
                Description = ""
            End If

            ' Any pair whose code is longer than a non-empty description is stored reversed. For
            ' example, "Asthma  A1" gives code "A1". A real code longer than its description is
            ' reversed too.
            Swap(Code, Description)

        Catch ex As Exception
            ' On any failure both fields are cleared, and the delimiters are kept.
            Code = ""
            Description = ""
        End Try
    End Sub
    Public Function CodeToString() As String
        'merges a description and code parameter and outputs the result
        If Me.DataDelimiter <> "" Then
            CodeToString = CodeToString(Me.DataDelimiter)
        Else
            CodeToString = ""
        End If
    End Function
    Public Function CodeToString(ByVal DataDelimiterString_IN As String) As String
        'merges a description and code parameter and outputs the result
        'string will be in the following format
        'code(DataDelimiterString_IN)description

        Dim OutStringA As String()
        Dim ReturnString As String
        Try
            ' Two slots, so the result is always code, delimiter, description, even when both are
            ' empty. A delimiter inside the code or description will split differently when read
            ' back by CodeParse.
            ReDim OutStringA(CODE_DESCRIPTION_SIZE)
            OutStringA(CODE_DESCRIPTION_0_CODE) = Code
            OutStringA(CODE_DESCRIPTION_1_DESCRIPTION) = Description

            ReturnString = Join(OutStringA, DataDelimiterString_IN)

        Catch ex As Exception
            ReturnString = ""
        End Try
        Return ReturnString
    End Function
    ''' <summary>
    ''' Reads four tab-separated fields in the order code, description, data delimiter, display
    ''' delimiter.
    ''' </summary>
    Public Sub SettingParse(ByVal SettingString_IN As String)
        Dim OutStringA As String()
        Dim UBoundInteger_TMP As Integer

        Try
            UBoundInteger_TMP = -1
            ReDim OutStringA(-1)
            If SettingString_IN <> "" Then
                OutStringA = Split(SettingString_IN, vbTab)
                UBoundInteger_TMP = UBound(OutStringA)
            End If

            'test UBound values
            If UBoundInteger_TMP >= SETTING_0_CODE Then
                'it is safe to try to read the value
                Code = OutStringA(SETTING_0_CODE)
            Else
                Code = ""
            End If
            If UBoundInteger_TMP >= SETTING_1_DESCRIPTION Then
                'it is safe to try to read the value
                Description = OutStringA(SETTING_1_DESCRIPTION)
            Else
                Description = ""
            End If
            If UBoundInteger_TMP >= SETTING_2_DATA_DELIMITER Then
                'it is safe to try to read the value
                DataDelimiter = OutStringA(SETTING_2_DATA_DELIMITER)
            Else
                ' A missing data delimiter becomes "", not the two-space default, which disables
                ' the no-argument CodeParse and CodeToString.
                DataDelimiter = ""
            End If
            If UBoundInteger_TMP >= SETTING_3_DISPLAY_DELIMITER Then
                'it is safe to try to read the value
                DisplayDelimiter = OutStringA(SETTING_3_DISPLAY_DELIMITER)
            Else
                DisplayDelimiter = DISPLAY_DELIMITER_DEFAULT
            End If

        Catch ex As Exception
            ' Only code and description are reset here. Delimiters already set by this call
            ' remain.
            Code = ""
            Description = ""
        End Try
    End Sub
    ''' <summary>
    ''' Always writes four tab-separated fields, the same order SettingParse reads. A tab inside any
    ''' value shifts the fields when read back.
    ''' </summary>
    Public Function SettingToString() As String
        'converts the setting values into a single string
        Dim OutStringA(SETTING_SIZE) As String
        Dim ReturnString As String

        'place setting values into string array
        OutStringA(SETTING_0_CODE) = Code
        OutStringA(SETTING_1_DESCRIPTION) = Description
        OutStringA(SETTING_2_DATA_DELIMITER) = DataDelimiter
        OutStringA(SETTING_3_DISPLAY_DELIMITER) = DisplayDelimiter

        Try
            ReturnString = Join(OutStringA, vbTab)
        Catch ex As Exception
            ReturnString = ""
        End Try

        Return ReturnString
    End Function
    ''' <summary>
    ''' Equal lengths are never swapped. A Nothing value raises an exception on Length.
    ''' </summary>
    Public Sub Swap(ByRef CodeString_INOUT As String, ByRef DescriptionString_INOUT As String)
        'this will swap the values of the code and description strings if the code is longer than the description and the description is not empty.
        'this behavior is enforced to allow loading of outdated code files where the description comes before the code
        If CodeString_INOUT.Length > DescriptionString_INOUT.Length And DescriptionString_INOUT <> "" Then
            Dim TempString As String = CodeString_INOUT
            CodeString_INOUT = DescriptionString_INOUT
            DescriptionString_INOUT = TempString
        End If
    End Sub
    ''' <summary>
    ''' Delimiters are left as they are.
    ''' </summary>
    Public Sub Clear()
        Code = ""
        Description = ""
    End Sub

End Class
