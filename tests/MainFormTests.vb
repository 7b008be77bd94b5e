''' <summary>
''' Tests MainForm with xUnit: the start-up window, the Exit Reader menu item, and how ProcessLine
''' writes a log line with a description into the tbxLogContent box. Most tests build a fresh form
''' through Show, hand ProcessLine a timestamped sent or received line plus the frame text after it,
''' and check the result with AssertShown. The expected text is the line, a space, the description
''' and a newline. The first character must be black and the first character of the description must
''' be in the rule's colour. Each test makes its own form, so no state carries between tests.
''' </summary>
Public Class MainFormTests

    ''' <summary>
    ''' The timestamp only shifts where the "data sent" or "data received" marker sits in the line.
    ''' </summary>
    Private Const Sent As String = "10:00:01 data sent"
    Private Const Received As String = "10:00:02 data received"

    ' Feeds one line and the line after it, as the Open File loop does, and returns the log box.
    Private Shared Function Show(ByVal line As String, ByVal nextline As String) As RichTextBox
        Dim form As New MainForm
        form.ProcessLine(line, nextline)
        Return CType(form.Controls("tbxLogContent"), RichTextBox)
    End Function

    Private Shared Function ColorAt(ByVal box As RichTextBox, ByVal index As Integer) As Color
        ' Selecting a single character makes SelectionColor report that character's colour alone.
        box.Select(index, 1)
        Return box.SelectionColor
    End Function

    Private Shared Sub AssertShown(ByVal box As RichTextBox, ByVal line As String, ByVal description As String, ByVal color As Color)
        ' For Sent, which is 18 characters long, index 18 is the space and index 19 is the first
        ' character of the description.
        Assert.Equal(line & " " & description & Environment.NewLine, box.Text)
        ' Colours are compared through ToArgb, because Color equality also compares how the colour
        ' was named.
        Assert.Equal(Color.Black.ToArgb(), ColorAt(box, 0).ToArgb())
        Assert.Equal(color.ToArgb(), ColorAt(box, line.Length + 1).ToArgb())
    End Sub

    <Fact>
    Public Sub StartShowsTitleMenuAndEmptyDisabledBox()
        Using form As New MainForm
            form.Show()
            Assert.Equal("mibeNix v1.02", form.Text)
            Dim box = form.Controls("tbxLogContent")
            Assert.Equal("", box.Text)
            Assert.False(box.Enabled)
            Dim file = CType(form.MainMenuStrip.Items(0), ToolStripMenuItem)
            Assert.Equal({"Open File", "Save File", "Exit Reader"},
                         file.DropDownItems.Cast(Of ToolStripItem).Select(Function(i) i.Text).ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub ExitReaderClosesTheWindow()
        Dim form As New MainForm
        form.Show()
        Dim file = CType(form.MainMenuStrip.Items(0), ToolStripMenuItem)
        ' The item is found by its control name, not by its visible text.
        file.DropDownItems("CloseToolStripMenuItem").PerformClick()
        Assert.True(form.IsDisposed)
    End Sub

    <Fact>
    Public Sub CommandIsBlackToTheMarkerThenBlueWithItsDescription()
        Dim box = Show(Sent, "<2><35><10><1><28>cliente<3>")
        AssertShown(box, Sent, "CF Open", Color.Blue)
        ' "data sent" starts at index 9, so the blue begins at the marker and not at the
        ' description.
        Assert.Equal(Color.Blue.ToArgb(), ColorAt(box, Sent.IndexOf("data sent")).ToArgb())
    End Sub

    <Fact>
    Public Sub ReplyIsGreenWithItsDescription()
        Dim box = Show(Received, "<2><128><3><28>0085<28><0><0><28><0><0><28><3>")
        AssertShown(box, Received, "Comando OK - Resultado exitoso", Color.Green)
        Assert.Equal(Color.Green.ToArgb(), ColorAt(box, Received.IndexOf("data received")).ToArgb())
    End Sub

    <Theory>
    <InlineData("<2><35><27><10><1><28><3>", "CF Open", "Blue")>
    <InlineData("<2><35><99><1><28><3>", "Comando desconocido", "Red")>
    <InlineData(Nothing, "Posible error en envio", "Red")>
    <InlineData("<35><10><1><28><3>", "Posible error en envio", "Red")>
    <InlineData("<2><35><10><1><3>", "Error interpretando comando", "Orange")>
    Public Sub CommandRules(ByVal nextline As String, ByVal description As String, ByVal colorName As String)
        ' Color.FromName maps the attribute's text to a known colour, and AssertShown compares it
        ' by ARGB.
        AssertShown(Show(Sent, nextline), Sent, description, Color.FromName(colorName))
    End Sub

    <Theory>
    <InlineData("<2><128><3>0085", "Respuesta intermedia", "Green")>
    <InlineData("<2><128><3><28>0085<28><1><0><28><27><3><4><28>", "Error en comando - Impresora sin papel", "Red")>
    <InlineData("<2><128><3><28>0085<28><1><0><28><3><27><4><28>", "Error en comando - Impresora sin papel", "Red")>
    <InlineData("<2><128><3><28>0085<28><1><0><28><0><0><28>", "Inconsistencia: Error en comando - Resultado exitoso", "Orange")>
    <InlineData("<2><128><3><28>0085<28><0><0><28><7><77><28>", "Comando OK - Error desconocido", "Green")>
    <InlineData("<2><128><3><28>0085<28><0><0>", "Error interpretando respuesta", "Orange")>
    <InlineData("", "Posible error en recepcion", "Red")>
    <InlineData("<128><3><28>0085<28><0><0><28><0><0><28>", "Posible error en recepcion", "Red")>
    Public Sub ReplyRules(ByVal nextline As String, ByVal description As String, ByVal colorName As String)
        AssertShown(Show(Received, nextline), Received, description, Color.FromName(colorName))
    End Sub

    <Fact>
    Public Sub LineWithBothMarkersIsACommand()
        Const line As String = "data received data sent"
        ' When both markers are present, the command rule wins.
        AssertShown(Show(line, "<2><35><10><1><28><3>"), line, "CF Open", Color.Blue)
    End Sub

    <Fact>
    Public Sub LineWithoutMarkerStaysBlackAndEndsTheLine()
        ' With no marker, no description is added, so the box holds only the line and a newline.
        Dim box = Show("<2><35><10><1><28><3>", Nothing)
        Assert.Equal("<2><35><10><1><28><3>" & Environment.NewLine, box.Text)
        Assert.Equal(Color.Black.ToArgb(), ColorAt(box, 0).ToArgb())
    End Sub

End Class
