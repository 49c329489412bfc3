' Carries one file name as event data; the constructor sets it once and FileName exposes it
' read-only.
Option Strict On
Imports System

<CLSCompliant(True)> Public Class ImageLoadEventArgs
    Inherits EventArgs

    Private FileNameStringPM As String = ""

    Public Sub New(ByVal FileNameString_IN As String)
        Me.FileNameStringPM = FileNameString_IN
    End Sub

    Public ReadOnly Property FileName() As String
        Get
            Return Me.FileNameStringPM
        End Get
    End Property

End Class
