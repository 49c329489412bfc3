' Stand-in for the COM client of 017 MedicsTransImagesLibrary (the practice program that calls LoaderCOM): creates
' the loader by its COM name, as that client does, and syncs the transcription images from the MUMPS server on
' 127.0.0.1:<port> into the folder the registry names, which it prints.
' Run: MONO_REGISTRY_PATH=<repo>/stubs/registry xvfb-run -a mono TransImagesCaller.exe <port>
Module TransImagesCaller

    Sub Main(ByVal args() As String)
        Dim loader As Object = CreateObject("MedicsTransImagesLibrary.LoaderCOM")
        loader.Init("127.0.0.1", CInt(args(0)), 0, False, 10, "ANNA", "secret", "E1", "1")
        Console.WriteLine(loader.FolderName)
        loader.LoadImages()
    End Sub

End Module
