''' <summary>
''' Shows the logger's errors and warnings in a two-tab dialog. The constructor puts the error count
''' in the first tab's title and the warning count in the second, then fills the first control of
''' each tab, used as a RichTextBox, with that tab's messages.
''' </summary>
Public Class ErrorsAndWarningsDialog

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        Dim ErrC As Integer = Logger.Errors().Count()
        Dim WarnC As Integer = Logger.Warnings().Count()
        Dim errTab As TabPage = EWTabControl.TabPages(0)
        Dim warnTab As TabPage = EWTabControl.TabPages(1)

        errTab.Text = "Errors (" + ErrC.ToString() + ")"
        warnTab.Text = "Warnings (" + WarnC.ToString() + ")"

        Dim errEnum As System.Collections.Specialized.StringEnumerator = Logger.Errors().GetEnumerator()
        Dim warnEnum As System.Collections.Specialized.StringEnumerator = Logger.Warnings().GetEnumerator()
        Dim errText As RichTextBox = errTab.Controls(0)
        Dim warnText As RichTextBox = warnTab.Controls(0)

        ' Each text starts with one line break, and each message adds "@ ", the message and two
        ' line breaks. So errors "a" and "b" give a line break, "@ a", a blank line, "@ b" and a
        ' blank line; with no messages the box holds only the first line break.
        Dim errMessages As String = vbCrLf
        Dim warnMessages As String = vbCrLf
        While errEnum.MoveNext()
            errMessages = errMessages + "@ " + errEnum.Current + vbCrLf + vbCrLf
        End While
        errText.Text = errMessages
        While warnEnum.MoveNext()
            warnMessages = warnMessages + "@ " + warnEnum.Current + vbCrLf + vbCrLf
        End While
        warnText.Text = warnMessages

    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub ErrorsAndWarningsDialog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub
End Class
