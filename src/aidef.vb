''' <summary>
''' Fills the form with a rich text box and loads into it a help text file chosen by the shared
''' langue value.
''' </summary>
Public Class aidef

    Private Sub aidef_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        RichTextBox1.Top = 0
        RichTextBox1.Height = Me.Height
        RichTextBox1.Width = Me.Width
        RichTextBox1.Left = 5
        ' Only langue values 1 to 4 load a file; any other value leaves the box empty.
        If langue = 1 Then
            RichTextBox1.LoadFile("aideall.txt", RichTextBoxStreamType.PlainText)
        ElseIf langue = 2 Then
            RichTextBox1.LoadFile("aidea.txt", RichTextBoxStreamType.PlainText)
        ElseIf langue = 3 Then
            RichTextBox1.LoadFile("aidef.txt", RichTextBoxStreamType.PlainText)
        ElseIf langue = 4 Then
            RichTextBox1.LoadFile("aidei.txt", RichTextBoxStreamType.PlainText)
        End If
    End Sub

    Private Sub TextBox1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub
End Class
