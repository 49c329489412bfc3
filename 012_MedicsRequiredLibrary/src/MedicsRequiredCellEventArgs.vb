''' <summary>
''' Event data carrying the row and column of one grid cell, fixed at construction and read-only
''' afterwards; the parameterless constructor leaves both at zero.
''' </summary>
Public Class MedicsRequiredCellEventArgs
    Inherits System.EventArgs

    Private RowIntegerPM As Integer = 0
    Private ColIntegerPM As Integer = 0

    Public Sub New()
    End Sub

    Public Sub New(ByVal RowInteger_IN As Integer, ByVal ColInteger_IN As Integer)
        RowIntegerPM = RowInteger_IN
        ColIntegerPM = ColInteger_IN
    End Sub

    Public ReadOnly Property Row() As Integer
        Get
            Return RowIntegerPM
        End Get
    End Property

    Public ReadOnly Property Col() As Integer
        Get
            Return ColIntegerPM
        End Get
    End Property

End Class
