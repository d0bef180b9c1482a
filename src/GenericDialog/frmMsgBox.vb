Namespace GenericDialog
Public Class frmMsgBox

    Public Message As String = ""
    ''' <summary>
    ''' Buttons run left to right from 1 to 3. A button whose caption is empty is hidden.
    ''' </summary>
    Public Button1Caption As String = ""
    Public Button2Caption As String = ""
    Public Button3Caption As String = ""
    ''' <summary>
    ''' 0 information, 1 warning, 2 error, 3 question.
    ''' </summary>
    Public ImageNumber As Integer = 0
    ''' <summary>
    ''' Shows the message in a scrollable text box instead of a label, for long messages.
    ''' </summary>
    Public UseTextBox As Boolean = False
    ''' <summary>
    ''' The caption of the clicked button. Cancelled is True when the box closed without a click.
    ''' </summary>
    Public Result As String = ""
    Public Cancelled As Boolean = False

    Private Sub frmMsgBox_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim icons() As Icon = {SystemIcons.Information, SystemIcons.Warning, SystemIcons.Error, SystemIcons.Question}
        If ImageNumber >= 0 And ImageNumber < icons.Length Then
            PictureBox1.Image = icons(ImageNumber).ToBitmap()
        End If

        ' The message area's height sets the form's height, so the buttons sit below it.
        Dim bottom As Integer
        If UseTextBox Then
            TextBox1.Text = Message.Replace(vbCrLf, vbLf).Replace(vbLf, vbCrLf)
            TextBox1.Visible = True
            Label1.Visible = False
            ' Focus on the first button, so the text box does not start with all its text selected.
            ActiveControl = Button1
            bottom = TextBox1.Bottom
        Else
            Label1.Text = Message
            Label1.Size = TextRenderer.MeasureText(Message, Label1.Font, Label1.MaximumSize, TextFormatFlags.WordBreak) + New Size(0, 8)
            bottom = Math.Max(Label1.Bottom, PictureBox1.Bottom)
        End If

        Dim x As Integer = ClientSize.Width - 12
        For Each b As Button In New Button() {Button3, Button2, Button1}
            b.Text = CStr(Choose(CInt(b.Name.Substring(6)), Button1Caption, Button2Caption, Button3Caption))
            b.Visible = (b.Text <> "")
            If b.Visible Then
                x -= b.Width
                b.Location = New Point(x, bottom + 16)
                x -= 8
            End If
        Next
        ClientSize = New Size(ClientSize.Width, bottom + 16 + Button1.Height + 12)
    End Sub

    Private Sub Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click, Button2.Click, Button3.Click
        Result = CType(sender, Button).Text
        Close()
    End Sub

    Private Sub frmMsgBox_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If Result = "" Then
            Cancelled = True
        End If
    End Sub

End Class
End Namespace
