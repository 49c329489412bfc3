' Trace filter that rejects events from one named source and lets events from every other source
' through.
Imports System.Diagnostics

<CLSCompliant(True)> _
Public Class ExcludeSourceFilterClass
    Inherits TraceFilter

    Private ExcludedSourceStringM As String

    Public Sub New(ByVal ExcludedSourceString_IN As String)
        ExcludedSourceStringM = ExcludedSourceString_IN
    End Sub

    Public Overrides Function ShouldTrace(ByVal cache As System.Diagnostics.TraceEventCache, _
                                          ByVal source As String, _
                                          ByVal eventType As System.Diagnostics.TraceEventType, _
                                          ByVal id As Integer, _
                                          ByVal formatOrMessage As String, _
                                          ByVal args() As Object, _
                                          ByVal data1 As Object, _
                                          ByVal data() As Object) As Boolean
        ' The incoming source is trimmed and upper-cased but the stored name is compared exactly
        ' as given, so a match needs the excluded name passed in upper case with no surrounding
        ' spaces; a Nothing source throws here.
        If source.Trim.ToUpper = ExcludedSourceStringM Then
            Return False
        Else
            Return True
        End If
    End Function
End Class
