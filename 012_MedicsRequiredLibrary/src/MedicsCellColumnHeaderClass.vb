Imports MedicsRequiredLibrary.RequiredGridControl

Public Class MedicsCellColumnHeaderClass
    Inherits MedicsCellbaseclass

    'Fill weight is used to calculate column width
    'If property is not set  system will use the number 10
    Private FillWeightIntegerPM As Integer = FILL_WEIGHT_DEFAULT 'set sets default at ten
    Private DataTypeEnumPM As MedicsDataTypeEnum = MedicsDataTypeEnum.SystemString

    Public Overrides ReadOnly Property CellType() As MedicsCellTypeEnum
        Get
            Return MedicsCellTypeEnum.ColumnHeader
        End Get
    End Property

    ''' <summary>
    ''' Negative values are ignored and the previous weight stays. Zero is accepted.
    ''' </summary>
    Public Property FillWeight() As Integer
        Get
            Return FillWeightIntegerPM
        End Get
        Set(ByVal Value As Integer)
            If Value >= 0 Then
                FillWeightIntegerPM = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Neither FillWeight nor DataType raises the format flag.
    ''' </summary>
    Public Property DataType() As MedicsDataTypeEnum
        Get
            Return DataTypeEnumPM
        End Get
        Set(ByVal value As MedicsDataTypeEnum)
            DataTypeEnumPM = value
        End Set
    End Property

    ''' <summary>
    ''' Column headers never count as unfilled, so they never read as Aqua.
    ''' </summary>
    Public Overrides Function RequiredNeeded() As Boolean
        Return False
    End Function

End Class
