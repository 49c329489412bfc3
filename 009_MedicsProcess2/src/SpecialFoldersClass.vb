''' <summary>
''' Exposes standard folder paths to COM clients.
''' </summary>
<ComClass(SpecialFoldersClass.ClassId, SpecialFoldersClass.InterfaceId, SpecialFoldersClass.EventsId)> _
Public Class SpecialFoldersClass
    Implements IDisposable


#Region "Enums"

#End Region

#Region "Constants, Public"

    'These GUIDs must remain constant.
    'Clients "bind" to these constants.
    Public Const ClassId As String = "76901578-2EFF-4c8b-A40F-1F27B26D55A6"
    Public Const EventsId As String = "ED454F72-E762-49a0-8D73-6DC1D944059D"
    Public Const InterfaceId As String = "E3FE8BF3-B279-4b07-AE5E-3DACCF8E47BA"

#End Region 'Constants, Public

#Region "Constants, Private"

#End Region 'Constants, Private

#Region "Variables, Public"

#End Region 'Variables, Public

#Region "Variables, Private"

#End Region 'Variables, Private

#Region "Events, Public"

#End Region 'Events, Public

#Region "Events, Private"

#End Region 'Events, Private

#Region "Properties, Friend"

#End Region 'Properties, Friend

#Region "Properties, Private"

#End Region 'Properties, Private

#Region "GetSpecialFolder"

    ''' <summary>
    ''' COM clients can pass any integer. Values outside the enum return "" instead of reaching
    ''' GetFolderPath, which rejects them. A defined folder that does not exist on this system also
    ''' yields "" from GetFolderPath.
    ''' </summary>
    Public Function GetSpecialFolder(ByVal SpecialFolder_IN As System.Environment.SpecialFolder) As String

        If [Enum].IsDefined(GetType(Environment.SpecialFolder), SpecialFolder_IN) Then
            Return Environment.GetFolderPath(SpecialFolder_IN)
        Else
            Return ""
        End If
    End Function


#End Region

#Region "IDisposable Support"
    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' This class holds nothing to release; the flag only records that Dispose ran.
        If Not Me.disposedValue Then
            If disposing Then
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
