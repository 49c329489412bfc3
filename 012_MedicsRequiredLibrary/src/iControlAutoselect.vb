' Declares a switch for whether a control selects its text when entered.
Option Compare Binary
Option Explicit On
Option Strict On

Public Interface iControlAutoselect
#Region "Properties"
    Property AutoselectEnabled() As Boolean
#End Region
End Interface
