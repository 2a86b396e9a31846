' Turns key presses into a calculator expression and draws it, its answer and a sliding keypad
' onto three panels. Button_Click dispatches on each key's text and builds the expression in
' Computer. Digits collect as pending text in Result until AddNumber moves them into Computer
' ahead of the next operator, function or bracket. After "=", Result holds "=" and the rounded
' answer, and the digit, separator and backspace keys test for that prefix. The Formula and Result
' setters redraw their panels through offscreen bitmaps, and drags scroll the text sideways. The
' keypad slides vertically between offset 0 and minus its height, animated by background threads
' that share _ToolsOffset and _MoveStop with the mouse handlers.
Imports Lorsanex.MathComputer.Generic

Public Class Main
    ''' <summary>
    ''' Set by the Exit key before Application.Exit, so that ToolsDraw and the keypad mouse handlers
    ''' return at once while a slide thread may still be running.
    ''' </summary>
    Private IsQuiting As Boolean
    ''' <summary>
    ''' Goes up on each "(" and down on each ")", and backspace undoes either change. "=" appends
    ''' this many right brackets and resets it to 0, as do CE and the Clear menu.
    ''' </summary>
    Private bc As Integer
    Private Computer As MathComputer.Computer
    ''' <summary>
    ''' The value last shown after "=", already rounded to Config.MaxDecimal places. It keeps its
    ''' value after CE, and the AddLastAnswer menu appends it.
    ''' </summary>
    Private LastAnswer As Double
    ''' <summary>
    ''' Reverses the Help key by making the three panels visible again.
    ''' </summary>
    Private Sub Main_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Click
        FormulaPanel.Visible = True
        ResultPanel.Visible = True
        ToolsPanel.Visible = True
    End Sub
    ''' <summary>
    ''' Config.Load must run before the colours are read, and Tools.Load before Handler_Load, which
    ''' walks Tools.Toolscollection.
    ''' </summary>
    Private Sub Main_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Computer = New MathComputer.Computer
        IsQuiting = False
        Formula = ""
        Result = ""
        bc = 0
        ' A value of -1 means no drag is in progress, so each MouseMove handler returns until its
        ' MouseDown records a coordinate.
        _FormulaX = -1
        _ToolsY = -1
        _ResultX = -1
        ' True while no slide animation is running, which lets keypad drags and releases be
        ' processed.
        _MoveStop = True
        _Front = True
        Config.Load()
        Me.BackColor = Config.BackColor
        FormulaPanel.BackColor = Config.BackColor
        ResultPanel.BackColor = Config.BackColor
        ToolsPanel.BackColor = Config.BackColor
        Tools.Load()
        Handler_Load()
        ' When DefaultUp is off, the keypad starts slid fully out, at minus the panel height, and
        ' is marked as not in front.
        If Not Config.DefaultUp Then
            _ToolsOffset = -ToolsPanel.Height
            _Front = False
        End If
    End Sub
    ''' <summary>
    ''' Routes each key's MouseClick event to Button_Click, which receives the key itself and reads
    ''' its Text.
    ''' </summary>
    Private Sub Handler_Load()
        For Each Button As Button In Tools.Toolscollection
            AddHandler Button.MouseClick, AddressOf Button_Click
        Next
    End Sub
    ''' <summary>
    ''' Moves the pending entry into Computer. If an answer is shown, the expression is computed
    ''' again and replaced by that single number, so the next operator continues from the answer.
    ''' For example, "2+3", "=", "+" leaves 5 followed by Plus. An empty entry adds nothing, and a
    ''' trailing "." is dropped first, so "12." is added as 12.
    ''' </summary>
    Private Sub AddNumber()
        If Result.StartsWith("=") Then
            ' This local shadows the Result property, which is why Me.Result is needed to clear
            ' the pending text.
            Dim Result As Double = Computer.Compute
            Computer.Clear()
            Computer.Add(Result)
            Me.Result = ""
            Exit Sub
        End If
        If Result = "" Then Exit Sub
        If Result.EndsWith(".") Then Result = Result.Substring(0, Result.Length - 1)
        Computer.Add(Convert.ToDouble(Result))
        Result = ""
    End Sub
    ''' <summary>
    ''' Selects the action by the pressed key's text. Each case that finishes refreshes Formula from
    ''' Computer at the end, but an Exit Sub skips that refresh. Any exception ends the handler
    ''' silently, leaving Computer and Result as far as they got.
    ''' </summary>
    Private Sub Button_Click(ByVal sender As Button)
        Try
            Select Case sender.Text
                Case "←"
                    ' With no pending digits, backspace removes the last formula item. A number
                    ' comes back into Result without its brackets and minus its last character, so
                    ' "12" becomes a pending "1" and "(-12)" a pending "-1".
                    If Result = "" Or Result.StartsWith("=") Then
                        Dim Input As MathComputer.Input = Computer.LastOrDefault
                        If Input IsNot Nothing Then
                            If TypeOf Input Is MathComputer.Number Then
                                Result = Input.Text.Trim("("c, ")"c)
                                Result = Result.Substring(0, Result.Length - 1)
                            End If
                        End If
                        ' Removing a bracket reverses its effect on the count: a left bracket had
                        ' added one and a right bracket had subtracted one.
                        If TypeOf Input Is MathComputer.Bracket Then
                            If CType(Input, MathComputer.Bracket).Value = MathComputer.BracketType.Left Then
                                bc -= 1
                            Else
                                bc += 1
                            End If
                        End If
                        Computer.Backspace()
                    Else
                        ' With digits pending, only their last character is removed, so "12.5"
                        ' becomes "12.".
                        Result = Result.Substring(0, Result.Length - 1)
                    End If
                ' Resets the expression, the bracket count and the pending entry, but keeps
                ' LastAnswer.
                Case "CE"
                    Computer.Clear()
                    bc = 0
                    Result = ""
                ' IsQuiting is set first so that any running slide thread stops redrawing the
                ' keypad.
                Case "Exit"
                    IsQuiting = True
                    Application.Exit()
                ' The pending number is committed before the function item, so it comes before the
                ' function in Computer's list. Every function and constant key below follows the
                ' same pattern.
                Case "√"
                    AddNumber()
                    Computer.Add(New MathComputer.Generic.Sqrt)
                ' Hides the panels, exposing the help text that Main_Paint draws on the form.
                ' Clicking the form brings the panels back.
                Case "Help"
                    FormulaPanel.Visible = False
                    ResultPanel.Visible = False
                    ToolsPanel.Visible = False
                ' Counted in bc so that "=" can close it automatically.
                Case "("
                    AddNumber()
                    Computer.Add(New MathComputer.Bracket(MathComputer.BracketType.Left))
                    bc += 1
                Case ")"
                    AddNumber()
                    Computer.Add(New MathComputer.Bracket(MathComputer.BracketType.Right))
                    bc -= 1
                Case "Sin"
                    AddNumber()
                    Computer.Add(New MathComputer.Generic.Sin)
                Case "Cos"
                    AddNumber()
                    Computer.Add(New MathComputer.Generic.Cos)
                Case "Tan"
                    AddNumber()
                    Computer.Add(New MathComputer.Generic.Tan)
                Case "ASin"
                    AddNumber()
                    Computer.Add(New ASin)
                Case "ACos"
                    AddNumber()
                    Computer.Add(New ACos)
                Case "ATan"
                    AddNumber()
                    Computer.Add(New ATan)
                Case "Rnd"
                    AddNumber()
                    Computer.Add(New MathComputer.Generic.Random)
                Case "Sinh"
                    AddNumber()
                    Computer.Add(New Sinh)
                Case "Cosh"
                    AddNumber()
                    Computer.Add(New Cosh)
                Case "Tanh"
                    AddNumber()
                    Computer.Add(New Tanh)
                Case "Ln"
                    AddNumber()
                    Computer.Add(New MathComputer.Generic.Ln)
                Case "Log"
                    AddNumber()
                    Computer.Add(New MathComputer.Generic.Log)
                Case "Abs"
                    AddNumber()
                    Computer.Add(New Abs)
                Case "Ceil"
                    AddNumber()
                    Computer.Add(New Ceil)
                Case "Floor"
                    AddNumber()
                    Computer.Add(New Floor)
                Case "Round"
                    AddNumber()
                    Computer.Add(New Round)
                ' Commits the pending entry and then closes the expression. A trailing left
                ' bracket first gets a 0, so "5×(" becomes "5×(0)". Then bc right brackets are
                ' added, so "2×(3+4" with bc = 1 is computed as "2×(3+4)".
                Case "="
                    AddNumber()
                    Formula = Computer.ToString
                    If TypeOf Computer.LastOrDefault Is MathComputer.Bracket Then
                        If CType(Computer.LastOrDefault, MathComputer.Bracket).Value = MathComputer.BracketType.Left Then
                            Computer.Add(0)
                        End If
                    End If
                    ' When bc is zero or negative, this loop does not run and no brackets are
                    ' added.
                    For I = 1 To bc
                        Computer.Add(New MathComputer.Bracket(MathComputer.BracketType.Right))
                    Next
                    bc = 0
                    ' When Computer is not ready, no answer is produced and Result stays empty,
                    ' because AddNumber has already cleared it.
                    If Computer.IsReady Then GetResult()
                Case "%"
                    AddNumber()
                    ' The Percent item is always added first. The SpecialPercent branch below
                    ' takes it back out before building its SPercent.
                    Computer.Add(New Percent)
                    ' SpecialPercent turns "a + b%" or "a - b%" into one SPercent item of value 1
                    ' ± b/100; for example, 10 gives 1.1 or 0.9. The Percent just added and the
                    ' number before it are removed. The Plus or Minus is replaced, and with any
                    ' other preceding item, or none, the number is put back without the Percent. A
                    ' Number must come right before "%".
                    If Config.SpecialPercent Then
                        Computer.Backspace()
                        ' Last() is used rather than LastOrDefault, so an empty list throws here
                        ' and the outer Catch ends the handler.
                        Dim LastInput As MathComputer.Number = Computer.Last()
                        Computer.Backspace()
                        If TypeOf Computer.LastOrDefault Is MathComputer.Generic.Plus Then
                            Computer.Backspace()
                            Dim Input As New SPercent("+" & LastInput.Text & "%")
                            Input.Value = 1 + LastInput.Value / 100
                            Computer.Add(Input)
                        ElseIf TypeOf Computer.LastOrDefault Is MathComputer.Generic.Minus Then
                            Computer.Backspace()
                            Dim Input As New SPercent("-" & LastInput.Text & "%")
                            Input.Value = 1 - LastInput.Value / 100
                            Computer.Add(Input)
                        Else
                            Computer.Add(LastInput)
                        End If
                    End If
                ' Factorial follows the committed number, so "5" then "!" gives 5 and then
                ' Factorial in Computer.
                Case "!"
                    AddNumber()
                    Computer.Add(New MathComputer.Generic.Factorial)
                Case "e"
                    AddNumber()
                    Computer.Add(New MathComputer.Generic.E)
                Case "π"
                    AddNumber()
                    Computer.Add(New MathComputer.Generic.PI)
                ' An Operator already at the end is replaced rather than stacked, so pressing "+"
                ' and then "×" leaves only Product. The other binary keys below do the same.
                Case "+"
                    AddNumber()
                    If TypeOf Computer.LastOrDefault Is MathComputer.Operator Then Computer.Backspace()
                    Computer.Add(New MathComputer.Generic.Plus)
                Case "-"
                    AddNumber()
                    If TypeOf Computer.LastOrDefault Is MathComputer.Operator Then Computer.Backspace()
                    Computer.Add(New MathComputer.Generic.Minus)
                Case "×"
                    AddNumber()
                    If TypeOf Computer.LastOrDefault Is MathComputer.Operator Then Computer.Backspace()
                    Computer.Add(New MathComputer.Generic.Product)
                Case "÷"
                    AddNumber()
                    If TypeOf Computer.LastOrDefault Is MathComputer.Operator Then Computer.Backspace()
                    Computer.Add(New MathComputer.Generic.Divide)
                Case "x^y"
                    AddNumber()
                    If TypeOf Computer.LastOrDefault Is MathComputer.Operator Then Computer.Backspace()
                    Computer.Add(New MathComputer.Generic.Pow)
                ' The decimal key is matched against the current culture's currency decimal
                ' separator, so its button text must equal that separator. When an answer is
                ' shown, the key starts a new expression. It is refused right after a Number, a
                ' NumberDeal or a right bracket, and a second separator in the same entry is
                ' ignored. An empty entry becomes "0" plus the separator.
                Case System.Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencyDecimalSeparator
                    If Result.StartsWith("=") Then
                        Computer.Clear()
                        Result = ""
                    End If
                    If Computer.LastOrDefault IsNot Nothing Then
                        If TypeOf Computer.LastOrDefault Is MathComputer.Number Or TypeOf Computer.LastOrDefault Is MathComputer.NumberDeal Then Exit Sub
                        If TypeOf Computer.LastOrDefault Is MathComputer.Bracket Then If CType(Computer.LastOrDefault, MathComputer.Bracket).Value = MathComputer.BracketType.Right Then Exit Sub
                    End If
                    If Result.Contains(System.Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencyDecimalSeparator) Then
                        Exit Sub
                    Else
                        If Result.Length = 0 Then
                            Result = "0"
                        End If
                        Result = Result & System.Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencyDecimalSeparator
                    End If
                ' The zero key is matched here by numeric comparison with the key text. Its one
                ' difference from the other digits is that it refuses leading zeros: "0" stays
                ' "0", while "10" becomes "100".
                Case 0
                    If Result.StartsWith("=") Then
                        Computer.Clear()
                        Result = ""
                    End If
                    ' Unlike the other digits, zero is blocked after a Number, NumberDeal or right
                    ' bracket only when no entry is pending.
                    If Result = "" AndAlso Computer.LastOrDefault IsNot Nothing Then
                        If TypeOf Computer.LastOrDefault Is MathComputer.Number Or TypeOf Computer.LastOrDefault Is MathComputer.NumberDeal Then Exit Sub
                        If TypeOf Computer.LastOrDefault Is MathComputer.Bracket Then If CType(Computer.LastOrDefault, MathComputer.Bracket).Value = MathComputer.BracketType.Right Then Exit Sub
                    End If
                    If Result = "0" Then Exit Sub
                    Result = Result & "0"
                Case "±"
                    ' Does nothing while no entry is pending, and on an answer.
                    If Result.Length > 0 And Not Result.StartsWith("=") Then
                        ' Toggles a leading minus, so "12" becomes "-12" and then "12" again.
                        If Result.StartsWith("-") Then
                            Result = Result.Substring(1, Result.Length - 1)
                        Else
                            Result = "-" & Result
                        End If
                    End If
                ' Handles the digits 1 to 9. They start a new expression after an answer and are
                ' refused right after a Number, NumberDeal or right bracket. A lone "0" is
                ' replaced, so pressing "0" then "7" gives "7", not "07".
                Case Else
                    If Result.StartsWith("=") Then
                        Computer.Clear()
                        Result = ""
                    End If
                    If Computer.LastOrDefault IsNot Nothing Then
                        If TypeOf Computer.LastOrDefault Is MathComputer.Number Or TypeOf Computer.LastOrDefault Is MathComputer.NumberDeal Then Exit Sub
                        If TypeOf Computer.LastOrDefault Is MathComputer.Bracket Then If CType(Computer.LastOrDefault, MathComputer.Bracket).Value = MathComputer.BracketType.Right Then Exit Sub
                    End If
                    If Result = "0" Then Result = ""
                    Result = Result & sender.Text
            End Select
            Formula = Computer.ToString
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Computes the expression and nudges it before rounding. If the fractional part in the default
    ''' text has exactly MaxDecimal+1 digits, 10^-(MaxDecimal+2) is added, so a final 5 rounds up.
    ''' With MaxDecimal = 2, 0.125 becomes 0.1251 and rounds to 0.13, where Math.Round's default
    ''' round-half-to-even would give 0.12.
    ''' </summary>
    Private Sub GetResult()
        Dim Result As Double = Computer.Compute
        Dim [Decimal] As String = Result.ToString
        If [Decimal].Contains(System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator) Then
            [Decimal] = [Decimal].Substring([Decimal].IndexOf(System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator) + 1)
            If [Decimal].Length = Config.MaxDecimal + 1 Then
                Result += 1 / Math.Pow(10, Config.MaxDecimal + 2)
            End If
        End If
        LastAnswer = Math.Round(Result, Config.MaxDecimal)
        ' The "=" prefix marks the answer state that AddNumber, the digit keys, backspace and the
        ' menu items test for.
        Me.Result = "=" & LastAnswer
    End Sub
    ''' <summary>
    ''' Draws the formula display text right-aligned, shifted right by _FormulaOffset. On a 400 px
    ''' panel with 600 px of text, offset 0 puts x at -200 and hides the start, while offset 200
    ''' puts x at 0 and shows it. The bitmap is then painted FormulaM pixels down on the panel.
    ''' </summary>
    Private Sub FormulaDraw()
        Using FormulaImage As New Bitmap(FormulaPanel.Width, Tools.FormulaPanelHeight - Tools.FormulaM)
            Using FormulaGraphic As Graphics = Graphics.FromImage(FormulaImage), Font As New Font(Config.FontName, Tools.FormulaSize), Brush As New SolidBrush(Config.FontColor)
                FormulaGraphic.Clear(Config.BackColor)
                FormulaGraphic.DrawString(FormulaShow, Font, Brush, Tools.FormulaPanelWidth - FormulaWidth + _FormulaOffset, 0)
            End Using
            Using Graphics As Graphics = FormulaPanel.CreateGraphics
                Graphics.DrawImage(FormulaImage, 0, Tools.FormulaM)
            End Using
        End Using
    End Sub
    Private _Formula As String
    ''' <summary>
    ''' Pixels the formula is shifted right from its right-aligned position. The drag handler keeps
    ''' it between 0 and the text width minus the panel width.
    ''' </summary>
    Private _FormulaOffset As Integer
    ''' <summary>
    ''' The last pointer x during a formula drag, or -1 when no drag is active.
    ''' </summary>
    Private _FormulaX As Integer
    Property Formula() As String
        Get
            Return _Formula
        End Get
        Set(ByVal Value As String)
            ' Stored before measuring, because FormulaWidth reads the new text through
            ' FormulaShow. One trailing "_" is removed.
            _Formula = Value
            If Value.EndsWith("_") Then _Formula = _Formula.Substring(0, _Formula.Length - 1)
            ' The offset is reset only when the text fits the panel. An overflowing formula keeps
            ' its scroll position.
            If FormulaWidth < Tools.FormulaPanelWidth Then
                _FormulaOffset = 0
            End If
            FormulaDraw()
        End Set
    End Property
    ''' <summary>
    ''' Measures the display text from FormulaShow, not the raw formula, with the same font as
    ''' FormulaDraw, so offsets match the drawn pixels.
    ''' </summary>
    ReadOnly Property FormulaWidth() As Integer
        Get
            Using Graphics As Graphics = CreateGraphics(), Font As New Font(Config.FontName, Tools.FormulaSize)
                Return Graphics.MeasureString(FormulaShow, Font).Width
            End Using
        End Get
    End Property
    Private Sub Formula_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles FormulaPanel.MouseDown
        _FormulaX = e.X
    End Sub
    ''' <summary>
    ''' Scrolls only when the text is wider than the panel, and clamps the offset into range. With
    ''' text 600, panel 400 and offset 150, a drag of +80 would reach 230, so it is clamped to 200.
    ''' Each step measures from the previous pointer position.
    ''' </summary>
    Private Sub Formula_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles FormulaPanel.MouseMove
        If _FormulaX = -1 Then Exit Sub
        If FormulaWidth > FormulaPanel.Width Then
            If e.X - _FormulaX > 0 Then
                If _FormulaOffset + e.X - _FormulaX <= FormulaWidth - FormulaPanel.Width Then
                    _FormulaOffset += (e.X - _FormulaX)
                Else
                    _FormulaOffset = FormulaWidth - FormulaPanel.Width
                End If
                _FormulaX = e.X
                FormulaDraw()
            Else
                If _FormulaOffset + e.X - _FormulaX >= 0 Then
                    _FormulaOffset += (e.X - _FormulaX)
                Else
                    _FormulaOffset = 0
                End If
                _FormulaX = e.X
                FormulaDraw()
            End If
        End If
    End Sub
    Private Sub Formula_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles FormulaPanel.MouseUp
        _FormulaX = -1
    End Sub
    ''' <summary>
    ''' Draws the result the same way as the formula, right-aligned and shifted right by
    ''' _ResultOffset, then paints it ResultM pixels down on its panel.
    ''' </summary>
    Private Sub ResultDraw()
        Using ResultImage As New Bitmap(CInt(Tools.ResultPanelWidth), CInt(Tools.ResultPanelHeight - Tools.ResultM))
            Using ResultGraphic As Graphics = Graphics.FromImage(ResultImage), Font As New Font(Config.FontName, Tools.ResultSize), Brush As New SolidBrush(Config.FontColor)
                ResultGraphic.Clear(Config.BackColor)
                ResultGraphic.DrawString(Result, Font, Brush, Tools.ResultPanelWidth - ResultWidth + _ResultOffset, 0)
            End Using
            Using ResultPanelGraphic As Graphics = ResultPanel.CreateGraphics
                ResultPanelGraphic.DrawImage(ResultImage, 0, Tools.ResultM)
            End Using
        End Using
    End Sub
    Private _Result As String
    Private _ResultOffset As Integer
    Property Result() As String
        Get
            Return _Result
        End Get
        Set(ByVal Value As String)
            _Result = Value
            ' Unlike Formula, an overflowing result always jumps to its start. The offset becomes
            ' the width minus the panel width, so the draw position is panel width minus width
            ' plus that offset, which is 0.
            If ResultWidth < Tools.ResultPanelWidth Then
                _ResultOffset = 0
            Else
                _ResultOffset = ResultWidth - Tools.ResultPanelWidth
            End If
            ResultDraw()
        End Set
    End Property
    ReadOnly Property ResultWidth() As Integer
        Get
            Using Graphics As Graphics = CreateGraphics(), Font As New Font(Config.FontName, Tools.ResultSize)
                Return Graphics.MeasureString(Result, Font).Width
            End Using
        End Get
    End Property
    ''' <summary>
    ''' The last pointer x during a result drag, or -1 when none.
    ''' </summary>
    Private _ResultX As Integer
    Private Sub ResultPanel_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ResultPanel.MouseDown
        _ResultX = e.X
    End Sub
    ''' <summary>
    ''' Uses the same clamped horizontal scrolling as the formula panel, with the range 0 to the
    ''' result width minus the panel width.
    ''' </summary>
    Private Sub ResultPanel_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ResultPanel.MouseMove
        If _ResultX = -1 Then Exit Sub
        If ResultWidth > ResultPanel.Width Then
            If e.X - _ResultX > 0 Then
                If _ResultOffset + e.X - _ResultX <= ResultWidth - ResultPanel.Width Then
                    _ResultOffset += (e.X - _ResultX)
                Else
                    _ResultOffset = ResultWidth - ResultPanel.Width
                End If
                _ResultX = e.X
                ResultDraw()
            Else
                If _ResultOffset + e.X - _ResultX >= 0 Then
                    _ResultOffset += (e.X - _ResultX)
                Else
                    _ResultOffset = 0
                End If
                _ResultX = e.X
                ResultDraw()
            End If
        End If
    End Sub
    Private Sub ResultPanel_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ResultPanel.MouseUp
        _ResultX = -1
    End Sub
    ''' <summary>
    ''' Expands the two-character "_" codes in Computer's text into readable names, for display
    ''' only. Formula itself and the copy menu keep the codes. String.Replace is case-sensitive, so
    ''' "_S" and "_s" map to different names.
    ''' </summary>
    Private Function FormulaShow() As String
        Dim Out As String = Formula
        Out = Out.Replace("_S", "Sin")
        Out = Out.Replace("_C", "Cos")
        Out = Out.Replace("_T", "Tan")
        Out = Out.Replace("_s", "ArcSin")
        Out = Out.Replace("_c", "ArcCos")
        Out = Out.Replace("_t", "ArcTan")
        Out = Out.Replace("_b", "Sinh")
        Out = Out.Replace("_n", "Cosh")
        Out = Out.Replace("_m", "Tanh")
        Out = Out.Replace("_L", "Log")
        Out = Out.Replace("_l", "Ln")
        Out = Out.Replace("_G", "√")
        Out = Out.Replace("_S", "Sin")
        Out = Out.Replace("_C", "Cos")
        Out = Out.Replace("_T", "Tan")
        Out = Out.Replace("_A", "Abs")
        Out = Out.Replace("_p", "Ceil")
        Out = Out.Replace("_P", "Floor")
        Out = Out.Replace("_r", "Round")
        Out = Out.Replace("_R", "Rnd")
        Return Out
    End Function
    ''' <summary>
    ''' Also called from the MoveDraw thread, and skipped once quitting has begun or while Tools.Load
    ''' has not yet made the keys. Only buttons that overlap the visible area at the current offset
    ''' are drawn.
    ''' </summary>
    Private Sub ToolsDraw()
        If IsQuiting Or Tools.Toolscollection Is Nothing Then Exit Sub
        ' The whole keypad is composed in one bitmap and then copied to the panel in a single
        ' DrawImage call.
        Using ToolsImage As New Bitmap(CInt(Tools.ToolsPanelWidth), CInt(Tools.ToolsPanelHeight))
            Using ToolsGraphic As Graphics = Graphics.FromImage(ToolsImage)
                ToolsGraphic.Clear(Config.BackColor)
                For Each Item As Button In Tools.Toolscollection.Where(Function(button As Button) button.Location.Y + button.Height + _ToolsOffset > 0 And button.Location.Y + _ToolsOffset < Tools.ToolsPanelHeight)
                    ToolsGraphic.DrawImage(Item.Image, Item.Location.X, Item.Location.Y + _ToolsOffset)
                Next
            End Using
            Using Graphics As Graphics = ToolsPanel.CreateGraphics
                Graphics.DrawImage(ToolsImage, 0, 0)
            End Using
        End Using
    End Sub
    ''' <summary>
    ''' The vertical shift applied to every key: 0 when the keypad is in front, minus
    ''' ToolsPanelHeight when it is slid out. It is written by the mouse handlers and by the slide
    ''' threads.
    ''' </summary>
    Private _ToolsOffset As Integer
    ''' <summary>
    ''' The resting position last reached. The slide threads set it only when their animation
    ''' finishes.
    ''' </summary>
    Private _Front As Boolean
    ''' <summary>
    ''' The pointer y last used for sliding, or -1 when no press is active.
    ''' </summary>
    Private _ToolsY As Integer
    ''' <summary>
    ''' The key under the pointer at MouseDown, or Nothing if the press missed every key.
    ''' </summary>
    Private _ToolsButton As Button
    ''' <summary>
    ''' Set when a release starts a slide to the other position, so that release does not also count
    ''' as a key click.
    ''' </summary>
    Private _ToolsFlip As Boolean
    ''' <summary>
    ''' The pointer y at MouseDown. It is compared with Config.SlideDelay to start sliding and with
    ''' twice the key height for AutoSlide swipes.
    ''' </summary>
    Private _ToolsMoveStart As Integer
    ''' <summary>
    ''' Hit-tests the keys at their offset positions with inclusive edges. The first key in the
    ''' collection wins on a shared edge. Only the pressed key is redrawn, in its pressed look.
    ''' </summary>
    Private Sub Tools_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ToolsPanel.MouseDown
        _ToolsY = e.Y
        _ToolsMoveStart = e.Y
        _ToolsButton = Tools.Toolscollection.Where(Function(button As Button) button.Location.X <= e.X And button.Location.X + button.Width >= e.X And button.Location.Y + _ToolsOffset <= e.Y And button.Location.Y + button.Height + _ToolsOffset >= e.Y).FirstOrDefault
        _ToolsFlip = False
        If _ToolsButton Is Nothing Then Exit Sub
        _ToolsButton.Down()
        _ToolsButton.Draw()
        Tools_DrawButton(_ToolsButton)
    End Sub
    Private Sub Tools_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ToolsPanel.MouseMove
        If IsQuiting Then Exit Sub
        ' Ignored while a slide animation runs or no press is active.
        If _ToolsY = -1 Or _MoveStop = False Then Exit Sub
        ' Sliding starts only once the pointer is SlideDelay pixels from the press point. _ToolsY
        ' is not updated before then, so the first step includes the whole distance moved.
        If Math.Abs(_ToolsMoveStart - e.Y) >= Config.SlideDelay Then
            If e.Y - _ToolsY > 0 Then
                ' The offset is clamped to the range from minus the panel height to 0. For
                ' example, offset -10 plus a 30 px drag down gives 0, not 20.
                If _ToolsOffset + e.Y - _ToolsY <= 0 Then
                    _ToolsOffset += (e.Y - _ToolsY)
                Else
                    _ToolsOffset = 0
                End If
                _ToolsY = e.Y
                ToolsDraw()
            Else
                If _ToolsOffset + e.Y - _ToolsY >= -Tools.ToolsPanelHeight Then
                    _ToolsOffset += (e.Y - _ToolsY)
                Else
                    _ToolsOffset = -Tools.ToolsPanelHeight
                End If
                _ToolsY = e.Y
                ToolsDraw()
            End If
        End If
        ' When the pointer leaves the pressed key, it is drawn released. Coming back onto it does
        ' not press it again.
        If _ToolsButton IsNot Nothing Then
            If Not _ToolsButton Is Tools.Toolscollection.Where(Function(button As Button) button.Location.X <= e.X And button.Location.X + button.Width >= e.X And button.Location.Y + _ToolsOffset <= e.Y And button.Location.Y + button.Height + _ToolsOffset >= e.Y).FirstOrDefault Then
                _ToolsButton.Out()
                _ToolsButton.Draw()
                Tools_DrawButton(_ToolsButton)
            End If
        End If
    End Sub
    ''' <summary>
    ''' The key's look is restored before anything else. Releases during an animation do nothing
    ''' further.
    ''' </summary>
    Private Sub Tools_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ToolsPanel.MouseUp
        If IsQuiting Then Exit Sub
        _ToolsY = -1
        If _ToolsButton IsNot Nothing Then
            _ToolsButton.Up()
            _ToolsButton.Draw()
            Tools_DrawButton(_ToolsButton)
        End If
        If _MoveStop = False Then Exit Sub
        ' Snaps to a resting position. From the front, a drag of more than SlidePixels moves the
        ' keypad to the back, and a shorter one returns it to 0. From the back, the rule is
        ' mirrored. With SlidePixels 50, a front keypad released at -60 slides out, and one
        ' released at -40 returns.
        If _Front Then
            If _ToolsOffset < -Config.SlidePixels Then
                Tools_MoveToBack()
                _ToolsFlip = True
            ElseIf _ToolsOffset <> 0 Then
                Tools_MoveToFront()
            End If
        Else
            If _ToolsOffset > -Tools.ToolsPanelHeight + Config.SlidePixels Then
                Tools_MoveToFront()
                _ToolsFlip = True
            ElseIf _ToolsOffset <> -Tools.ToolsPanelHeight Then
                Tools_MoveToBack()
            End If
        End If
        If _ToolsButton Is Nothing Then Exit Sub
        If _ToolsFlip Then Exit Sub
        ' A click needs the release to land on the key that was pressed. With AutoSlide on, the
        ' keypad then returns to the position set by DefaultUp.
        If _ToolsButton Is Tools.Toolscollection.Where(Function(button As Button) button.Location.X <= e.X And button.Location.X + button.Width >= e.X And button.Location.Y + _ToolsOffset <= e.Y And button.Location.Y + button.Height + _ToolsOffset >= e.Y).FirstOrDefault Then
            _ToolsButton.Click()
            If Config.AutoSlide And _MoveStop Then
                If Config.DefaultUp And Not _Front Then
                    Tools_MoveToFront()
                ElseIf Not Config.DefaultUp And _Front Then
                    Tools_MoveToBack()
                End If
            End If
        Else
            ' Released away from the key, a swipe of more than two key heights toward the default
            ' side still clicks the pressed key while the keypad is away from its default
            ' position.
            If Config.AutoSlide Then
                If Config.DefaultUp And Not _Front And e.Y - _ToolsMoveStart < -Tools.ButtonSize.Height * 2 Then
                    _ToolsButton.Click()
                ElseIf Not Config.DefaultUp And _Front And e.Y - _ToolsMoveStart > Tools.ButtonSize.Height * 2 Then
                    _ToolsButton.Click()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Draws one key image straight onto the panel at its offset position, without clearing the
    ''' panel, for press feedback.
    ''' </summary>
    Private Sub Tools_DrawButton(ByVal Button As Button)
        Using ToolsGraphic As Graphics = ToolsPanel.CreateGraphics
            ToolsGraphic.DrawImage(Button.Image, Button.Location.X, Button.Location.Y + _ToolsOffset)
        End Using
    End Sub
    ''' <summary>
    ''' False from the start of a slide until 250 ms after it ends. Only the MoveStop thread sets it
    ''' back to True.
    ''' </summary>
    Private _MoveStop As Boolean
    Private _MoveDraw As Threading.Thread
    ''' <summary>
    ''' _MoveStop is cleared before MoveDraw starts, because MoveDraw's loop ends as soon as it sees
    ''' the flag True. One thread moves the offset while the other repaints.
    ''' </summary>
    Private Sub Tools_MoveToFront()
        _MoveStop = False
        Dim Thread As New Threading.Thread(AddressOf MoveToFront)
        _MoveDraw = New Threading.Thread(AddressOf MoveDraw)
        _MoveDraw.Start()
        Thread.Start()
    End Sub
    ''' <summary>
    ''' Moves 4 px per step with a 1 ms sleep between steps. Any overshoot is corrected to exactly
    ''' 0, for example -6, -2, 2, then 0. _Front changes only after MoveStop has been started.
    ''' </summary>
    Private Sub MoveToFront()
        While _ToolsOffset < 0
            _ToolsOffset += 4
            Threading.Thread.Sleep(1)
        End While
        _ToolsOffset = 0
        Dim Thread As New Threading.Thread(AddressOf MoveStop)
        Thread.Start()
        _Front = True
    End Sub
    Private Sub Tools_MoveToBack()
        _MoveStop = False
        Dim Thread As New Threading.Thread(AddressOf MoveToBack)
        _MoveDraw = New Threading.Thread(AddressOf MoveDraw)
        _MoveDraw.Start()
        Thread.Start()
    End Sub
    ''' <summary>
    ''' The mirror of MoveToFront: it steps down by 4 px until it reaches minus the panel height,
    ''' then snaps to that value.
    ''' </summary>
    Private Sub MoveToBack()
        While _ToolsOffset > -Tools.ToolsPanelHeight
            _ToolsOffset -= 4
            Threading.Thread.Sleep(1)
        End While
        _ToolsOffset = -Tools.ToolsPanelHeight
        Dim Thread As New Threading.Thread(AddressOf MoveStop)
        Thread.Start()
        _Front = False
    End Sub
    ''' <summary>
    ''' Repaints every 25 ms until _MoveStop turns True. Because MoveStop waits 250 ms first, the
    ''' final offset is drawn several times before the loop ends.
    ''' </summary>
    Private Sub MoveDraw()
        While _MoveStop = False
            ToolsDraw()
            Threading.Thread.Sleep(25)
        End While
    End Sub
    ''' <summary>
    ''' Holds off new keypad drags for 250 ms after the keypad arrives.
    ''' </summary>
    Private Sub MoveStop()
        Threading.Thread.Sleep(250)
        _MoveStop = True
    End Sub
    ''' <summary>
    ''' Each panel draws through CreateGraphics outside Paint, so Paint simply redraws from the
    ''' current state.
    ''' </summary>
    Private Sub ToolsPanel_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles ToolsPanel.Paint
        ToolsDraw()
    End Sub
    Private Sub FormulaPanel_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles FormulaPanel.Paint
        FormulaDraw()
    End Sub
    Private Sub ResultPanel_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles ResultPanel.Paint
        ResultDraw()
    End Sub
    ''' <summary>
    ''' Draws the help screen on the form itself, where it shows while Help hides the panels.
    ''' Vertical positions scale with screen width over 480, so on a 240 px wide screen "Help:" is
    ''' drawn at y 115.
    ''' </summary>
    Private Sub Main_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        Using Graphics As Graphics = Me.CreateGraphics
            Dim Font As New Font(Config.FontName, 20)
            Dim Font2 As New Font(Config.FontName, 9)
            Dim Size As SizeF = Graphics.MeasureString("Calc HD", Font)
            Dim Brush As New SolidBrush(Config.FontColor)
            Graphics.DrawString("Calc HD", Font, Brush, (Windows.Forms.Screen.PrimaryScreen.Bounds.Width - Size.Width) / 2, 0)
            Font = New Font("Tahoma", 12)
            Graphics.DrawString("Author:Lorsanex", Font, Brush, 0, 80 * (Windows.Forms.Screen.PrimaryScreen.Bounds.Width / 480))
            Graphics.DrawString("Website:http://www.lorsanex.example", Font, Brush, 0, 130 * (Windows.Forms.Screen.PrimaryScreen.Bounds.Width / 480))
            Graphics.DrawString("Version:" & System.Reflection.Assembly.GetExecutingAssembly.GetName.Version.ToString, Font, Brush, 0, 180 * (Windows.Forms.Screen.PrimaryScreen.Bounds.Width / 480))
            Graphics.DrawString("Help:", Font, Brush, 0, 230 * (Windows.Forms.Screen.PrimaryScreen.Bounds.Width / 480))
            Graphics.DrawString("- Press buttons to input a formula", Font2, Brush, 0, 280 * (Windows.Forms.Screen.PrimaryScreen.Bounds.Width / 480))
            Graphics.DrawString("- Sliding buttons to change functions", Font2, Brush, 0, 320 * (Windows.Forms.Screen.PrimaryScreen.Bounds.Width / 480))
            Graphics.DrawString("- Press ""←"" to backspace", Font2, Brush, 0, 360 * (Windows.Forms.Screen.PrimaryScreen.Bounds.Width / 480))
            Graphics.DrawString("- Press ""CE"" to reset calculator", Font2, Brush, 0, 400 * (Windows.Forms.Screen.PrimaryScreen.Bounds.Width / 480))
            Graphics.DrawString("- You can slide formula or result", Font2, Brush, 0, 440 * (Windows.Forms.Screen.PrimaryScreen.Bounds.Width / 480))
            Graphics.DrawString("- Long press on formula or result to copy", Font2, Brush, 0, 480 * (Windows.Forms.Screen.PrimaryScreen.Bounds.Width / 480))
            Size = Graphics.MeasureString("Touch screen to continue", Font)
            Graphics.DrawString("Touch screen to continue", Font, Brush, (Windows.Forms.Screen.PrimaryScreen.Bounds.Width - Size.Width) / 2, Windows.Forms.Screen.PrimaryScreen.Bounds.Height - Size.Height)
        End Using
    End Sub
    Private Sub ResultCopyMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ResultCopyMenuItem.Click
        ' Copies the answer without its "=" prefix, or the pending digits as they are.
        If Result.StartsWith("=") Then
            Clipboard.SetDataObject(Result.Substring(1))
        Else
            Clipboard.SetDataObject(Result)
        End If
    End Sub
    Private Sub FormulaCopyMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FormulaCopyMenuItem.Click
        ' Copies the raw expression text with its "_" codes, not the expanded display form.
        Clipboard.SetDataObject(Computer.ToString)
    End Sub
    ''' <summary>
    ''' Unlike CE, this leaves Result, whether pending digits or a shown answer, untouched.
    ''' </summary>
    Private Sub ClearMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ClearMenuItem.Click
        Computer.Clear()
        bc = 0
        Formula = Computer.ToString
    End Sub
    ''' <summary>
    ''' Acts only while an answer is shown. Afterwards Result is emptied, so the next key works on
    ''' the changed expression instead of replacing it.
    ''' </summary>
    Private Sub InsideBracketMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles InsideBracketMenuItem.Click
        If Result.StartsWith("=") Then
            Computer.InsideBracket()
            Formula = Computer.ToString
            Result = ""
        End If
    End Sub
    ''' <summary>
    ''' Appends LastAnswer as a number without committing pending digits or checking the last item.
    ''' Before any "=", LastAnswer is 0.
    ''' </summary>
    Private Sub AddLastAnswerMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddLastAnswerMenuItem.Click
        Try
            Computer.Add(LastAnswer)
            Formula = Computer.ToString
        Catch ex As Exception

        End Try
    End Sub
End Class
