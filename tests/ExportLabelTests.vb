' Needs a display: run under Xvfb.
Public Class ExportLabelTests

    <Fact>
    Public Sub EnabledPaintsItsColoursAndCursor()
        Using label As New ExportLabel()
            label.Enabled = True
            ' Colours are compared by ToArgb because Color equality also compares names, so
            ' FromArgb(255,255,255) would not equal Color.White.
            Assert.Equal(Color.FromArgb(0, 102, 204).ToArgb(), label.BackColor.ToArgb())
            Assert.Equal(Color.White.ToArgb(), label.ForeColor.ToArgb())
            Assert.Same(Cursors.Hand, label.Cursor)

            ' Turning on EnableUseGreen swaps the enabled blue for green without changing Enabled.
            label.EnableUseGreen = True
            Assert.True(label.Enabled)
            Assert.Equal(Color.FromArgb(0, 153, 0).ToArgb(), label.BackColor.ToArgb())

            ' The disabled grey and the arrow cursor take effect even with the green flag still
            ' set.
            label.Enabled = False
            Assert.Equal(Color.FromArgb(190, 190, 190).ToArgb(), label.BackColor.ToArgb())
            Assert.Equal(Color.FromArgb(150, 150, 150).ToArgb(), label.ForeColor.ToArgb())
            Assert.Same(Cursors.Arrow, label.Cursor)
        End Using
    End Sub

    <Fact>
    Public Sub ClickIsRaisedOnlyWhileEnabled()
        Using label As New ExportLabel()
            Dim clicks As Integer = 0
            AddHandler label.Click, Sub() clicks += 1
            ' OnClick is protected, so the test calls it through reflection to raise Click without
            ' a real mouse click.
            Dim onClick As MethodInfo = GetType(ExportLabel).GetMethod("OnClick", BindingFlags.Instance Or BindingFlags.NonPublic)

            label.Enabled = False
            ' While disabled the label drops the click, so the handler count stays 0.
            onClick.Invoke(label, {EventArgs.Empty})
            Assert.Equal(0, clicks)

            label.Enabled = True
            onClick.Invoke(label, {EventArgs.Empty})
            Assert.Equal(1, clicks)
        End Using
    End Sub

End Class
