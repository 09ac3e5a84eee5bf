Imports System.Drawing
Imports System.Windows.Forms

Namespace Windows.Forms

    ''' <summary>
    ''' MessageBox with large text and large buttons for a touch screen at the station.
    ''' </summary>
    Public NotInheritable Class BigMessageBox

        ''' <summary>
        ''' The private constructor leaves the shared Show as the only way to use the class.
        ''' </summary>
        Private Sub New()
        End Sub

        ''' <summary>Shows the message modally and returns the button chosen (Cancel when the box is closed).</summary>
        ''' <param name="Options">Taken as MessageBox.Show takes it; its options concern the Windows desktop.</param>
        Public Shared Function Show(ByVal Text As String, Optional ByVal Caption As String = "",
                                    Optional ByVal Buttons As MessageBoxButtons = MessageBoxButtons.OK,
                                    Optional ByVal Icon As MessageBoxIcon = MessageBoxIcon.None,
                                    Optional ByVal DefaultButton As MessageBoxDefaultButton = MessageBoxDefaultButton.Button1,
                                    Optional ByVal Options As MessageBoxOptions = 0) As DialogResult
            ' The results of the buttons in left-to-right order; MessageBoxButtons.OK and any
            ' value not listed get a single OK button.
            Dim results As DialogResult()
            Select Case Buttons
                Case MessageBoxButtons.OKCancel : results = {DialogResult.OK, DialogResult.Cancel}
                Case MessageBoxButtons.AbortRetryIgnore : results = {DialogResult.Abort, DialogResult.Retry, DialogResult.Ignore}
                Case MessageBoxButtons.YesNoCancel : results = {DialogResult.Yes, DialogResult.No, DialogResult.Cancel}
                Case MessageBoxButtons.YesNo : results = {DialogResult.Yes, DialogResult.No}
                Case MessageBoxButtons.RetryCancel : results = {DialogResult.Retry, DialogResult.Cancel}
                Case Else : results = {DialogResult.OK}
            End Select
            ' For any other icon value img stays Nothing, so no picture is added and the text
            ' starts at the left margin.
            Dim img As Icon = Nothing
            Select Case Icon
                Case MessageBoxIcon.Error : img = SystemIcons.Error
                Case MessageBoxIcon.Question : img = SystemIcons.Question
                Case MessageBoxIcon.Exclamation : img = SystemIcons.Exclamation
                Case MessageBoxIcon.Information : img = SystemIcons.Information
            End Select

            Using f As New Form With {.Text = Caption, .FormBorderStyle = FormBorderStyle.FixedDialog, .MinimizeBox = False,
                                      .MaximizeBox = False, .ShowInTaskbar = False, .TopMost = True,
                                      .StartPosition = FormStartPosition.CenterScreen, .Font = New Font(SystemFonts.MessageBoxFont.FontFamily, 16)}
                ' Text wraps at 60 % of the primary screen's working width; with height 0 and
                ' WordBreak, MeasureText returns the wrapped height, so the label is sized to its
                ' text.
                Dim maxText As Integer = CInt(Screen.PrimaryScreen.WorkingArea.Width * 0.6)
                Dim textSize As Size = TextRenderer.MeasureText(Text, f.Font, New Size(maxText, 0), TextFormatFlags.WordBreak)
                ' With an icon, the text starts right of the 48-pixel picture and a 16-pixel gap:
                ' 24 + 48 + 16 = 88.
                Dim left As Integer = If(img Is Nothing, 24, 24 + 48 + 16)
                If img IsNot Nothing Then f.Controls.Add(New PictureBox With {.Image = img.ToBitmap(), .SizeMode = PictureBoxSizeMode.Zoom, .Bounds = New Rectangle(24, 24, 48, 48)})
                f.Controls.Add(New Label With {.Text = Text, .Bounds = New Rectangle(New Point(left, 24), textSize)})

                Const BW As Integer = 160, BH As Integer = 56, Gap As Integer = 16
                ' The client width is the wider of the text row and the button row, plus a
                ' 24-pixel right margin; e.g. YesNoCancel, no icon, text 300 wide: max(24 + 300, 3
                ' × 176 − 16 = 512) + 24 = 536.
                Dim width As Integer = Math.Max(left + textSize.Width, results.Length * (BW + Gap) - Gap) + 24
                ' The button row starts 24 pixels below the taller of the text and the icon.
                Dim top As Integer = 24 + Math.Max(textSize.Height, If(img Is Nothing, 0, 48)) + 24
                f.ClientSize = New Size(width, top + BH + 24)
                For i As Integer = 0 To results.Length - 1
                    ' The buttons are right-aligned: the last one (i = n − 1) is placed at width −
                    ' 184 and ends 24 pixels before the right edge, and each earlier one sits 176
                    ' pixels further left.
                    Dim b As New Button With {.Text = results(i).ToString(), .DialogResult = results(i),
                                              .Bounds = New Rectangle(width - (results.Length - i) * (BW + Gap) + Gap - 24, top, BW, BH)}
                    f.Controls.Add(b)
                    ' The DefaultButton values step by &H100 (Button1 = 0, Button2 = &H100,
                    ' Button3 = &H200), so the division gives a button index; it is clamped to the
                    ' last button, so Button3 on a two-button box picks the second. That button
                    ' gets the focus and is pressed by Enter.
                    If i = Math.Min(CInt(DefaultButton) \ &H100, results.Length - 1) Then f.AcceptButton = b : f.ActiveControl = b
                    ' Escape presses the Cancel button, or the lone OK button on a one-button box;
                    ' YesNo and AbortRetryIgnore get no CancelButton.
                    If results(i) = DialogResult.Cancel OrElse results.Length = 1 Then f.CancelButton = b
                Next
                ' Blocks until a button closes the dialog; the Using then disposes the form and
                ' its controls.
                Return f.ShowDialog()
            End Using
        End Function

    End Class

End Namespace
