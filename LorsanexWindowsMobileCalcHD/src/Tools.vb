' Builds the calculator's keypad of 48 custom Button objects and then, if a layout file exists,
' overrides the layout from an XML file beside the executable. Load creates each button with its
' label, a colour from Config and a fixed grid position, calls Draw on it and adds it to
' Toolscollection, then hands off to UIConfig. UIConfig reads CalcUI.xml, sizes and stacks the
' three panels on Main, records their sizes and the font sizes and margins in this module's public
' fields, resizes every collected button and repositions buttons by field. All state lives in
' module-level fields shared with the rest of the program, so Load must run before anything reads
' the button fields or Toolscollection.
Imports System.IO
Imports System.Reflection
Imports System.Xml

Module Tools

    ''' <summary>
    ''' Module-wide handles to each keypad button; they stay Nothing until Load runs, and UIConfig
    ''' moves buttons through these fields directly rather than through Toolscollection.
    ''' </summary>
    Public BackSpace1, CE1, Pow, Help, Lb1, Rb1, Sqrt, div, mul, subt, add, equ, _1, _2, _3, _4, _5, _6, _7, _8, _9, _0, point, quit, negative, BackSpace2, CE2, Lb2, Rb2 As Button
    Public Sin, Cos, Tan, ArcSin, ArcCos, ArcTan, Sinh, Cosh, Tanh, Percent, Random, pi, e, Ln, Log, Abs, Ceil, Floor, Round As Button
    ''' <summary>
    ''' Holds every button Load creates, in creation order; UIConfig resizes through it, and its
    ''' order decides which of two same-labelled buttons a Special entry matches.
    ''' </summary>
    Public Toolscollection As List(Of Button)
    ''' <summary>
    ''' Only assigned by UIConfig; Load never sets it, so without CalcUI.xml it keeps the
    ''' structure's default value.
    ''' </summary>
    Public ButtonSize As Size
    ''' <summary>
    ''' Font sizes and margins for the formula and result displays and the button font; these values
    ''' stand when CalcUI.xml is absent and are otherwise replaced from its Formula, Result and
    ''' Button elements.
    ''' </summary>
    Public FormulaSize As Integer = 14
    Public ResultSize As Integer = 28
    Public FormulaM As Integer = 20
    Public ResultM As Integer = 24
    Public ButtonFont As Integer = 14
    ''' <summary>
    ''' Declared without an As clause, so these panel dimensions are Object values; UIConfig
    ''' overwrites them with the panel sizes it has just applied, keeping them equal to the real
    ''' panel sizes after a successful load.
    ''' </summary>
    Public FormulaPanelWidth = 480
    Public FormulaPanelHeight = 80
    Public ResultPanelWidth = 480
    Public ResultPanelHeight = 120
    Public ToolsPanelWidth = 480
    Public ToolsPanelHeight = 600

    ''' <summary>
    ''' Builds the keypad as a 4-column grid: columns start at x 3, 122, 241 and 360 (119 apart) and
    ''' rows at y 2, 102 and so on (100 apart), so the twelfth row, Abs to Round, sits at y 1102.
    ''' Each button gets its label, a colour chosen by role (digit, function or equals), a location,
    ''' a Draw call and a place in Toolscollection. UIConfig is called last because it reads both
    ''' the button fields and the list.
    ''' </summary>
    Public Sub Load()
        ' A fresh list on each call, so calling Load again drops the previous buttons from the
        ' collection rather than appending duplicates.
        Toolscollection = New List(Of Button)
        BackSpace1 = New Button
        BackSpace1.Text = "←"
        BackSpace1.Color = Config.FuncColor
        BackSpace1.Location = New Point(3, 2)
        BackSpace1.Draw()
        Toolscollection.Add(BackSpace1)
        CE1 = New Button
        CE1.Text = "CE"
        CE1.Color = Config.FuncColor
        CE1.Location = New Point(122, 2)
        CE1.Draw()
        Toolscollection.Add(CE1)
        quit = New Button
        quit.Text = "Exit"
        quit.Color = Config.FuncColor
        quit.Location = New Point(241, 2)
        quit.Draw()
        Toolscollection.Add(quit)
        Help = New Button
        Help.Text = "Help"
        Help.Color = Config.FuncColor
        Help.Location = New Point(360, 2)
        Help.Draw()
        Toolscollection.Add(Help)
        Lb1 = New Button
        Lb1.Text = "("
        Lb1.Color = Config.FuncColor
        Lb1.Location = New Point(3, 102)
        Lb1.Draw()
        Toolscollection.Add(Lb1)
        Rb1 = New Button
        Rb1.Text = ")"
        Rb1.Color = Config.FuncColor
        Rb1.Location = New Point(122, 102)
        Rb1.Draw()
        Toolscollection.Add(Rb1)
        Sqrt = New Button
        Sqrt.Text = "√"
        Sqrt.Color = Config.FuncColor
        Sqrt.Location = New Point(241, 102)
        Sqrt.Draw()
        Toolscollection.Add(Sqrt)
        div = New Button
        div.Text = "÷"
        div.Color = Config.FuncColor
        div.Location = New Point(360, 102)
        div.Draw()
        Toolscollection.Add(div)
        _7 = New Button
        _7.Text = "7"
        _7.Color = Config.NumColor
        _7.Location = New Point(3, 202)
        _7.Draw()
        Toolscollection.Add(_7)
        _8 = New Button
        _8.Text = "8"
        _8.Color = Config.NumColor
        _8.Location = New Point(122, 202)
        _8.Draw()
        Toolscollection.Add(_8)
        _9 = New Button
        _9.Text = "9"
        _9.Color = Config.NumColor
        _9.Location = New Point(241, 202)
        _9.Draw()
        Toolscollection.Add(_9)
        mul = New Button
        mul.Text = "×"
        mul.Color = Config.FuncColor
        mul.Location = New Point(360, 202)
        mul.Draw()
        Toolscollection.Add(mul)
        _4 = New Button
        _4.Text = "4"
        _4.Color = Config.NumColor
        _4.Location = New Point(3, 302)
        _4.Draw()
        Toolscollection.Add(_4)
        _5 = New Button
        _5.Text = "5"
        _5.Color = Config.NumColor
        _5.Location = New Point(122, 302)
        _5.Draw()
        Toolscollection.Add(_5)
        _6 = New Button
        _6.Text = "6"
        _6.Color = Config.NumColor
        _6.Location = New Point(241, 302)
        _6.Draw()
        Toolscollection.Add(_6)
        subt = New Button
        subt.Text = "-"
        subt.Color = Config.FuncColor
        subt.Location = New Point(360, 302)
        subt.Draw()
        Toolscollection.Add(subt)
        _1 = New Button
        _1.Text = "1"
        _1.Color = Config.NumColor
        _1.Location = New Point(3, 402)
        _1.Draw()
        Toolscollection.Add(_1)
        _2 = New Button
        _2.Text = "2"
        _2.Color = Config.NumColor
        _2.Location = New Point(122, 402)
        _2.Draw()
        Toolscollection.Add(_2)
        _3 = New Button
        _3.Text = "3"
        _3.Color = Config.NumColor
        _3.Location = New Point(241, 402)
        _3.Draw()
        Toolscollection.Add(_3)
        [add] = New Button
        [add].Text = "+"
        [add].Color = Config.FuncColor
        [add].Location = New Point(360, 402)
        [add].Draw()
        Toolscollection.Add([add])
        _0 = New Button
        _0.Text = "0"
        _0.Color = Config.NumColor
        _0.Location = New Point(3, 502)
        _0.Draw()
        Toolscollection.Add(_0)
        point = New Button
        ' The decimal key shows the current culture's currency decimal separator, so its label,
        ' and any Special entry that targets it by text, depends on the device's regional
        ' settings.
        point.Text = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencyDecimalSeparator
        point.Color = Config.NumColor
        point.Location = New Point(122, 502)
        point.Draw()
        Toolscollection.Add(point)
        negative = New Button
        negative.Text = "±"
        negative.Color = Config.NumColor
        negative.Location = New Point(241, 502)
        negative.Draw()
        Toolscollection.Add(negative)
        equ = New Button
        equ.Text = "="
        equ.Color = Config.EquColor
        equ.Location = New Point(360, 502)
        equ.Draw()
        Toolscollection.Add(equ)
        ' The second backspace, clear and bracket keys repeat the labels of BackSpace1, CE1, Lb1
        ' and Rb1; since those were added to Toolscollection first, text lookups in UIConfig find
        ' the earlier ones.
        BackSpace2 = New Button
        BackSpace2.Text = "←"
        BackSpace2.Color = Config.FuncColor
        BackSpace2.Location = New Point(3, 602)
        BackSpace2.Draw()
        Toolscollection.Add(BackSpace2)
        CE2 = New Button
        CE2.Text = "CE"
        CE2.Color = Config.FuncColor
        CE2.Location = New Point(122, 602)
        CE2.Draw()
        Toolscollection.Add(CE2)
        Lb2 = New Button
        Lb2.Text = "("
        Lb2.Color = Config.FuncColor
        Lb2.Location = New Point(241, 602)
        Lb2.Draw()
        Toolscollection.Add(Lb2)
        Rb2 = New Button
        Rb2.Text = ")"
        Rb2.Color = Config.FuncColor
        Rb2.Location = New Point(360, 602)
        Rb2.Draw()
        Toolscollection.Add(Rb2)
        Sin = New Button
        Sin.Text = "Sin"
        Sin.Color = Config.FuncColor
        Sin.Location = New Point(3, 702)
        Sin.Draw()
        Toolscollection.Add(Sin)
        Cos = New Button
        Cos.Text = "Cos"
        Cos.Color = Config.FuncColor
        Cos.Location = New Point(122, 702)
        Cos.Draw()
        Toolscollection.Add(Cos)
        Tan = New Button
        Tan.Text = "Tan"
        Tan.Color = Config.FuncColor
        Tan.Location = New Point(241, 702)
        Tan.Draw()
        Toolscollection.Add(Tan)
        Percent = New Button
        Percent.Text = "%"
        Percent.Color = Config.FuncColor
        Percent.Location = New Point(360, 702)
        Percent.Draw()
        Toolscollection.Add(Percent)
        ArcSin = New Button
        ArcSin.Text = "ASin"
        ArcSin.Color = Config.FuncColor
        ArcSin.Location = New Point(3, 802)
        ArcSin.Draw()
        Toolscollection.Add(ArcSin)
        ArcCos = New Button
        ArcCos.Text = "ACos"
        ArcCos.Color = Config.FuncColor
        ArcCos.Location = New Point(122, 802)
        ArcCos.Draw()
        Toolscollection.Add(ArcCos)
        ArcTan = New Button
        ArcTan.Text = "ATan"
        ArcTan.Color = Config.FuncColor
        ArcTan.Location = New Point(241, 802)
        ArcTan.Draw()
        Toolscollection.Add(ArcTan)
        Random = New Button
        Random.Text = "Rnd"
        Random.Color = Config.FuncColor
        Random.Location = New Point(360, 802)
        Random.Draw()
        Toolscollection.Add(Random)
        Sinh = New Button
        Sinh.Text = "Sinh"
        Sinh.Color = Config.FuncColor
        Sinh.Location = New Point(3, 902)
        Sinh.Draw()
        Toolscollection.Add(Sinh)
        Cosh = New Button
        Cosh.Text = "Cosh"
        Cosh.Color = Config.FuncColor
        Cosh.Location = New Point(122, 902)
        Cosh.Draw()
        Toolscollection.Add(Cosh)
        Tanh = New Button
        Tanh.Text = "Tanh"
        Tanh.Color = Config.FuncColor
        Tanh.Location = New Point(241, 902)
        Tanh.Draw()
        Toolscollection.Add(Tanh)
        Ln = New Button
        Ln.Text = "Ln"
        Ln.Color = Config.FuncColor
        Ln.Location = New Point(360, 902)
        Ln.Draw()
        Toolscollection.Add(Ln)
        Pow = New Button
        Pow.Text = "x^y"
        Pow.Color = Config.FuncColor
        Pow.Location = New Point(3, 1002)
        Pow.Draw()
        Toolscollection.Add(Pow)
        pi = New Button
        pi.Text = "π"
        pi.Color = Config.FuncColor
        pi.Location = New Point(122, 1002)
        pi.Draw()
        Toolscollection.Add(pi)
        e = New Button
        e.Text = "e"
        e.Color = Config.FuncColor
        e.Location = New Point(241, 1002)
        e.Draw()
        Toolscollection.Add(e)
        Log = New Button
        Log.Text = "Log"
        Log.Color = Config.FuncColor
        Log.Location = New Point(360, 1002)
        Log.Draw()
        Toolscollection.Add(Log)
        Abs = New Button
        Abs.Text = "Abs"
        Abs.Color = Config.FuncColor
        Abs.Location = New Point(3, 1102)
        Abs.Draw()
        Toolscollection.Add(Abs)
        Ceil = New Button
        Ceil.Text = "Ceil"
        Ceil.Color = Config.FuncColor
        Ceil.Location = New Point(122, 1102)
        Ceil.Draw()
        Toolscollection.Add(Ceil)
        Floor = New Button
        Floor.Text = "Floor"
        Floor.Color = Config.FuncColor
        Floor.Location = New Point(241, 1102)
        Floor.Draw()
        Toolscollection.Add(Floor)
        Round = New Button
        Round.Text = "Round"
        Round.Color = Config.FuncColor
        Round.Location = New Point(360, 1102)
        Round.Draw()
        Toolscollection.Add(Round)
        ' The XML layout is applied only after every button exists; calling it earlier would
        ' dereference button fields that are still Nothing.
        UIConfig()
    End Sub
    Sub bb()
        MsgBox("Asdf")
    End Sub
    ''' <summary>
    ''' Applies an optional XML layout. Under the root it reads Formula and Result elements with
    ''' Size, FontSize and Margin, a Tools element with Size, and a Button element with Size,
    ''' FontSize, Special and Location children. Every element read here must exist, because
    ''' XmlNode.Item returns Nothing for a missing child and the following access then throws;
    ''' numeric text is converted implicitly, so non-numeric text throws as well.
    ''' </summary>
    Public Sub UIConfig()
        ' The file is looked up beside the running assembly, not in the current directory.
        Dim filename As String = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) & "\CalcUI.xml"
        ' Without the file, the default fields and Load's grid positions stay as they are.
        If System.IO.File.Exists(filename) = False Then
            Exit Sub
        End If
        Dim xml As New XmlDocument
        xml.Load(filename)

        ' A Size text such as "480,80" gives a 480 by 80 panel; the field copies below then mirror
        ' what was applied rather than the raw text.
        Main.FormulaPanel.Size = SizeFromString(xml.DocumentElement.Item("Formula").Item("Size").InnerText)
        FormulaSize = xml.DocumentElement.Item("Formula").Item("FontSize").InnerText
        FormulaM = xml.DocumentElement.Item("Formula").Item("Margin").InnerText
        FormulaPanelWidth = Main.FormulaPanel.Size.Width
        FormulaPanelHeight = Main.FormulaPanel.Size.Height

        Main.ResultPanel.Size = SizeFromString(xml.DocumentElement.Item("Result").Item("Size").InnerText)
        ' Panels are stacked vertically, so each top depends on heights set just before it; the
        ' Formula panel must therefore be sized before the Result panel is placed.
        Main.ResultPanel.Top = Main.FormulaPanel.Height
        ResultSize = xml.DocumentElement.Item("Result").Item("FontSize").InnerText
        ResultM = xml.DocumentElement.Item("Result").Item("Margin").InnerText
        ResultPanelWidth = Main.ResultPanel.Size.Width
        ResultPanelHeight = Main.ResultPanel.Size.Height

        Main.ToolsPanel.Size = SizeFromString(xml.DocumentElement.Item("Tools").Item("Size").InnerText)
        ' With heights 80 and 120, the tools panel starts at 200, directly under the result panel,
        ' which itself starts at 80.
        Main.ToolsPanel.Top = Main.FormulaPanel.Height + Main.ResultPanel.Height
        ToolsPanelWidth = Main.ToolsPanel.Size.Width
        ToolsPanelHeight = Main.ToolsPanel.Size.Height

        ' One size is applied to all buttons first, with a Draw after each, so the Special entries
        ' that follow can override individual buttons.
        ButtonSize = SizeFromString(xml.DocumentElement.Item("Button").Item("Size").InnerText)
        ButtonFont = xml.DocumentElement.Item("Button").Item("FontSize").InnerText
        For Each b As Button In Toolscollection
            b.Size = ButtonSize
            b.Draw()
        Next
        ' Each Special child carries a Text attribute naming a button label and inner text "w,h";
        ' the first button in Toolscollection whose Text matches is resized, so an entry with Text
        ' "CE" affects CE1 and not CE2. Entries matching no label are skipped, while a child
        ' without a Text attribute throws, and every child must be an element because For Each
        ' casts each node to XmlElement.
        For Each ele As XmlElement In xml.DocumentElement.Item("Button").Item("Special").ChildNodes
            Dim t As String = ele.Attributes("Text").Value
            Dim block As Button = Toolscollection.Where(Function(Bu) Bu.Text = t).FirstOrDefault
            If block Is Nothing = False Then
                block.Size = SizeFromString(ele.InnerText)
                block.Draw()
            End If
        Next

        ' Locations come from Location children named after the buttons, so a Sin element holding
        ' "3,702" places Sin at x 3, y 702. Several element names differ from the field names
        ' (Quit, Div, Mul, PI, E), the negative key has no entry here so it keeps the position
        ' Load gave it, and no Draw follows these assignments.
        BackSpace1.Location = PointFromString(xml.DocumentElement.Item("Button").Item("Location").Item("BackSpace1").InnerText)
        CE1.Location = PointFromString(xml.DocumentElement.Item("Button").Item("Location").Item("CE1").InnerText)
        quit.Location = PointFromString(xml.DocumentElement.Item("Button").Item("Location").Item("Quit").InnerText)
        Help.Location = PointFromString(xml.DocumentElement.Item("Button").Item("Location").Item("Help").InnerText)
        Lb1.Location = PointFromString(xml.DocumentElement.Item("Button").Item("Location").Item("Lb1").InnerText)
        Rb1.Location = PointFromString(xml.DocumentElement.Item("Button").Item("Location").Item("Rb1").InnerText)
        Sqrt.Location = PointFromString(xml.DocumentElement.Item("Button").Item("Location").Item("Sqrt").InnerText)
        div.Location = PointFromString(xml.DocumentElement.Item("Button").Item("Location").Item("Div").InnerText)
        _7.Location = PointFromString(xml.DocumentElement.Item("Button").Item("Location").Item("_7").InnerText)
        _8.Location = PointFromString(xml.DocumentElement.Item("Button").Item("Location").Item("_8").InnerText)
        _9.Location = PointFromString(xml.DocumentElement.Item("Button").Item("Location").Item("_9").InnerText)
        mul.Location = PointFromString(xml.DocumentElement.Item("Button").Item("Location").Item("Mul").InnerText)
        _4.Location = PointFromString(xml.DocumentElement.Item("Button").Item("Location").Item("_4").InnerText)
        _5.Location = PointFromString(xml.DocumentElement.Item("Button").Item("Location").Item("_5").InnerText)
        _6.Location = PointFromString(xml.DocumentElement.Item("Button").Item("Location").Item("_6").InnerText)
        subt.Location = PointFromString(xml.DocumentElement.Item("Button").Item("Location").Item("Subt").InnerText)
        _1.Location = PointFromString(xml.DocumentElement.Item("Button").Item("Location").Item("_1").InnerText)
        _2.Location = PointFromString(xml.DocumentElement.Item("Button").Item("Location").Item("_2").InnerText)
        _3.Location = PointFromString(xml.DocumentElement.Item("Button").Item("Location").Item("_3").InnerText)
        add.Location = PointFromString(xml.DocumentElement.Item("Button").Item("Location").Item("Add").InnerText)
        _0.Location = PointFromString(xml.DocumentElement.Item("Button").Item("Location").Item("_0").InnerText)
        point.Location = PointFromString(xml.DocumentElement.Item("Button").Item("Location").Item("Point").InnerText)
        equ.Location = PointFromString(xml.DocumentElement.Item("Button").Item("Location").Item("Equ").InnerText)
        BackSpace2.Location = PointFromString(xml.DocumentElement.Item("Button").Item("Location").Item("BackSpace2").InnerText)
        CE2.Location = PointFromString(xml.DocumentElement.Item("Button").Item("Location").Item("CE2").InnerText)
        Lb2.Location = PointFromString(xml.DocumentElement.Item("Button").Item("Location").Item("Lb2").InnerText)
        Rb2.Location = PointFromString(xml.DocumentElement.Item("Button").Item("Location").Item("Rb2").InnerText)
        Sin.Location = PointFromString(xml.DocumentElement.Item("Button").Item("Location").Item("Sin").InnerText)
        Cos.Location = PointFromString(xml.DocumentElement.Item("Button").Item("Location").Item("Cos").InnerText)
        Tan.Location = PointFromString(xml.DocumentElement.Item("Button").Item("Location").Item("Tan").InnerText)
        Percent.Location = PointFromString(xml.DocumentElement.Item("Button").Item("Location").Item("Percent").InnerText)
        ArcSin.Location = PointFromString(xml.DocumentElement.Item("Button").Item("Location").Item("ArcSin").InnerText)
        ArcCos.Location = PointFromString(xml.DocumentElement.Item("Button").Item("Location").Item("ArcCos").InnerText)
        ArcTan.Location = PointFromString(xml.DocumentElement.Item("Button").Item("Location").Item("ArcTan").InnerText)
        Random.Location = PointFromString(xml.DocumentElement.Item("Button").Item("Location").Item("Random").InnerText)
        Sinh.Location = PointFromString(xml.DocumentElement.Item("Button").Item("Location").Item("Sinh").InnerText)
        Cosh.Location = PointFromString(xml.DocumentElement.Item("Button").Item("Location").Item("Cosh").InnerText)
        Tanh.Location = PointFromString(xml.DocumentElement.Item("Button").Item("Location").Item("Tanh").InnerText)
        Ln.Location = PointFromString(xml.DocumentElement.Item("Button").Item("Location").Item("Ln").InnerText)
        Pow.Location = PointFromString(xml.DocumentElement.Item("Button").Item("Location").Item("Pow").InnerText)
        pi.Location = PointFromString(xml.DocumentElement.Item("Button").Item("Location").Item("PI").InnerText)
        e.Location = PointFromString(xml.DocumentElement.Item("Button").Item("Location").Item("E").InnerText)
        Log.Location = PointFromString(xml.DocumentElement.Item("Button").Item("Location").Item("Log").InnerText)
        Abs.Location = PointFromString(xml.DocumentElement.Item("Button").Item("Location").Item("Abs").InnerText)
        Ceil.Location = PointFromString(xml.DocumentElement.Item("Button").Item("Location").Item("Ceil").InnerText)
        Floor.Location = PointFromString(xml.DocumentElement.Item("Button").Item("Location").Item("Floor").InnerText)
        Round.Location = PointFromString(xml.DocumentElement.Item("Button").Item("Location").Item("Round").InnerText)
    End Sub
    ''' <summary>
    ''' Parses "w,h" by splitting on commas and converting the first two parts implicitly to
    ''' Integer, so "120,90" gives width 120 and height 90. Parts beyond the second are ignored, and
    ''' text with fewer than two parts raises IndexOutOfRangeException.
    ''' </summary>
    Private Function SizeFromString(ByVal Size As String) As Size
        Dim size_ary() As String = Size.Split(",")
        Return New Size(size_ary(0), size_ary(1))
    End Function
    ''' <summary>
    ''' Same parsing as SizeFromString but into a Point, so "241,502" gives x 241, y 502; the
    ''' parameter named Size here holds coordinates.
    ''' </summary>
    Private Function PointFromString(ByVal Size As String) As Point
        Dim size_ary() As String = Size.Split(",")
        Return New Point(size_ary(0), size_ary(1))
    End Function
End Module
