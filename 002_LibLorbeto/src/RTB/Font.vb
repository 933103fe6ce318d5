' Holds a font's name, point size and style flags as plain fields for the RTF code. SizeInPoints
' is a second name for Size. The second constructor copies an existing font's name and size but
' takes a new style.
Option Strict Off
Option Explicit On
Namespace RTB
Public Class Font
    Public Size As Single
    Public Name As String
    Public Style As System.Drawing.FontStyle

    Public Property SizeInPoints() As Single
        Get
            Return Size
        End Get
        Set(ByVal Value As Single)
            Size = Value
        End Set
    End Property

    ''' <summary>
    ''' Each style property masks Style with its own flag and returns a FontStyle, not a Boolean. It
    ''' gives that flag when set and Regular (zero) when not: for Style = Bold Or Italic, Bold
    ''' returns Bold and Underline returns Regular.
    ''' </summary>
    Public ReadOnly Property Bold() As System.Drawing.FontStyle
        Get
            Return Style And System.Drawing.FontStyle.Bold
        End Get
    End Property

    Public ReadOnly Property Italic() As System.Drawing.FontStyle
        Get
            Return Style And System.Drawing.FontStyle.Italic
        End Get
    End Property

    Public ReadOnly Property Underline() As System.Drawing.FontStyle
        Get
            Return Style And System.Drawing.FontStyle.Underline
        End Get
    End Property

    Public ReadOnly Property Strikeout() As System.Drawing.FontStyle
        Get
            Return Style And System.Drawing.FontStyle.Strikeout
        End Get
    End Property

    Public Sub New(ByVal FontName As String, ByVal FontSize As Single)
        MyBase.New()
        Size = FontSize
        Name = FontName
        Style = Drawing.FontStyle.Regular
    End Sub

    Public Sub New(ByVal Font As Font, ByVal fontstyle As Drawing.FontStyle)
        MyBase.New()
        Size = Font.Size
        Name = Font.Name
        Style = fontstyle

    End Sub
End Class
End Namespace
