' Image cell whose Text override only forwards to the base storage. RequiredNeeded always returns
' False, so setting Required never changes its BackColor to aqua.
Imports MedicsRequiredLibrary.RequiredGridControl

Public Class MedicsCellImageClass
    Inherits MedicsCellbaseclass


    Public Overrides ReadOnly Property CellType() As MedicsCellTypeEnum
        Get
            Return MedicsCellTypeEnum.Image
        End Get
    End Property

    Public Overrides Property Text() As String
        Get
            Return MyBase.Text
        End Get
        Set(ByVal Value As String)
            MyBase.Text = Value
        End Set
    End Property

    Public Overrides Function RequiredNeeded() As Boolean
        Return False
    End Function
End Class
