' Loads the calculator settings from CalcConfig.xml beside the executable into module-wide fields
' that Button.Draw and other code read. If the file is absent, a default document is written first
' and then read back through the same parsing. Each setting is read in its own Try; on failure a
' message names the setting, Application.Exit is requested and Load returns, leaving any later
' settings at their type defaults. Load must therefore run before any button is drawn.
Imports System.IO
Imports System.Xml

Module Config
    ''' <summary>
    ''' Only FontName has an initial value; every other field stays zero, False or an empty colour
    ''' until Load sets it.
    ''' </summary>
    Public FontName As String = "Tahoma", MaxDecimal As Integer, SlidePixels As Integer, SlideDelay As Integer, BackColor As Color, FontColor As Color, NumColor As Color, FuncColor As Color, EquColor As Color _
    , ButtonDown As Color, SpecialPercent As Boolean, DefaultUp As Boolean, AutoSlide As Boolean

    Sub Load()
        ' The file name is joined to the assembly directory with a hard-coded backslash.
        Dim XmlConfig As New XmlDocument, ConfigPath As String = IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location) & "\CalcConfig.xml"
        If Not File.Exists(ConfigPath) Then
            ' The default document has root CalcHD with one child per setting. Numbers are
            ' converted implicitly to text such as "1", and colours are stored as space-separated
            ' red, green and blue values.
            XmlConfig.AppendChild(XmlConfig.CreateXmlDeclaration("1.0", "utf-8", vbNullString))
            XmlConfig.AppendChild(XmlConfig.CreateElement("CalcHD"))
            Dim XmlNode As XmlElement = XmlConfig.CreateElement("DefaultUp")
            XmlNode.InnerText = 1
            XmlConfig.DocumentElement.AppendChild(XmlNode)
            XmlNode = XmlConfig.CreateElement("AutoSlide")
            XmlNode.InnerText = 1
            XmlConfig.DocumentElement.AppendChild(XmlNode)
            XmlNode = XmlConfig.CreateElement("MaxDecimal")
            XmlNode.InnerText = 4
            XmlConfig.DocumentElement.AppendChild(XmlNode)
            XmlNode = XmlConfig.CreateElement("SlidePixels")
            XmlNode.InnerText = 64
            XmlConfig.DocumentElement.AppendChild(XmlNode)
            XmlNode = XmlConfig.CreateElement("SlideDelay")
            XmlNode.InnerText = 16
            XmlConfig.DocumentElement.AppendChild(XmlNode)
            XmlNode = XmlConfig.CreateElement("SpecialPercent")
            XmlNode.InnerText = 0
            XmlConfig.DocumentElement.AppendChild(XmlNode)
            XmlNode = XmlConfig.CreateElement("FontName")
            XmlNode.InnerText = "Tahoma"
            XmlConfig.DocumentElement.AppendChild(XmlNode)
            XmlNode = XmlConfig.CreateElement("BackColor")
            XmlNode.InnerText = "0 0 0"
            XmlConfig.DocumentElement.AppendChild(XmlNode)
            XmlNode = XmlConfig.CreateElement("FontColor")
            XmlNode.InnerText = "255 255 255"
            XmlConfig.DocumentElement.AppendChild(XmlNode)
            XmlNode = XmlConfig.CreateElement("NumButton")
            XmlNode.InnerText = "32 32 32"
            XmlConfig.DocumentElement.AppendChild(XmlNode)
            XmlNode = XmlConfig.CreateElement("FuncButton")
            XmlNode.InnerText = "80 80 80"
            XmlConfig.DocumentElement.AppendChild(XmlNode)
            XmlNode = XmlConfig.CreateElement("EquButton")
            XmlNode.InnerText = "255 165 0"
            XmlConfig.DocumentElement.AppendChild(XmlNode)
            XmlNode = XmlConfig.CreateElement("ButtonDown")
            XmlNode.InnerText = "0 0 0"
            XmlConfig.DocumentElement.AppendChild(XmlNode)
            ' The defaults are saved and not used directly, so the code below always parses a
            ' file.
            XmlConfig.Save(ConfigPath)
        End If
        Try
            ' Only malformed XML or an unreadable file fails here. A missing element shows up
            ' below, because SelectSingleNode then returns Nothing.
            XmlConfig.Load(ConfigPath)
        Catch ex As Exception
            MsgBox("Config Error:Format error," & ex.Message, , "Config Error")
            Application.Exit()
            Exit Sub
        End Try
        Try
            ' Comparing the text to 1 converts it to a number, so "1" and "1.0" give True, any
            ' other number gives False, and non-numeric text throws and is reported.
            If XmlConfig.DocumentElement.SelectSingleNode("DefaultUp").InnerText = 1 Then
                DefaultUp = True
            Else
                DefaultUp = False
            End If
        Catch
            MsgBox("Config Error:DefaultUp", , "Config Error")
            Application.Exit()
            Exit Sub
        End Try
        Try
            If XmlConfig.DocumentElement.SelectSingleNode("AutoSlide").InnerText = 1 Then
                AutoSlide = True
            Else
                AutoSlide = False
            End If
        Catch
            MsgBox("Config Error:AutoSlide", , "Config Error")
            Application.Exit()
            Exit Sub
        End Try
        Try
            ' The text is converted implicitly to Integer, so "4.6" becomes 5 and non-numeric text
            ' throws. The explicit throw also sends negative values to the same error message.
            MaxDecimal = XmlConfig.DocumentElement.SelectSingleNode("MaxDecimal").InnerText
            If MaxDecimal < 0 Then Throw New Exception
        Catch ex As Exception
            MsgBox("Config Error:MaxDecimal", , "Config Error")
            Application.Exit()
            Exit Sub
        End Try
        Try
            ' Unlike MaxDecimal, SlidePixels and SlideDelay have no range check, so zero or
            ' negative values are accepted.
            SlidePixels = XmlConfig.DocumentElement.SelectSingleNode("SlidePixels").InnerText
        Catch ex As Exception
            MsgBox("Config Error:SlidePixels", , "Config Error")
            Application.Exit()
            Exit Sub
        End Try
        Try
            SlideDelay = XmlConfig.DocumentElement.SelectSingleNode("SlideDelay").InnerText
        Catch ex As Exception
            MsgBox("Config Error:SlideDelay", , "Config Error")
            Application.Exit()
            Exit Sub
        End Try
        Try
            If XmlConfig.DocumentElement.SelectSingleNode("SpecialPercent").InnerText = 1 Then
                SpecialPercent = True
            Else
                SpecialPercent = False
            End If
        Catch
            MsgBox("Config Error:SpecialPercent", , "Config Error")
            Application.Exit()
            Exit Sub
        End Try
        Try
            FontName = XmlConfig.DocumentElement.SelectSingleNode("FontName").InnerText
            ' Building and discarding a Font means any exception from this name surfaces during
            ' loading instead of inside Button.Draw.
            Dim testFont As New Font(FontName, 10)
            testFont.Dispose()
        Catch
            MsgBox("Config Error:FontName", , "Config Error")
            Application.Exit()
            Exit Sub
        End Try
        Try
            ' The text is split on single spaces and its first three parts go to FromArgb, so "0 0
            ' 0" gives black. Fewer than three parts, a doubled space that leaves an empty part,
            ' or a value outside 0 to 255 throws. Parts after the third are ignored.
            Dim rgbStr() As String = XmlConfig.DocumentElement.SelectSingleNode("BackColor").InnerText.Split(" ")
            BackColor = Color.FromArgb(rgbStr(0), rgbStr(1), rgbStr(2))
        Catch ex As Exception
            MsgBox("Config Error:BackButtonColor", , "Config Error")
            Application.Exit()
            Exit Sub
        End Try
        Try
            Dim rgbStr() As String = XmlConfig.DocumentElement.SelectSingleNode("FontColor").InnerText.Split(" ")
            FontColor = Color.FromArgb(rgbStr(0), rgbStr(1), rgbStr(2))
        Catch ex As Exception
            MsgBox("Config Error:FontColor", , "Config Error")
            Application.Exit()
            Exit Sub
        End Try
        Try
            Dim rgbStr() As String = XmlConfig.DocumentElement.SelectSingleNode("NumButton").InnerText.Split(" ")
            NumColor = Color.FromArgb(rgbStr(0), rgbStr(1), rgbStr(2))
        Catch ex As Exception
            MsgBox("Config Error:NumButton", , "Config Error")
            Application.Exit()
            Exit Sub
        End Try
        Try
            Dim rgbStr() As String = XmlConfig.DocumentElement.SelectSingleNode("FuncButton").InnerText.Split(" ")
            FuncColor = Color.FromArgb(rgbStr(0), rgbStr(1), rgbStr(2))
        Catch ex As Exception
            MsgBox("Config Error:FuncButton", , "Config Error")
            Application.Exit()
            Exit Sub
        End Try
        Try
            Dim rgbStr() As String = XmlConfig.DocumentElement.SelectSingleNode("EquButton").InnerText.Split(" ")
            EquColor = Color.FromArgb(rgbStr(0), rgbStr(1), rgbStr(2))
        Catch ex As Exception
            MsgBox("Config Error:EquButton", , "Config Error")
            Application.Exit()
            Exit Sub
        End Try
        Try
            ' This is the fill Button.Draw uses while a button is pressed. The default, 0 0 0,
            ' matches the default BackColor.
            Dim rgbStr() As String = XmlConfig.DocumentElement.SelectSingleNode("ButtonDown").InnerText.Split(" ")
            ButtonDown = Color.FromArgb(rgbStr(0), rgbStr(1), rgbStr(2))
        Catch ex As Exception
            MsgBox("Config Error:ButtonDown", , "Config Error")
            Application.Exit()
            Exit Sub
        End Try
    End Sub

End Module
