' Captures details of the client machine and application and turns them into one delimited string
' and back: machine name, non-loopback IP addresses, OS version, product code, version, user name
' and entity. ToString writes the "~APPLICATIONINFO~" prefix followed by seven fields joined with
' INNER_DELIMITER, in the order fixed by the APPLICATION_ index constants, and Parse reads that
' same layout back. Both constructors start from SetDefault, directly or through Parse, so the
' three machine fields are looked up on the running computer before any parsed value replaces
' them.
Option Explicit On
Option Strict On
Imports System.Net

<CLSCompliant(True)> _
Public Class ApplicationInfoClass
    ''' <summary>
    ''' Prefix that marks a serialized instance; Parse ignores any string that does not start with
    ''' it, and ClassName exposes it to other code.
    ''' </summary>
    Private Const CLASS_NAME As String = "~APPLICATIONINFO~"
    ''' <summary>
    ''' Position of each field in the delimited string; ToString and Parse must use the same indexes
    ''' for a round trip to give back the same values.
    ''' </summary>
    Private Const APPLICATION_00_ClientWorkstationName As Integer = 0
    Private Const APPLICATION_01_ClientWorkstationAddress As Integer = 1
    Private Const APPLICATION_02_ClientWorkstationOSversion As Integer = 2
    Private Const APPLICATION_03_ApplicationProductCode As Integer = 3
    Private Const APPLICATION_04_ApplicationVersion As Integer = 4
    Private Const APPLICATION_05_ClientUsername As Integer = 5
    Private Const APPLICATION_06_ClientEntity As Integer = 6
    ''' <summary>
    ''' Highest index, not a count: the array in ToString and the loop in SetDefault both span 0 To
    ''' 6, which is seven fields.
    ''' </summary>
    Private Const APPLICATION_SIZE As Integer = 6

    Private ClientWorkstationNameStringPM As String
    Private ClientWorkstationAddressStringPM As String
    Private ClientWorkstationOSversionStringPM As String
    Private ApplicationProductCodeStringPM As String
    Private ApplicationVersionPM As System.Version
    Private ClientUsernameStringPM As String
    Private ClientEntityStringPM As String
    '********************************************************************************
    '   New
    '********************************************************************************
    Public Sub New()
        SetDefault()
    End Sub
    Public Sub New(ByVal DelimitedString_IN As String)
        Parse(DelimitedString_IN)
    End Sub
    '********************************************************************************
    '   Properties
    '********************************************************************************
    Public Property ClientWorkstationName() As String
        Get
            Return ClientWorkstationNameStringPM
        End Get
        Set(ByVal value As String)
            ClientWorkstationNameStringPM = value
        End Set
    End Property
    Public Property ClientWorkstationAddress() As String
        Get
            Return ClientWorkstationAddressStringPM
        End Get
        Set(ByVal value As String)
            ClientWorkstationAddressStringPM = value
        End Set
    End Property
    Public Property ClientWorkstationOSversion() As String
        Get
            Return ClientWorkstationOSversionStringPM
        End Get
        Set(ByVal value As String)
            ClientWorkstationOSversionStringPM = value
        End Set
    End Property
    Public Property ApplicationProductCode() As String
        Get
            Return ApplicationProductCodeStringPM
        End Get
        Set(ByVal value As String)
            ApplicationProductCodeStringPM = value
        End Set
    End Property
    Public Property ApplicationVersion() As System.Version
        Get
            Return ApplicationVersionPM
        End Get
        Set(ByVal value As System.Version)
            ApplicationVersionPM = value
        End Set
    End Property
    Public Property ClientUsername() As String
        Get
            Return ClientUsernameStringPM
        End Get
        Set(ByVal value As String)
            ClientUsernameStringPM = value
        End Set
    End Property
    Public Property ClientEntity() As String
        Get
            Return ClientEntityStringPM
        End Get
        Set(ByVal value As String)
            ClientEntityStringPM = value
        End Set
    End Property

    '********************************************************************************
    '   SetDefault
    '********************************************************************************
    Public Sub SetDefault()
        Dim IndexInteger As Integer

        ' Visits every index so each field receives its default value.
        For IndexInteger = 0 To APPLICATION_SIZE
            SetDefault(IndexInteger)
        Next
    End Sub

    Public Sub SetDefault(ByVal IndexInteger_IN As Integer)
        ' An index outside 0 to 6 matches no Case and changes nothing.
        Select Case IndexInteger_IN
            Case APPLICATION_00_ClientWorkstationName
                ClientWorkstationName = Environment.MachineName
            Case APPLICATION_01_ClientWorkstationAddress
                ' The addresses are resolved through DNS, so creating or parsing an instance
                ' performs a name lookup.
                ClientWorkstationAddress = GetWorkstationAddress()
            Case APPLICATION_02_ClientWorkstationOSversion
                ClientWorkstationOSversion = Environment.OSVersion.VersionString
            Case APPLICATION_03_ApplicationProductCode
                ApplicationProductCode = ""
            Case APPLICATION_04_ApplicationVersion
                ' A zero version rather than Nothing gives ApplicationVersion.ToString in ToString
                ' a value to format on a default instance.
                ApplicationVersion = New System.Version(0, 0, 0, 0)
            Case APPLICATION_05_ClientUsername
                ClientUsername = ""
            Case APPLICATION_06_ClientEntity
                ClientEntity = ""
        End Select
    End Sub
    ''' <summary>
    ''' Looks up the machine's own name in DNS, drops loopback addresses and joins the rest with
    ''' commas, so two non-loopback addresses A and B give "A,B". If the lookup throws, the catch
    ''' returns whatever was collected so far, which is empty text when it fails before the loop.
    ''' </summary>
    Private Function GetWorkstationAddress() As String
        Dim AddressStringBuilder As New System.Text.StringBuilder

        Try
            Dim HostAddresses() As IPAddress = Dns.GetHostAddresses(Environment.MachineName)
            Dim hostaddress As IPAddress
            For Each hostaddress In HostAddresses
                If Not IPAddress.IsLoopback(hostaddress) Then
                    If AddressStringBuilder.Length > 0 Then AddressStringBuilder.Append(",")
                    AddressStringBuilder.Append(hostaddress.ToString)
                End If
            Next
        Catch ex As Exception
        End Try
        Return AddressStringBuilder.ToString
    End Function

    '********************************************************************************
    '   ToString
    '********************************************************************************
    Public Overrides Function ToString() As String
        ' Seven slots are filled by index so the field order matches Parse; a value that itself
        ' contains INNER_DELIMITER would split into extra fields on Parse and shift every field
        ' after it.
        Dim StringBuilder As String() = New String(APPLICATION_SIZE) {}

        StringBuilder(APPLICATION_00_ClientWorkstationName) = ClientWorkstationName
        StringBuilder(APPLICATION_01_ClientWorkstationAddress) = ClientWorkstationAddress
        StringBuilder(APPLICATION_02_ClientWorkstationOSversion) = ClientWorkstationOSversion
        StringBuilder(APPLICATION_03_ApplicationProductCode) = ApplicationProductCode
        StringBuilder(APPLICATION_04_ApplicationVersion) = ApplicationVersion.ToString
        StringBuilder(APPLICATION_05_ClientUsername) = ClientUsername
        StringBuilder(APPLICATION_06_ClientEntity) = ClientEntity

        Return CLASS_NAME & Join(StringBuilder, INNER_DELIMITER)
    End Function
    '********************************************************************************
    '   Parse
    '********************************************************************************
    Public Sub Parse(ByVal DelimitedString_IN As String)
        ' Any exception is swallowed, including the one StartsWith raises on a Nothing argument,
        ' so the instance keeps whatever had been assigned before the failure.
        Try
            ' Resetting first means a string without the prefix, or one that fails part way,
            ' leaves the current machine's values and empty fields rather than data from an
            ' earlier Parse.
            SetDefault()
            If DelimitedString_IN.StartsWith(CLASS_NAME) Then
                ' The prefix is removed before splitting; a string that is only the prefix gives
                ' one empty element, so UpperBoundInteger is 0, ClientWorkstationName becomes ""
                ' and the other fields keep their defaults.
                Dim StringBuilder() As String = Split(DelimitedString_IN.Substring(CLASS_NAME.Length), INNER_DELIMITER)
                ' Each field below is taken only when the split reached its index; with three
                ' fields UpperBoundInteger is 2, so product code, version, user name and entity
                ' keep their defaults.
                Dim UpperBoundInteger As Integer = UBound(StringBuilder)
                '--->Index ClientWorkstationName
                If UpperBoundInteger >= APPLICATION_00_ClientWorkstationName Then
                    ClientWorkstationName = StringBuilder(APPLICATION_00_ClientWorkstationName)
                Else
                    SetDefault(APPLICATION_00_ClientWorkstationName)
                End If
                '--->Index ClientWorkstationAddress
                If UpperBoundInteger >= APPLICATION_01_ClientWorkstationAddress Then
                    ClientWorkstationAddress = StringBuilder(APPLICATION_01_ClientWorkstationAddress)
                Else
                    SetDefault(APPLICATION_01_ClientWorkstationAddress)
                End If
                '--->Index ClientWorkstationOSversion
                If UpperBoundInteger >= APPLICATION_02_ClientWorkstationOSversion Then
                    ClientWorkstationOSversion = StringBuilder(APPLICATION_02_ClientWorkstationOSversion)
                Else
                    SetDefault(APPLICATION_02_ClientWorkstationOSversion)
                End If
                '--->Index ApplicationProductCode
                If UpperBoundInteger >= APPLICATION_03_ApplicationProductCode Then
                    ApplicationProductCode = StringBuilder(APPLICATION_03_ApplicationProductCode)
                Else
                    SetDefault(APPLICATION_03_ApplicationProductCode)
                End If
                '--->Index ApplicationVersion
                If UpperBoundInteger >= APPLICATION_04_ApplicationVersion Then
                    ' Text that System.Version cannot parse throws here; the catch then skips user
                    ' name and entity, which keep the empty defaults from SetDefault.
                    ApplicationVersion = New System.Version(StringBuilder(APPLICATION_04_ApplicationVersion))
                End If
                '--->Index ClientUsername
                If UpperBoundInteger >= APPLICATION_05_ClientUsername Then
                    ClientUsername = StringBuilder(APPLICATION_05_ClientUsername)
                Else
                    SetDefault(APPLICATION_05_ClientUsername)
                End If
                '--->Index ClientEntity
                If UpperBoundInteger >= APPLICATION_06_ClientEntity Then
                    ClientEntity = StringBuilder(APPLICATION_06_ClientEntity)
                Else
                    SetDefault(APPLICATION_06_ClientEntity)
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Lets other code recognize a serialized ApplicationInfoClass string by its prefix without
    ''' creating an instance.
    ''' </summary>
    Public Shared ReadOnly Property ClassName() As String
        Get
            Return CLASS_NAME
        End Get
    End Property

End Class
