' Hotspot cell that flags a missing value when Required is true and Text is empty, which turns its
' base BackColor aqua. Its Text override passes straight through to the base storage.
Imports MedicsRequiredLibrary.RequiredGridControl

Public Class MedicsCellHotspotClass
    Inherits MedicsCellbaseclass

    Public Overrides ReadOnly Property CellType() As MedicsCellTypeEnum
        Get
            Return MedicsCellTypeEnum.Hotspot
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
        If Required = True _
           AndAlso Text = "" Then
            Return True
        Else
            Return False
        End If
    End Function
End Class
