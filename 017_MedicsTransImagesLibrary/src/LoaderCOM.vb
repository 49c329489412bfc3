' Exposes the image loader to COM clients as a thin wrapper around one TranImagesLoaderClass
' instance. Init builds that inner loader from the server, credential and connection settings. The
' other members act on it afterwards. LoadImages does nothing if Init has not yet run.
Imports System.Runtime.InteropServices

''' <summary>
''' The three GUIDs in this attribute repeat the constants below and must stay identical to them.
''' </summary>
<ComClass("C449C98F-DDDE-4e4a-860B-2B5713C2AF7C", "34F82AD7-4874-4ed5-9E8C-978EC6B6ED7F", "E491ECC7-CFB6-4671-9C79-CCB877977BE1")> _
Public Class LoaderCOM

#Region "COM GUIDs" ' These  GUIDs provide the COM identity for this class and its COM interfaces. If you change them, existing clients will no longer be able to access the class.
    Public Const ClassId As String = "C449C98F-DDDE-4e4a-860B-2B5713C2AF7C"
    Public Const InterfaceId As String = "34F82AD7-4874-4ed5-9E8C-978EC6B6ED7F"
    Public Const EventsId As String = "E491ECC7-CFB6-4671-9C79-CCB877977BE1"
#End Region

#Region "Class Instance"

    ''' <summary>
    ''' Set only by Init and stays Nothing until then, which is the case LoadImages checks for.
    ''' </summary>
    Dim InternalTranImagesLoaderM As TranImagesLoaderClass = Nothing

#End Region

#Region "Constructors"
    Public Sub New()
        MyBase.New()
    End Sub
#End Region

#Region "Methods"

    ''' <summary>
    ''' Both properties forward to the inner loader without a Nothing check, so Init must have run
    ''' before either is read or set.
    ''' </summary>
    Public Property ServerName() As String
        Get
            Return Me.InternalTranImagesLoaderM.ServerName()
        End Get
        Set(ByVal value As String)
            Me.InternalTranImagesLoaderM.ServerName() = value
        End Set
    End Property

    Public Property FolderName() As String
        Get
            Return Me.InternalTranImagesLoaderM.FolderName()
        End Get
        Set(ByVal value As String)
            Me.InternalTranImagesLoaderM.FolderName() = value
        End Set
    End Property

    ''' <summary>
    ''' Each call builds a fresh loader, so values set through ServerName or FolderName on the
    ''' earlier loader are not carried over.
    ''' </summary>
    Public Sub Init(ByVal ServerAddressString_IN As String, ByVal ServerPortInteger_IN As Integer, ByVal ServerSSLPortInteger_IN As Integer, ByVal ServerSSLEnabledBoolean_IN As Boolean, ByVal ServerTimeoutSecondsInteger_IN As Integer, ByVal UsernameString_IN As String, ByVal PasswordString_IN As String, ByVal EntityString_IN As String, ByVal ConnectionHandleString_IN As String)
        Me.InternalTranImagesLoaderM = New TranImagesLoaderClass(ServerAddressString_IN, ServerPortInteger_IN, ServerSSLPortInteger_IN, ServerSSLEnabledBoolean_IN, ServerTimeoutSecondsInteger_IN, UsernameString_IN, PasswordString_IN, EntityString_IN, ConnectionHandleString_IN)
    End Sub

    Public Sub LoadImages()
        If Not (Me.InternalTranImagesLoaderM Is Nothing) Then
            Me.InternalTranImagesLoaderM.LoadImages()
        End If
    End Sub

#End Region

End Class
