' Grid header cell that only fixes its CellType and never flags a required value, so its BackColor
' is never forced to aqua.
Imports MedicsRequiredLibrary.RequiredGridControl

Public Class MedicsCellGridHeaderClass
    Inherits MedicsCellbaseclass

    Public Overrides ReadOnly Property CellType() As MedicsCellTypeEnum
        Get
            Return MedicsCellTypeEnum.GridHeader
        End Get
    End Property

    Public Overrides Function RequiredNeeded() As Boolean
        Return False
    End Function
End Class
