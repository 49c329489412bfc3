Imports System.IO
Imports MedicsCommunicationLibrary
Imports MedicsCommonLibrary.CommonCodeClass

<CLSCompliant(True)> Public Class TranImagesLoaderClass

    'constructor
    ''' <summary>
    ''' connects to MUMPS for all communication, pass in the existing object with the established connection
    ''' </summary>
    ''' <param name="MUMPSCommunication_IN"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal MUMPSCommunication_IN As MUMPSCommunication)

        'keep the existing communication object
        MUMPSCommunicationM = MUMPSCommunication_IN

        'useful for XML trace output
        GetApplicationInformation(MUMPSCommunicationM)

        ' both values are fixed at construction but have public setters, so a caller can change
        ' them before LoadImages builds the commands and paths
        FolderName = GetFolderName(MUMPSCommunicationM)
        ServerName = GetServerName(MUMPSCommunicationM)

    End Sub

    ''' <summary>
    ''' connects to MUMPS for all communication, pass in the connection information for a new connection
    ''' </summary>
    ''' <param name="ServerAddressString_IN"></param>
    ''' <param name="ServerPortInteger_IN"></param>
    ''' <param name="ServerSSLPortInteger_IN"></param>
    ''' <param name="ServerSSLEnabledBoolean_IN"></param>
    ''' <param name="ServerTimeoutSecondsInteger_IN"></param>
    ''' <param name="UsernameString_IN"></param>
    ''' <param name="PasswordString_IN"></param>
    ''' <param name="EntityString_IN"></param>
    ''' <param name="ConnectionHandleString_IN"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal ServerAddressString_IN As String, ByVal ServerPortInteger_IN As Integer, ByVal ServerSSLPortInteger_IN As Integer, ByVal ServerSSLEnabledBoolean_IN As Boolean, ByVal ServerTimeoutSecondsInteger_IN As Integer, ByVal UsernameString_IN As String, ByVal PasswordString_IN As String, ByVal EntityString_IN As String, ByVal ConnectionHandleString_IN As String)

        'create the MUMPSCommunication object
        MUMPSCommunicationM = New MUMPSCommunication(ServerAddressString_IN, ServerPortInteger_IN, ServerSSLPortInteger_IN, ServerSSLEnabledBoolean_IN, ServerTimeoutSecondsInteger_IN)

        'initialize the communication object
        MUMPSCommunicationM.ClientInitialize(UsernameString_IN, PasswordString_IN, EntityString_IN, ConnectionHandleString_IN)

        'useful for XML trace output
        GetApplicationInformation(MUMPSCommunicationM)

        FolderName = GetFolderName(MUMPSCommunicationM)
        ServerName = GetServerName(MUMPSCommunicationM)

    End Sub

    ''' <summary>
    ''' sets the application variables for XML trace output
    ''' </summary>
    ''' <param name="MUMPScommunication_IN"></param>
    ''' <remarks></remarks>
    Private Sub GetApplicationInformation(ByVal MUMPScommunication_IN As MUMPSCommunication)

        With ApplicationInfoF
            .ApplicationProductCode = "MedicsTransImagesLibrary"
            .ApplicationVersion = My.Application.Info.Version
            .ClientUsername = MUMPScommunication_IN.ClientUsername
            .ClientEntity = MUMPScommunication_IN.ClientEntity
        End With

    End Sub

    Private Function GetFolderName(ByVal MUMPScommunication_IN As MUMPSCommunication) As String

        'start trace
        TraceSourceF.TraceEvent(TraceEventType.Information, 0, "Starting")

        'get the folder name from the registry, check if in the 64 bit registry first then the 32 bit
        Dim TempImageRegistryFolderObject As Object
        Dim TempImageRegistryFolderString As String
        Dim RegistryLocationString As String

        'get the name of the 64-bit reg key HKEY_LOCAL_MACHINE\SOFTWARE\Wow6432Node\GARVOVAN\Filelocations
        RegistryLocationString = "HKEY_LOCAL_MACHINE\SOFTWARE\Wow6432Node\GARVOVAN\Filelocations"

        'get the value out of the registry
        TempImageRegistryFolderObject = My.Computer.Registry.GetValue(RegistryLocationString, "CommonData", Nothing)

        TempImageRegistryFolderString = ""

        'convert the object to a folder name
        If TempImageRegistryFolderObject Is Nothing Then
            '64-bit reg key doesn't exist, look for the 32-bit key HKEY_LOCAL_MACHINE\SOFTWARE\GARVOVAN\Filelocations

            'get the name of the 32-bit reg key HKEY_LOCAL_MACHINE\SOFTWARE\GARVOVAN\Filelocations
            RegistryLocationString = "HKEY_LOCAL_MACHINE\SOFTWARE\GARVOVAN\Filelocations"

            'get the value out of the registry
            TempImageRegistryFolderObject = My.Computer.Registry.GetValue(RegistryLocationString, "CommonData", Nothing)

            'convert the object to a folder name
            If TempImageRegistryFolderObject Is Nothing Then
                'neither key with the location exists.  Warn.

                'warning
                TraceSourceF.TraceEvent(TraceEventType.Warning, 0, "Cannot get image location from registry")
            Else
                TempImageRegistryFolderString = TempImageRegistryFolderObject.ToString
            End If

        Else
            TempImageRegistryFolderString = TempImageRegistryFolderObject.ToString
        End If

        If TempImageRegistryFolderString = "" Then
            ' with no registry value the images go under CommonApplicationData, giving
            ' <CommonApplicationData>\GARVOVAN\Common\Images
            TempImageRegistryFolderString = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & Path.DirectorySeparatorChar & "GARVOVAN"
        End If

        'build the image folder path
        Return TempImageRegistryFolderString & Path.DirectorySeparatorChar & "Common" & Path.DirectorySeparatorChar & "Images"

    End Function

    Private Function GetServerName(ByVal MUMPSCommunication_IN As MUMPSCommunication) As String

        'start trace
        TraceSourceF.TraceEvent(TraceEventType.Information, 0, "Starting")

        'need the server name for the folder
        Return MUMPSCommunication_IN.ServerName

    End Function


    ''' <summary>
    ''' order matters: the server list is read first, then the local list (which creates the
    ''' folder), then the differences are downloaded
    ''' </summary>
    Public Sub LoadImages()

        'start trace
        TraceSourceF.TraceEvent(TraceEventType.Information, 0, "Starting")

        'connect to Mumps and get all the names of transcription images on the server
        Dim ServerListDictionary As Dictionary(Of String, FileSizeClass)

        'get the images on the server
        ServerListDictionary = GetServerImageList()

        'get the local images
        Dim LocalListDictionary As Dictionary(Of String, FileSizeClass)

        LocalListDictionary = GetLocalImageList()

        'sync the servers
        DownloadImages(ServerListDictionary, LocalListDictionary)

        'end trace
        TraceSourceF.TraceEvent(TraceEventType.Verbose, 0, "Finished")

    End Sub
    ''' <summary>
    ''' MUMPS communication class
    ''' </summary>
    ''' <remarks></remarks>
    Private MUMPSCommunicationM As MUMPSCommunication

    ''' <summary>
    ''' gets a list of the files and file sizes for thse file that have messages
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetServerImageList() As Dictionary(Of String, FileSizeClass)

        'start trace
        TraceSourceF.TraceEvent(TraceEventType.Information, 0, "Starting")

        'connect to Mumps and get all the names of transcription images on the server
        Dim OutputDictionary As Dictionary(Of String, FileSizeClass)
        Dim MUMPSCommandString As String
        Dim MUMPSReturnString As String
        Dim MUMPSLineStringArray() As String
        Dim MUMPSLineString As String
        Dim MUMPSFileLineStringArray() As String
        Dim FileNameString As String
        Dim FileSizeLong As Long

        'Get the names of the files on the database  
        OutputDictionary = New Dictionary(Of String, FileSizeClass)

        'this gets a list of file on the server's Image folder
        MUMPSCommandString = "|GET|TRAN|IMAGES|*|" & ServerName & vbTab & FolderName


        'get the list of images from the servers image directory
        MUMPSReturnString = MUMPSCommunicationM.GetDataString(MUMPSCommandString)

        'a list of all the lines
        MUMPSLineStringArray = Split(MUMPSReturnString, vbTab)

        'loop through each file in the directory array
        For Each MUMPSLineString In MUMPSLineStringArray

            MUMPSFileLineStringArray = Split(MUMPSLineString, ":")

            FileNameString = MUMPSFileLineStringArray(0)

            ' empty names (e.g. from a trailing tab) are skipped, and a repeated name keeps its
            ' first size
            If FileNameString <> "" AndAlso Not OutputDictionary.ContainsKey(FileNameString) Then

                'get the size of the file
                FileSizeLong = 0
                ' an entry with no ":" size part keeps size 0, e.g. "a.jpg:2048" gives a.jpg/2048
                ' but "a.jpg" gives a.jpg/0
                If UBound(MUMPSFileLineStringArray) >= 1 Then
                    FileSizeLong = StringToLongwordInteger(MUMPSFileLineStringArray(1))
                End If

                OutputDictionary.Add(FileNameString, New FileSizeClass(FileNameString, FileSizeLong))
            End If
        Next

        'end trace
        TraceSourceF.TraceEvent(TraceEventType.Verbose, 0, "Finished - " & OutputDictionary.Count.ToString)

        'return the status
        Return OutputDictionary

    End Function

    ''' <summary>
    ''' folder for the transcription images
    ''' </summary>
    Private FolderNameStringPM As String
    ''' <summary>
    ''' gets or sets the name of the server
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ServerName() As String
        Get
            Return ServerNameStringPM
        End Get
        Set(ByVal Value As String)
            ServerNameStringPM = Value
        End Set
    End Property
    Private ServerNameStringPM As String
    Public Property FolderName() As String
        Get
            Return FolderNameStringPM
        End Get
        Set(ByVal Value As String)
            FolderNameStringPM = Value
        End Set
    End Property

    Private Function GetLocalImageList() As Dictionary(Of String, FileSizeClass)

        'start trace
        TraceSourceF.TraceEvent(TraceEventType.Information, 0, "Starting")

        'get a list of the images on the local server
        Dim ImageFileNameStringArray() As String
        Dim ImageFileNameString As String
        Dim CurrentImageFileNameString As String
        Dim OutputDictionary As Dictionary(Of String, FileSizeClass)

        OutputDictionary = New Dictionary(Of String, FileSizeClass)

        'create the image folder, if it doesn't exist 
        If Not Directory.Exists(FolderName) Then

            'raise an event to let the user know whats going on
            RaiseEvent TransImageFolderCreate(Me, New ImageLoadEventArgs(FolderName))

            ' the folder must exist before GetFiles, which throws on a missing directory
            Directory.CreateDirectory(FolderName)

        End If

        'get info on the image in the folder and return a list of it all
        ImageFileNameStringArray = Directory.GetFiles(FolderName)

        For Each CurrentImageFileNameString In ImageFileNameStringArray

            ImageFileNameString = Path.GetFileName(CurrentImageFileNameString)

            ' keys are bare file names, matched against the server keys with the dictionary's
            ' default case-sensitive comparer, so "A.JPG" and "a.jpg" count as different files
            If ImageFileNameString <> "" AndAlso Not OutputDictionary.ContainsKey(ImageFileNameString) Then
                OutputDictionary.Add(ImageFileNameString, New FileSizeClass(FolderName, ImageFileNameString))
            End If

        Next

        'end trace
        TraceSourceF.TraceEvent(TraceEventType.Verbose, 0, "Finished - " & OutputDictionary.Count.ToString)

        'return the list of images from the local computer
        Return OutputDictionary

    End Function

    Private Sub DownloadImages(ByVal ServerList_IN As Dictionary(Of String, FileSizeClass), ByVal LocalList_IN As Dictionary(Of String, FileSizeClass))

        'start trace
        TraceSourceF.TraceEvent(TraceEventType.Information, 0, "Starting")

        'compare the two lists to get the list of images to download from the server
        Dim FileDownloadList As List(Of String)
        Dim TempFileSizeObject As FileSizeClass
        Dim ProgressForm1 As ProgressForm
        Dim Index As Integer

        'get a list of the files that need to be downloaded - missing locally or with a different file size
        FileDownloadList = New List(Of String)

        For Each TempFileSizeObject In ServerList_IN.Values

            ' a file is fetched when it is missing locally or its size differs; a changed image
            ' with the same byte count is not detected. A server entry with no size is 0, so any
            ' non-empty local copy of it is fetched again
            If Not LocalList_IN.ContainsKey(TempFileSizeObject.FileName) OrElse (LocalList_IN.ContainsKey(TempFileSizeObject.FileName) AndAlso LocalList_IN(TempFileSizeObject.FileName).FileSize <> TempFileSizeObject.FileSize) Then
                FileDownloadList.Add(TempFileSizeObject.FileName)
            End If
        Next

        'download the files
        If FileDownloadList.Count >= 1 Then
            'create the form, show the form, loop through the images and update the status form.
            ProgressForm1 = New ProgressForm("Image Download Progress")

            'show the progress bar
            ProgressForm1.Show()

            Try
                'loop though the list
                For Index = 1 To FileDownloadList.Count

                    'update the progress
                    ProgressForm1.ProgressPercent = CInt((Index / FileDownloadList.Count) * 100)
                    'do the download
                    DownloadImage(FileDownloadList(Index - 1))

                Next
            Finally
                'close the progress form, also when a download throws
                ProgressForm1.Close()
            End Try

        End If


        'end trace
        TraceSourceF.TraceEvent(TraceEventType.Verbose, 0, "Finished")

    End Sub

    Private Sub DownloadImage(ByVal FileNameString_IN As String)

        'start trace
        TraceSourceF.TraceEvent(TraceEventType.Information, 0, "Starting")

        'download the images
        Dim MUMPSCommandString As String
        Dim ByteDataList As List(Of Byte())
        Dim CompleteImageByteArray As Byte()
        Dim SingleImageBinaryByteArray As Byte()
        Dim ImageLength As Integer

        Dim CurrentByteIndex As Integer
        Dim CurrentMessageLength As Integer

        Dim FilePathString As String
        Dim ImageStream As FileStream
        Dim ImageWriter As BinaryWriter

        'tell the world the start of the download
        RaiseEvent TranImageLoading(Me, New ImageLoadEventArgs(FileNameString_IN))

        MUMPSCommandString = "|GET|TRAN|IMAGES|" & FileNameString_IN

        'get the packets
        ByteDataList = MUMPSCommunicationM.GetDataBytesList(MUMPSCommandString)

        'get the total number of bytes
        ImageLength = 0

        ' first pass only sizes the buffer; it must accept exactly the same packets as the copy
        ' loop below, or the copy overruns or leaves zero bytes at the end. Every packet needs at
        ' least five bytes, since bytes 0 to 4 are read unconditionally
        For Each SingleImageBinaryByteArray In ByteDataList

            'header "|OK||"
            If SingleImageBinaryByteArray(0) = 124 AndAlso SingleImageBinaryByteArray(1) = 79 AndAlso SingleImageBinaryByteArray(2) = 75 AndAlso SingleImageBinaryByteArray(3) = 124 AndAlso SingleImageBinaryByteArray(4) = 124 Then

                'add all except for the header
                ImageLength += SingleImageBinaryByteArray.Length - DATABASE_ROW_STATUS_LENGTH

            End If

        Next

        'initialize the arrays
        CompleteImageByteArray = New Byte(ImageLength - 1) {}
        ' when no "|OK||" packets arrive, ImageLength is 0 and an empty file is written
        CurrentByteIndex = 0

        'loop through each packet
        For Each SingleImageBinaryByteArray In ByteDataList

            'build the image
            If SingleImageBinaryByteArray(0) = 124 AndAlso SingleImageBinaryByteArray(1) = 79 AndAlso SingleImageBinaryByteArray(2) = 75 AndAlso SingleImageBinaryByteArray(3) = 124 AndAlso SingleImageBinaryByteArray(4) = 124 Then

                'a normal message
                CurrentMessageLength = SingleImageBinaryByteArray.Length - DATABASE_ROW_STATUS_LENGTH

                ' each "|OK||" packet gives everything after its 5-byte header, e.g. packets of
                ' 1005 and 505 bytes give 1000 + 500 = 1500 image bytes
                Array.ConstrainedCopy(SingleImageBinaryByteArray, DATABASE_ROW_STATUS_LENGTH, CompleteImageByteArray, CurrentByteIndex, CurrentMessageLength)

                'increment the index
                CurrentByteIndex += CurrentMessageLength

            ElseIf SingleImageBinaryByteArray(0) = 124 AndAlso SingleImageBinaryByteArray(1) = 69 AndAlso SingleImageBinaryByteArray(2) = 78 AndAlso SingleImageBinaryByteArray(3) = 68 AndAlso SingleImageBinaryByteArray(4) = 124 Then

                'header "|END|", nothing to add

            Else

                'unknown data, throw an exception
                Throw New InvalidDataException("Header error in transcription image data")

            End If

        Next

        'write out the data to the local file system, the file has to stay inside the image folder
        Dim ImageFolderFullPathString As String = Path.GetFullPath(FolderName)
        ' the trailing separator makes the prefix test stop at a folder boundary, e.g.
        ' "...\Common\ImagesOld\a.jpg" would otherwise pass a check against "...\Common\Images"
        If Not ImageFolderFullPathString.EndsWith(Path.DirectorySeparatorChar.ToString) Then
            ImageFolderFullPathString &= Path.DirectorySeparatorChar
        End If

        FilePathString = Path.GetFullPath(FolderName & Path.DirectorySeparatorChar & FileNameString_IN)

        ' GetFullPath resolves any ".." or rooted part of the server-supplied name, so a name that
        ' would land outside the image folder throws here, before any file is created or truncated
        If Not FilePathString.StartsWith(ImageFolderFullPathString, StringComparison.OrdinalIgnoreCase) Then
            Throw New InvalidDataException("File name error in transcription image data")
        End If

        'copied this off of http://msdn.microsoft.com/en-us/library/system.io.binarywriter(VS.80).aspx
        ' Create the new, empty data file.
        ImageStream = New FileStream(FilePathString, FileMode.Create, FileAccess.Write)
        ImageWriter = New BinaryWriter(ImageStream)

        'write the image
        ImageWriter.Write(CompleteImageByteArray)

        ' Clean up
        ImageWriter.Close()
        ImageStream.Close()

        'tell the world the end of the download
        RaiseEvent TranImageLoaded(Me, New ImageLoadEventArgs(FileNameString_IN))

        'end trace
        TraceSourceF.TraceEvent(TraceEventType.Verbose, 0, "Finished")

    End Sub

    ''' <summary>
    ''' holds one image's name and byte size; server entries take the size from the list, local
    ''' entries read it from disk
    ''' </summary>
    Private Class FileSizeClass

        Public Sub New(ByVal FileNameString_IN As String, ByVal FileSizeLong_IN As Long)
            FileName = FileNameString_IN
            FileSize = FileSizeLong_IN
        End Sub

        ''' <summary>
        ''' measures the local file; a file that is gone by now gets size 0
        ''' </summary>
        Public Sub New(ByVal FolderNameString_IN As String, ByVal FileNameString_IN As String)

            Dim ThisPath As String

            FileName = FileNameString_IN

            'get the file length
            ThisPath = FolderNameString_IN & Path.DirectorySeparatorChar & FileName

            If File.Exists(ThisPath) Then
                FileSize = My.Computer.FileSystem.GetFileInfo(ThisPath).Length
            Else
                FileSize = 0
            End If

        End Sub

        Public Overrides Function ToString() As String

            Return FileName & ":" & FileSize.ToString

        End Function

        Public Property FileName() As String
            Get
                Return FileNameStringPM
            End Get
            Set(ByVal Value As String)
                FileNameStringPM = Value
            End Set
        End Property
        Private FileNameStringPM As String
        Public Property FileSize() As Long
            Get
                Return FileSizeLongPM
            End Get
            Set(ByVal Value As Long)
                FileSizeLongPM = Value
            End Set
        End Property
        Private FileSizeLongPM As Long
    End Class

    Public Event TransImageFolderCreate(ByVal sender As Object, ByVal e As ImageLoadEventArgs)
    Public Event TranImageLoading(ByVal sender As Object, ByVal e As ImageLoadEventArgs)
    Public Event TranImageLoaded(ByVal sender As Object, ByVal e As ImageLoadEventArgs)

End Class
