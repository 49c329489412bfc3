' Keeps a custom color and a system color, plus a flag that picks between them. CurrentColor reads
' the flag on every call, so changing either color or the flag shows up on the next read.
Option Explicit On
Option Strict On

Imports System.Drawing

<System.CLSCompliant(True)> _
Public Class CustomColorClass

    Private CustomColorPM As Color
    Private SystemColorPM As Color
    Private UseCustomColorBooleanPM As Boolean

    Public Property CustomColor() As Color
        Get
            Return CustomColorPM
        End Get
        Set(ByVal Value As Color)
            CustomColorPM = Value
        End Set
    End Property 'CustomColor

    Public Property SystemColor() As Color
        Get
            Return SystemColorPM
        End Get
        Set(ByVal Value As Color)
            SystemColorPM = Value
        End Set
    End Property 'SystemColor

    Public Property UseCustomColor() As Boolean
        Get
            Return UseCustomColorBooleanPM
        End Get
        Set(ByVal Value As Boolean)
            UseCustomColorBooleanPM = Value
        End Set
    End Property 'UseCustomColor

    ''' <summary>
    ''' Nothing is cached here. With the flag False, the custom color is kept but ignored until the
    ''' flag is set again.
    ''' </summary>
    Public ReadOnly Property CurrentColor() As Color
        Get
            If UseCustomColor Then
                Return CustomColor
            Else
                Return SystemColor
            End If
        End Get
    End Property 'CurrentColor

    ''' <summary>
    ''' Both colors start as WindowText, so CurrentColor returns the same color whatever the flag
    ''' holds.
    ''' </summary>
    Public Sub New()

        'Set defaults
        CustomColor = SystemColors.WindowText
        SystemColor = SystemColors.WindowText
        UseCustomColor = False

    End Sub 'New

    ''' <summary>
    ''' Values are stored as given, without checks.
    ''' </summary>
    Public Sub New(ByVal CustomColor_IN As Color, ByVal SystemColor_IN As Color, ByVal UseCustomColorBoolean_IN As Boolean)

        CustomColor = CustomColor_IN
        SystemColor = SystemColor_IN
        UseCustomColor = UseCustomColorBoolean_IN

    End Sub 'New

End Class
