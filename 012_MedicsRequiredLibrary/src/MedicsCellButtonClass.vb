' Button cell that reports a missing required value when Required is true and Text is empty, which
' makes the base BackColor read aqua.
Imports MedicsRequiredLibrary.RequiredGridControl

Public Class MedicsCellButtonClass
    Inherits MedicsCellbaseclass

    Public Overrides ReadOnly Property CellType() As MedicsCellTypeEnum
        Get
            Return MedicsCellTypeEnum.Button
        End Get
    End Property

    Public Overrides Function RequiredNeeded() As Boolean
        If Required = True _
                AndAlso Text = "" Then
            Return True
        Else
            Return False
        End If
    End Function
End Class
