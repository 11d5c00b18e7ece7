Public Class GuidDialog

    ''' <summary>
    ''' Both strings are shown exactly as passed, in read-only boxes.
    ''' </summary>
    Public Sub New(ByVal Base64Guid As String, ByVal RegistryGuid As String)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        TextBox1.Text = Base64Guid
        TextBox2.Text = RegistryGuid
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub
End Class
