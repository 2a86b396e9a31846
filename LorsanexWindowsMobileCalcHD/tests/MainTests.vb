Imports System.Drawing
Imports System.IO
Imports System.Reflection
Imports System.Xml

''' <summary>
''' Opens the real Main form beside its settings file, presses its own keys and drives its panels.
''' </summary>
Public Class MainTests
    Implements IDisposable

    ''' <summary>
    ''' Both settings files are looked for in the folder of the assembly that holds Main, so the
    ''' tests read and write the same files the form uses.
    ''' </summary>
    Private ReadOnly Folder As String = Path.GetDirectoryName(GetType(Main).Assembly.Location)
    Private ReadOnly ConfigPath As String = Path.Combine(Folder, "CalcConfig.xml")
    Private Form As Main

    ''' <summary>
    ''' xUnit builds a new instance for each test, so this runs before every test and each one
    ''' starts with no settings and no layout file; File.Delete does not throw when a file is
    ''' missing.
    ''' </summary>
    Public Sub New()
        File.Delete(ConfigPath)
        File.Delete(Path.Combine(Folder, "CalcUI.xml"))
    End Sub

    ''' <summary>
    ''' CalcUI.xml is removed here as well, so a layout written by one test never reaches the next;
    ''' CalcConfig.xml is left for the next constructor to delete.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If Form IsNot Nothing Then Form.Dispose()
        File.Delete(Path.Combine(Folder, "CalcUI.xml"))
    End Sub

    ''' <summary>
    ''' Writes the default settings, changes those given as name and value pairs, and opens the form.
    ''' </summary>
    Private Sub Open(ParamArray settings As String())
        ' The constructor has deleted the file, so this relies on Config.Load writing the defaults
        ' to ConfigPath; otherwise xml.Load below would fail.
        Config.Load()
        Dim xml As New XmlDocument
        xml.Load(ConfigPath)
        ' Settings come in name and value pairs, so an odd count runs past the array; Item returns
        ' Nothing for a misspelled element name, and setting InnerText then throws.
        For i = 0 To settings.Length - 1 Step 2
            xml.DocumentElement.Item(settings(i)).InnerText = settings(i + 1)
        Next
        xml.Save(ConfigPath)
        ' The form is created only after the edited file is saved, so it reads the changed values.
        Form = New Main
        Form.Show()
    End Sub

    Private Sub Press(ParamArray keys As String())
        For Each key In keys
            ' The first key whose text matches is clicked; First throws when no key has that text,
            ' so a wrong key name fails the test rather than being skipped.
            Tools.Toolscollection.First(Function(b) b.Text = key).Click()
        Next
    End Sub

    Private Sub Mouse(control As Control, name As String, x As Integer, y As Integer)
        ' The mouse handlers are protected, so reflection calls OnMouseDown, OnMouseMove or
        ' OnMouseUp with a single left-button press at the given point; Invoke dispatches
        ' virtually, so an override in the control's own class runs.
        GetType(Control).GetMethod("OnMouse" & name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(control, {New MouseEventArgs(MouseButtons.Left, 1, x, y, 0)})
    End Sub

    Private Function Field(name As String) As Object
        ' This reads a private instance field of the open form; an unknown name makes GetField
        ' return Nothing and the call throw.
        Return GetType(Main).GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Form)
    End Function

    ''' <summary>
    ''' Drags the key sheet from one height to another, or taps it where both are the same, and
    ''' waits for its slide to end.
    ''' </summary>
    Private Sub Slide(x As Integer, fromY As Integer, toY As Integer)
        ' One move between down and up makes the drag distance toY minus fromY, so equal heights
        ' give a tap.
        Mouse(Form.ToolsPanel, "Down", x, fromY)
        Mouse(Form.ToolsPanel, "Move", x, toY)
        Mouse(Form.ToolsPanel, "Up", x, toY)
        ' _MoveStop is polled every 20 ms, and the wait gives up after 10 seconds so a slide that
        ' never ends cannot hang the run.
        Dim until = DateTime.Now.AddSeconds(10)
        While Not CBool(Field("_MoveStop")) AndAlso DateTime.Now < until
            Threading.Thread.Sleep(20)
        End While
    End Sub

    <Fact>
    Public Sub FirstStartWritesTheDefaultSettingsWhichAreThenRead()
        Form = New Main
        Form.Show()
        Dim xml As New XmlDocument
        xml.Load(ConfigPath)
        ' The first seven elements must be in this order with these values, so reordering the
        ' defaults breaks this check.
        Assert.Equal("1 1 4 64 16 0 Tahoma", String.Join(" ", xml.DocumentElement.ChildNodes.Cast(Of XmlNode).Take(7).Select(Function(n) n.InnerText)))
        ' The form that wrote the defaults is closed before Open rewrites the file and opens a new
        ' one.
        Form.Dispose()
        Open("MaxDecimal", "2", "SlidePixels", "100", "SlideDelay", "5", "SpecialPercent", "1", "AutoSlide", "0", "DefaultUp", "0",
             "FontName", "DejaVu Sans", "BackColor", "1 2 3", "FontColor", "4 5 6", "NumButton", "7 8 9", "FuncButton", "10 11 12", "EquButton", "13 14 15", "ButtonDown", "16 17 18")
        ' Flags are written as 1 or 0 and read as True or False, and colours as three numbers
        ' separated by spaces.
        Assert.Equal({2, 100, 5}, {Config.MaxDecimal, Config.SlidePixels, Config.SlideDelay})
        Assert.Equal({True, False, False}, {Config.SpecialPercent, Config.AutoSlide, Config.DefaultUp})
        Assert.Equal("DejaVu Sans", Config.FontName)
        Assert.Equal({Color.FromArgb(1, 2, 3), Color.FromArgb(4, 5, 6), Color.FromArgb(16, 17, 18)}, {Form.ToolsPanel.BackColor, Config.FontColor, Config.ButtonDown})
        ' NumButton reaches the digit keys, FuncButton the function keys and EquButton the equals
        ' key.
        Assert.Equal({Color.FromArgb(7, 8, 9), Color.FromArgb(10, 11, 12), Color.FromArgb(13, 14, 15)}, {Tools._7.Color, Tools.Sin.Color, Tools.equ.Color})
    End Sub

    <Fact>
    Public Sub TypingANumberShowsItInTheResultPanel()
        Open()
        ' Leading zeros collapse, so 0 0 shows a single 0.
        Press("0", "0")
        Assert.Equal("0", Form.Result)
        ' The second point is ignored and ± negates the entry, giving -0.5.
        Press(".", "5", ".", "±")
        Assert.Equal("-0.5", Form.Result)
        Press("CE", ".")
        Assert.Equal("0.", Form.Result)
        Press("CE", "0", "7")
        Assert.Equal("7", Form.Result)
        ' After a closing bracket, the digit and ± leave the result empty and the formula at (2).
        Press("CE", "(", "2", ")", "3", "±")
        Assert.Equal("", Form.Result)
        Assert.Equal("(2)", Form.Formula)
        ' + moves -12 into the formula; the first ← brings it back and the second removes the 2,
        ' leaving -1.
        Press("CE", "1", "2", "±", "+", "←", "←")
        Assert.Equal("-1", Form.Result)
    End Sub

    <Fact>
    Public Sub ACommaCultureTakesOneSeparatorAndRoundsAsAPointOne()
        Dim culture = Threading.Thread.CurrentThread.CurrentCulture
        ' de-DE uses a comma as the decimal separator; the Finally restores the thread's culture
        ' so later tests keep theirs.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Try
            Open()
            ' The second comma is ignored, and = rounds 0,00125 up to 0,0013.
            Press("0", ",", "0", ",", "0", "1", "2", "5")
            Assert.Equal("0,00125", Form.Result)
            Press("=")
            Assert.Equal("=0,0013", Form.Result)
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub

    <Fact>
    Public Sub OperatorsEqualsAndWhatFollowsAnAnswer()
        Open()
        ' × replaces the + before it, and ^ binds before ×, so 2×9 gives 18.
        Press("2", "+", "×", "3", "x^y", "2", "=")
        Assert.Equal("2×3^2", Form.Formula)
        Assert.Equal("=18", Form.Result)
        ' An operator after an answer continues from it (18-8), while a digit after an answer
        ' starts a new formula.
        Press("-", "8", "=")
        Assert.Equal("18-8", Form.Formula)
        Assert.Equal("=10", Form.Result)
        Press("2", "÷", "3", "=")
        Assert.Equal("2÷3", Form.Formula)
        Assert.Equal("=0.6667", Form.Result)
        ' The expected 2, rather than 2.0001 or -2, shows that continuing uses the unrounded 2/3
        ' and that ± does not change its sign.
        Press("±", "×", "3", "=")
        Assert.Equal("=2", Form.Result)
    End Sub

    <Theory>
    <InlineData("√ 9", "=3")>
    <InlineData("Sin 3 0", "=0.5")>
    <InlineData("Cos 6 0", "=0.5")>
    <InlineData("Tan 4 5", "=1")>
    <InlineData("ASin 1", "=1.5708")>
    <InlineData("ACos 1", "=0")>
    <InlineData("ATan 1", "=0.7854")>
    <InlineData("Sinh 1", "=1.1752")>
    <InlineData("Cosh 1", "=1.5431")>
    <InlineData("Tanh 1", "=0.7616")>
    <InlineData("Ln 1", "=0")>
    <InlineData("Log 1 0 0", "=2")>
    <InlineData("Abs 5 ±", "=5")>
    <InlineData("Ceil 2 . 1", "=3")>
    <InlineData("Floor 2 . 7", "=2")>
    <InlineData("Round 2 . 5", "=2")>
    <InlineData("π", "=3.1416")>
    <InlineData("e", "=2.7183")>
    <InlineData("Rnd × 0", "=0")>
    <InlineData("5 0 %", "=0.5")>
    Public Sub FunctionConstantAndPostfixKeys(keys As String, answer As String)
        Open()
        ' Each space-separated token is one key. Sin 30 giving 0.5 shows degree input, ASin 1
        ' giving 1.5708 shows radian output, Round turns 2.5 to 2, and Rnd × 0 keeps the random
        ' key testable.
        Press(keys.Split(" "c))
        Press("=")
        Assert.Equal(answer, Form.Result)
    End Sub

    <Fact>
    Public Sub EqualsClosesTheBracketsLeftOpen()
        Open()
        ' = closes both open brackets, giving 2×(3+(1)) = 8, and an empty bracket is filled with
        ' 0.
        Press("2", "×", "(", "3", "+", "(", "1", "=")
        Assert.Equal("2×(3+(1))", Form.Formula)
        Assert.Equal("=8", Form.Result)
        Press("CE", "2", "×", "(", "=")
        Assert.Equal("2×(0)", Form.Formula)
        Assert.Equal("=0", Form.Result)
    End Sub

    <Fact>
    Public Sub BackspaceKeepsTheOpenBracketsAndCEClearsAll()
        Open()
        Press("1", "2", "←")
        Assert.Equal("1", Form.Result)
        ' The two ← remove the ( and the +, leaving 13 in the formula; the next ← takes 13 back
        ' into the result and drops its 3.
        Press("3", "+", "(", "←", "←")
        Assert.Equal("13", Form.Formula)
        Press("←")
        Assert.Equal("1", Form.Result)
        Assert.Equal("", Form.Formula)
        Press("+", "2", "=")
        Assert.Equal("=3", Form.Result)
        Press("CE")
        Assert.Equal("", Form.Formula & Form.Result)
    End Sub

    <Fact>
    Public Sub SpecialPercentAddsOrTakesAPercentOfWhatCameBefore()
        ' With SpecialPercent on, 200+10% adds 10% of 200 (220) and 200-10% takes it off (180). %
        ' right after an answer leaves only 5 in the formula.
        Open("SpecialPercent", "1")
        Press("2", "0", "0", "+", "1", "0", "%", "=")
        Assert.Equal("=220", Form.Result)
        Press("2", "0", "0", "-", "1", "0", "%", "=")
        Assert.Equal("=180", Form.Result)
        Press("2", "×", "1", "0", "%", "=")
        Assert.Equal("=20", Form.Result)
        Press("5", "%")
        Assert.Equal("5", Form.Formula)
    End Sub

    <Fact>
    Public Sub KeySheetSlidesBetweenItsPages()
        Open()
        ' The 40-pixel drag and the 200-pixel drag leave different pages under the taps at
        ' (60,150), and the expected formula records which key each tap reached.
        Slide(239, 500, 460)
        Slide(60, 150, 150)
        Slide(239, 500, 300)
        Slide(60, 150, 150)
        Slide(60, 150, 150)
        Assert.Equal("(Sin(", Form.Formula)
    End Sub

    <Fact>
    Public Sub DefaultUpZeroStartsOnTheBackPage()
        Open("DefaultUp", "0")
        Slide(60, 150, 150)
        Assert.Equal("Sin", Form.Formula)
    End Sub

    <Fact>
    Public Sub DraggingAWideFormulaOrAnswerScrollsIt()
        Open()
        ' Thirty groups of 77+ make the formula wider than its panel, so it can scroll.
        For i = 1 To 30
            Press("7", "7", "+")
        Next
        Mouse(Form.FormulaPanel, "Down", 100, 10)
        Mouse(Form.FormulaPanel, "Move", 300, 10)
        ' A 200-pixel drag to the right sets the offset to 200; the drag to 5000 stops at
        ' FormulaWidth minus the panel width.
        Assert.Equal(200, Field("_FormulaOffset"))
        Mouse(Form.FormulaPanel, "Move", 5000, 10)
        Mouse(Form.FormulaPanel, "Up", 5000, 10)
        Assert.Equal(Form.FormulaWidth - Form.FormulaPanel.Width, Field("_FormulaOffset"))
        Press(Enumerable.Repeat("7", 40).ToArray())
        ' Once 40 digits make the result wide, its offset starts at ResultWidth minus the panel
        ' width, and a 100-pixel drag to the left lowers it by 100.
        Dim start = Form.ResultWidth - Form.ResultPanel.Width
        Mouse(Form.ResultPanel, "Down", 300, 10)
        Mouse(Form.ResultPanel, "Move", 200, 10)
        Mouse(Form.ResultPanel, "Up", 200, 10)
        Assert.Equal(start - 100, Field("_ResultOffset"))
    End Sub

    <Fact>
    Public Sub ContextMenusCopyClearBracketAndAddTheLastAnswer()
        Open()
        Press("2", "+", "3", "=")
        Form.FormulaCopyMenuItem.PerformClick()
        Assert.Equal("2+3", Clipboard.GetText())
        Form.ResultCopyMenuItem.PerformClick()
        ' The result is copied without its leading =.
        Assert.Equal("5", Clipboard.GetText())
        Form.InsideBracketMenuItem.PerformClick()
        Press("×", "2", "=")
        Assert.Equal("(2+3)×2", Form.Formula)
        Press("CE", "1", "+")
        Form.AddLastAnswerMenuItem.PerformClick()
        Press("=")
        ' The last answer added here is the 10 from (2+3)×2.
        Assert.Equal("1+10", Form.Formula)
        Press("CE", "(", "2", "×")
        ' Clear empties the formula, open bracket included, so 5 = then gives 5.
        Form.ClearMenuItem.PerformClick()
        Assert.Equal("", Form.Formula)
        Press("5", "=")
        Assert.Equal("=5", Form.Result)
    End Sub

    <Fact>
    Public Sub HelpHidesThePanelsUntilTheFormIsTouched()
        Open()
        Press("Help")
        Assert.False(Form.FormulaPanel.Visible Or Form.ResultPanel.Visible Or Form.ToolsPanel.Visible)
        ' OnClick is protected, so reflection stands in for touching the form.
        GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Form, {EventArgs.Empty})
        Assert.True(Form.FormulaPanel.Visible And Form.ResultPanel.Visible And Form.ToolsPanel.Visible)
    End Sub

    <Fact>
    Public Sub ExitEndsTheProgram()
        Open()
        Press("Exit")
        Assert.True(Form.IsDisposed)
    End Sub

    <Fact>
    Public Sub CalcUIXmlSetsTheLayout()
        ' Each of the 48 names gets a cell in four columns of 60 by 50 pixels; _7 is ninth (index
        ' 8), so it lands at (0,100).
        Dim names = "BackSpace1 CE1 Quit Help Lb1 Rb1 Sqrt Div _7 _8 _9 Mul _4 _5 _6 Subt _1 _2 _3 Add _0 Point Equ BackSpace2 CE2 Lb2 Rb2 Sin Cos Tan Percent ArcSin ArcCos ArcTan Random Sinh Cosh Tanh Ln Pow PI E Log Abs Ceil Floor Round".Split(" "c)
        File.WriteAllText(Path.Combine(Folder, "CalcUI.xml"),
            "<UI><Formula><Size>240,40</Size><FontSize>7</FontSize><Margin>10</Margin></Formula>" &
            "<Result><Size>240,60</Size><FontSize>14</FontSize><Margin>12</Margin></Result><Tools><Size>240,300</Size></Tools>" &
            "<Button><Size>58,48</Size><FontSize>7</FontSize><Special><Key Text=""="">58,98</Key></Special><Location>" &
            String.Concat(names.Select(Function(n, i) $"<{n}>{(i Mod 4) * 60},{(i \ 4) * 50}</{n}>")) & "</Location></Button></UI>")
        Try
            Form = Global.Lorsanex.WindowsMobile.CalcHD.My.MyProject.Forms.Main
            Form.Show()
            Assert.Equal({New Size(240, 40), New Size(240, 60), New Size(240, 300)}, {Form.FormulaPanel.Size, Form.ResultPanel.Size, Form.ToolsPanel.Size})
            ' The panels are stacked in order, so the result starts at 40 and the key sheet at
            ' 40+60.
            Assert.Equal({40, 100}, {Form.ResultPanel.Top, Form.ToolsPanel.Top})
            Assert.Equal({7, 10, 14, 12, 7}, {Tools.FormulaSize, Tools.FormulaM, Tools.ResultSize, Tools.ResultM, Tools.ButtonFont})
            Assert.Equal({New Size(58, 48), New Size(58, 98)}, {Tools._7.Size, Tools.equ.Size})
            Assert.Equal(New Point(0, 100), Tools._7.Location)
            ' A tap at (10,110) falls inside _7, which spans 0 to 58 across and 100 to 148 down.
            Slide(10, 110, 110)
            Assert.Equal("7", Form.Result)
        Finally
            ' Tools keeps these layout values after the form is gone, so they are put back to the
            ' full-size values the other tests expect.
            Tools.FormulaSize = 14 : Tools.FormulaM = 20 : Tools.ResultSize = 28 : Tools.ResultM = 24 : Tools.ButtonFont = 14
            Tools.FormulaPanelWidth = 480 : Tools.FormulaPanelHeight = 80 : Tools.ResultPanelWidth = 480 : Tools.ResultPanelHeight = 120
            Tools.ToolsPanelWidth = 480 : Tools.ToolsPanelHeight = 600 : Tools.ButtonSize = Size.Empty
        End Try
    End Sub
End Class
