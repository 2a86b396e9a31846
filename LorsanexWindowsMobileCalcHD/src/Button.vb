' A fixed-size button that paints itself into its own bitmap and turns press, release, leave and
' click calls into events. Draw reads the shared FontName, FontColor and ButtonDown settings from
' Config and the size from Tools.ButtonFont, so Config.Load must run first. Down, Up and Out only
' change the pressed flag, so the caller must call Draw afterwards and then copy Image to the
' screen at Location.
Imports System.Drawing

Public Class Button
    Public Event MouseClick(ByVal sender As Button)
    Public Event MouseDown()
    Public Event MouseUp()
    Public Event MouseOut()

    ''' <summary>
    ''' Repaints the whole bitmap, filling it with ButtonDown while pressed and with Color
    ''' otherwise, then centres the text. For example, with Width 116 and text measuring 20 wide, x
    ''' = (116 - 20) / 2 = 48.
    ''' </summary>
    Public Sub Draw()
        Using g As Graphics = Graphics.FromImage(_Image), Font As New Font(FontName, Tools.ButtonFont), Brush As New SolidBrush(FontColor)
            If _Down = True Then
                g.Clear(ButtonDown)
            Else
                g.Clear(_Color)
            End If
            Dim b As SizeF = g.MeasureString(Text, Font)
            g.DrawString(Text, Font, Brush, (Width - b.Width) / 2, (Height - b.Height) / 2)
        End Using
    End Sub
    ''' <summary>
    ''' Passes itself so one handler can serve many buttons and tell them apart.
    ''' </summary>
    Public Sub Click()
        If Enabled = True Then
            RaiseEvent MouseClick(Me)
        End If
    End Sub
    ''' <summary>
    ''' Meant for a pointer that leaves without releasing. A disabled button ignores this, so a
    ''' button disabled while pressed keeps drawing as pressed.
    ''' </summary>
    Public Sub Out()
        If Enabled = True Then
            RaiseEvent MouseOut()
            _Down = False
        End If
    End Sub
    Public Sub Down()
        If Enabled = True Then
            RaiseEvent MouseDown()
            _Down = True
        End If
    End Sub
    Public Sub Up()
        If Enabled = True Then
            RaiseEvent MouseUp()
            _Down = False
        End If
    End Sub

    Private _Down As Boolean = False
    Private _Image As Bitmap
    Private _Color As Color
    Private _Text As String
    ''' <summary>
    ''' The default 116 by 96 size is the size of the bitmap the constructor creates.
    ''' </summary>
    Private _Width As Integer = 116
    Private _Height As Integer = 96
    Private _Enabled As Boolean = True
    Private _Location As Point
    Public ReadOnly Property Image() As Bitmap
        Get
            Return _Image
        End Get
    End Property
    Public Sub New()
        _Image = New Bitmap(_Width, _Height)
    End Sub
    Public Property Color() As Drawing.Color
        Get
            Return _Color
        End Get
        Set(ByVal value As Drawing.Color)
            _Color = value
        End Set
    End Property
    Public Property Text() As String
        Get
            Return _Text
        End Get
        Set(ByVal value As String)
            _Text = value
        End Set
    End Property
    ''' <summary>
    ''' Changing the size replaces the bitmap, which loses the old drawing and disposes any Image
    ''' reference a caller kept, so Draw must run again.
    ''' </summary>
    Public Property Width() As Integer
        Get
            Return _Width
        End Get
        Set(ByVal value As Integer)
            _Width = value
            _Image.Dispose()
            _Image = New Bitmap(_Width, _Height)
        End Set
    End Property
    Public Property Height() As Integer
        Get
            Return _Height
        End Get
        Set(ByVal value As Integer)
            _Height = value
            _Image.Dispose()
            _Image = New Bitmap(_Width, _Height)
        End Set
    End Property
    ''' <summary>
    ''' Sets both dimensions before allocating once, rather than making two bitmaps as separate
    ''' Width and Height changes would.
    ''' </summary>
    Public Property Size() As Drawing.Size
        Get
            Return New Size(Width, Height)
        End Get
        Set(ByVal value As Drawing.Size)
            _Width = value.Width
            _Height = value.Height
            _Image.Dispose()
            _Image = New Bitmap(_Width, _Height)
        End Set
    End Property
    Public Property Enabled() As Boolean
        Get
            Return _Enabled
        End Get
        Set(ByVal value As Boolean)
            _Enabled = value
        End Set
    End Property
    Public Property Location() As Point
        Get
            Return _Location
        End Get
        Set(ByVal value As Point)
            _Location = value
        End Set
    End Property
End Class
