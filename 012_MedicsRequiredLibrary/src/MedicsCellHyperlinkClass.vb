' Hyperlink cell that reports a missing required value when Required is true and Text is empty, so
' its base BackColor then reads aqua.
Imports MedicsRequiredLibrary.RequiredGridControl

Public Class MedicsCellHyperlinkClass
    Inherits MedicsCellbaseclass

    Public Overrides ReadOnly Property CellType() As MedicsCellTypeEnum
        Get
            Return MedicsCellTypeEnum.Hyperlink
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
