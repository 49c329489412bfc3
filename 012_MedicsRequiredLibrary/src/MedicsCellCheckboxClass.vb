' Checkbox cell whose Checked state lives in the base Text, written by BooleanToString in
' ZeroOneNA form and read back by StringToBoolean. It never reports a missing required value, so
' BackColor keeps its set color.
Imports MedicsCommonLibrary.CommonCodeClass
Imports MedicsRequiredLibrary.RequiredGridControl

Public Class MedicsCellCheckboxClass
    Inherits MedicsCellbaseclass

    Public Overrides ReadOnly Property CellType() As MedicsCellTypeEnum
        Get
            Return MedicsCellTypeEnum.Checkbox
        End Get
    End Property

    Public Overrides Function RequiredNeeded() As Boolean
        Return False
    End Function

    Public Property Checked() As Boolean
        Get
            Return StringToBoolean(Text)
        End Get
        Set(ByVal value As Boolean)
            Text = BooleanToString(value, BooleanOutputFormatEnum.ZeroOneNA)
        End Set
    End Property

End Class
