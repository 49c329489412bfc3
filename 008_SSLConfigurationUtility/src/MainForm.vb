''' <summary>
''' Edits a connection configuration held in a .conf file: on load it fills a file name box, a
''' server address box and two port number boxes through MainCode.ConfigurationGet, and Save writes
''' the same four values back through MainCode.ConfigurationSave. The browse button only changes the
''' file name box. Save runs form validation and then the required-field checks before writing, and
''' the form closes only after a successful save.
''' </summary>
Public Class MainForm
   Private Sub ExitButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ExitButton.Click
      Close()
   End Sub

   Private Sub ConfigurationFileNameBrowseButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ConfigurationFileNameBrowseButton.Click
      Dim dlgOpenFile As New OpenFileDialog

      With dlgOpenFile
         .CheckFileExists = True
         .CheckPathExists = True
         .DefaultExt = ".conf"
         ' Opens the dialog on the path already typed, so browsing starts from the current choice.
         .FileName = ConfigurationFileNameTextbox.Text
         .Filter = "Config Files (*.conf)|*.conf|All Files (*.*)|*.*"
         .FilterIndex = 1
         .Multiselect = False
         .ShowHelp = False
         .Title = "Configuration Files"

         If .ShowDialog() = DialogResult.OK Then
            ' The box changes only on OK, so Cancel leaves the existing path untouched.
            ConfigurationFileNameTextbox.Text = .FileName
         End If

      End With
      dlgOpenFile.Dispose()

   End Sub

   Private Sub SaveButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles SaveButton.Click
      If Not Validate() Then
         Exit Sub
      End If

      Dim ctl As Control
      ' Only the form's direct child controls are checked; controls nested in containers are not
      ' reached by this loop.
      For Each ctl In Controls
         If TypeOf ctl Is MedicsRequiredLibrary.iControlRequired Then
            Dim iRCTL As MedicsRequiredLibrary.iControlRequired = CType(ctl, MedicsRequiredLibrary.iControlRequired)
            ' The first required control that is not filled in stops the save, and focus moves to
            ' it so the user can correct it.
            If Not (iRCTL.RequiredEntered) Then
               MessageBox.Show("Invalid " & iRCTL.RequiredDisplayName)
               ctl.Focus()
               Exit Sub
            End If
         End If
      Next

      MainCode.ConfigurationSave(ConfigurationFileNameTextbox.Text, _
                                 ServerAddressTextbox.Text, _
                                 ServerPortNumberbox.Value, _
                                 LocalPortNumberbox.Value)
      ' Closing follows the save, so a later Exit discards nothing already written.
      Close()
   End Sub

   Private Sub MainForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
      ' Set default values
      Dim myLocalPort As Integer = 0
      Dim myServerPort As Integer = 0

      MainCode.ConfigurationGet(ConfigurationFileNameTextbox.Text, _
                                ServerAddressTextbox.Text, _
                                ServerPortNumberbox.Value, _
                                LocalPortNumberbox.Value)
   End Sub

   Public Sub New()

      ' This call is required by the Windows Form Designer.
      InitializeComponent()

      ' Add any initialization after the InitializeComponent() call.

   End Sub


End Class
