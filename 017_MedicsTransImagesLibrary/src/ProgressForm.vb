''' <summary>
''' A progress window whose caption is fixed at construction and applied when the form loads, with
''' trace messages before and after. The parameterless constructor runs the designer setup, and the
''' titled overload chains to it before storing the title, which otherwise stays "Progress".
''' ProgressPercent clamps values into the bar's Minimum–Maximum range, so 150 on a 0–100 bar shows
''' 100, then repaints immediately.
''' </summary>
Public Class ProgressForm

    Private ProgressTitleStringM As String = "Progress"

#Region "Constructors"

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Public Sub New(ByVal ProgressTitleString_IN As String)
        Me.New()
        Me.ProgressTitleStringM = ProgressTitleString_IN
    End Sub

#End Region

#Region "Methods"

    Public Property ProgressPercent() As Integer
        Get
            Return Me.DisplayProgressbar.Value
        End Get
        Set(ByVal value As Integer)
            Select Case value
                Case Is < Me.DisplayProgressbar.Minimum
                    Me.DisplayProgressbar.Value = Me.DisplayProgressbar.Minimum
                Case Is > Me.DisplayProgressbar.Maximum
                    Me.DisplayProgressbar.Value = Me.DisplayProgressbar.Maximum
                Case Else
                    Me.DisplayProgressbar.Value = value
            End Select
            Me.DisplayProgressbar.Refresh()
        End Set
    End Property

    Private Sub ProgressForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        TraceSourceF.TraceEvent(TraceEventType.Information, 0, "Starting")
        Me.Text = Me.ProgressTitleStringM
        TraceSourceF.TraceEvent(TraceEventType.Verbose, 0, "Finished")
    End Sub

#End Region
End Class
