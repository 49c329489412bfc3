''' <summary>
''' A row header cell that never reports a missing required value and keeps a trimmed upper-case
''' copy of its row key, recalculated whenever the key is set.
''' </summary>
Public Class MedicsCellRowHeaderClass
    Inherits MedicsRequiredLibrary.MedicsCellbaseclass

    Private RowKeyStringPM As String = ""
    Private RowKeyUpperStringPM As String = ""

    Public Overridable Property RowKey() As String
        Get
            Return RowKeyStringPM
        End Get
        Set(ByVal RowKeyString_IN As String)
            RowKeyStringPM = RowKeyString_IN
            ' For example, " ab " is kept as is in RowKey, while RowKeyUpper returns "AB".
            RowKeyUpperStringPM = RowKeyStringPM.Trim.ToUpper
        End Set
    End Property

    Public Overridable ReadOnly Property RowKeyUpper() As String
        Get
            Return RowKeyUpperStringPM
        End Get
    End Property

    Public Overrides ReadOnly Property CellType() As MedicsRequiredLibrary.RequiredGridControl.MedicsCellTypeEnum
        Get
            Return MedicsRequiredLibrary.RequiredGridControl.MedicsCellTypeEnum.RowHeader
        End Get
    End Property

    Public Overrides Function RequiredNeeded() As Boolean
        Return False
    End Function
End Class
