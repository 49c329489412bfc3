' Contract for required-entry controls: highlight color, display name, required switch, and a
' check whether a value was entered.
Option Compare Binary
Option Explicit On
Option Strict On

Public Interface iControlRequired
#Region "Properties"
    Property RequiredBackcolor() As System.Drawing.Color
    Property RequiredDisplayName() As String
    Property RequiredEnabled() As Boolean
#End Region

#Region "Functions"
    Function RequiredEntered() As Boolean
#End Region
End Interface
