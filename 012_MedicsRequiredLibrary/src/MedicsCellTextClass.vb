''' <summary>
''' A text cell whose required check reports a gap only when the cell is marked required and its
''' text is empty.
''' </summary>
Public Class MedicsCellTextClass
    Inherits MedicsRequiredLibrary.MedicsCellbaseclass

    Public Overrides ReadOnly Property CellType() As MedicsRequiredLibrary.RequiredGridControl.MedicsCellTypeEnum
        Get
            Return MedicsRequiredLibrary.RequiredGridControl.MedicsCellTypeEnum.Text
        End Get
    End Property

    Public Overrides Function RequiredNeeded() As Boolean
        If Not Required OrElse Text <> "" Then Return False
        Return True
    End Function
End Class
