' Supplies a fixed palette of named colours and helpers that derive a lighter or darker shade from
' a given colour. MakeContrast and DimOrBrighten choose the direction from GetBrightness, the HSL
' lightness from 0 to 1, while Darken and Lighten shift in a fixed direction. All four move red,
' green and blue by the same amount through Adjust, which clamps each channel to 0..255. Each
' builds its result with FromArgb(r, g, b), so the result is always opaque.
Imports System.Drawing

Namespace cColours
Public Module modColours

    Public BlackInk As Color = Color.Black
    Public RedInk As Color = Color.FromArgb(255, 0, 0)
    Public DarkRedInk As Color = Color.FromArgb(192, 0, 0)
    Public BlueInk As Color = Color.FromArgb(0, 0, 255)
    Public GreyInk As Color = Color.FromArgb(128, 128, 128)
    Public FaintGreyInk As Color = Color.FromArgb(248, 248, 248)
    Public LightGreyInk As Color = Color.FromArgb(192, 192, 192)
    Public PaleGreyInk As Color = Color.FromArgb(240, 240, 240)
    Public DarkGreyInk As Color = Color.FromArgb(40, 40, 40)
    Public MidBlueInk As Color = Color.FromArgb(0, 204, 238)
    Public TurquoiseInk As Color = Color.FromArgb(0, 170, 221)
    Public PaleOrangeInk As Color = Color.FromArgb(255, 170, 51)
    Public LightRed As Color = Color.FromArgb(255, 140, 140)
    Public PurpleInk As Color = Color.FromArgb(128, 0, 128)
    Public LightBlueInk As Color = Color.FromArgb(0, 255, 255)
    Public OrangeInk As Color = Color.FromArgb(255, 128, 0)
    Public WhiteInk As Color = Color.White
    Public BrownInk As Color = Color.FromArgb(128, 64, 0)
    Public GreenInk As Color = Color.FromArgb(0, 176, 0)
    Public DarkGreenInk As Color = Color.FromArgb(0, 128, 0)
    Public PaleGreenInk As Color = Color.FromArgb(128, 255, 128)

    ''' <summary>
    ''' In the GreyN series the channel value falls steadily as N rises, from 255 at Grey0 down to 0
    ''' at Grey100.
    ''' </summary>
    Public Grey100 As Color = Color.FromArgb(0, 0, 0)
    Public Grey95 As Color = Color.FromArgb(8, 8, 8)
    Public Grey90 As Color = Color.FromArgb(24, 24, 24)
    Public Grey85 As Color = Color.FromArgb(37, 37, 37)
    Public Grey80 As Color = Color.FromArgb(50, 50, 50)
    Public Grey75 As Color = Color.FromArgb(63, 63, 63)
    Public Grey70 As Color = Color.FromArgb(77, 77, 77)
    Public Grey65 As Color = Color.FromArgb(90, 90, 90)
    Public Grey60 As Color = Color.FromArgb(103, 103, 103)
    Public Grey55 As Color = Color.FromArgb(115, 115, 115)
    Public Grey50 As Color = Color.FromArgb(128, 128, 128)
    Public Grey45 As Color = Color.FromArgb(141, 141, 141)
    Public Grey40 As Color = Color.FromArgb(154, 154, 154)
    Public Grey35 As Color = Color.FromArgb(167, 167, 167)
    Public Grey30 As Color = Color.FromArgb(180, 180, 180)
    Public Grey25 As Color = Color.FromArgb(193, 193, 193)
    Public Grey20 As Color = Color.FromArgb(206, 206, 206)
    Public Grey15 As Color = Color.FromArgb(218, 218, 218)
    Public Grey10 As Color = Color.FromArgb(230, 230, 230)
    Public Grey5 As Color = Color.FromArgb(242, 242, 242)
    Public Grey0 As Color = Color.FromArgb(255, 255, 255)

    Public YellowInk As Color = Color.FromArgb(255, 255, 0)
    Public DarkYellowInk As Color = Color.FromArgb(96, 96, 0)
    Public PinkInk As Color = Color.FromArgb(255, 192, 255)
    Public PastelRed As Color = Color.FromArgb(255, 192, 192)
    Public PastelOrange As Color = Color.FromArgb(255, 208, 0)
    Public PastelYellow As Color = Color.FromArgb(255, 255, 192)
    Public PastelGreen As Color = Color.FromArgb(192, 255, 192)
    Public PastelCyan As Color = Color.FromArgb(192, 255, 255)
    Public PastelBlue As Color = Color.FromArgb(192, 192, 255)
    Public PastelPurple As Color = Color.FromArgb(255, 192, 255)


    Public FaintGreen As Color = Color.FromArgb(225, 252, 222)
    Public FaintRed As Color = Color.FromArgb(255, 246, 243)

    ''' <summary>
    ''' Shifts every channel by 100 away from the colour's lightness. For example, (200,200,200) has
    ''' brightness about 0.78 and becomes (100,100,100), while (30,30,30) at about 0.12 becomes
    ''' (130,130,130). A brightness of exactly 0.5 counts as light.
    ''' </summary>
    Function MakeContrast(ByVal C As Color) As Color
        'works on a color/background automatically
        'to give readable contrast

        Dim Adjustment As Integer
        Dim CurrentBrightness As Single = C.GetBrightness

        Try
            If CurrentBrightness >= 0.5 Then
                Adjustment = -100
            ElseIf CurrentBrightness <= 0.5 Then
                Adjustment = 100
            End If
        Catch ex As Exception
            Return C
        End Try
        Return Color.FromArgb(Adjust(C.R, Adjustment), Adjust(C.G, Adjustment), Adjust(C.B, Adjustment))

    End Function


    ''' <summary>
    ''' Adjustment outside 0..100 is replaced by 50. At or above 0.75 brightness the colour darkens
    ''' by Adjustment, and from 0.5 it darkens by twice that. At or below 0.25 it lightens by
    ''' Adjustment, and between 0.25 and 0.5 it lightens by twice that. For example, (160,160,160)
    ''' is about 0.63 bright, so Adjustment 20 darkens it by 40 to (120,120,120).
    ''' </summary>
    Function DimOrBrighten(ByVal C As Color, ByVal Adjustment As Integer) As Color
        'works on a color/background automatically
        'to give readable contrast

        Dim CurrentBrightness As Single = C.GetBrightness

        If Adjustment < 0 Or Adjustment > 100 Then Adjustment = 50

        Try
            If CurrentBrightness >= 0.75 Then
                Return Color.FromArgb(Adjust(C.R, -Adjustment), Adjust(C.G, -Adjustment), Adjust(C.B, -Adjustment))
            ElseIf CurrentBrightness >= 0.5 Then
                Return Color.FromArgb(Adjust(C.R, -Adjustment * 2), Adjust(C.G, -Adjustment * 2), Adjust(C.B, -Adjustment * 2))
            ElseIf CurrentBrightness <= 0.25 Then
                Return Color.FromArgb(Adjust(C.R, +Adjustment), Adjust(C.G, +Adjustment), Adjust(C.B, +Adjustment))
            Else
                Return Color.FromArgb(Adjust(C.R, +Adjustment * 2), Adjust(C.G, +Adjustment * 2), Adjust(C.B, +Adjustment * 2))
            End If
        Catch ex As Exception
            Return C
        End Try

    End Function


    ''' <summary>
    ''' Adjustment is not range-checked, so a negative value lightens instead. Any exception returns
    ''' C unchanged.
    ''' </summary>
    Public Function Darken(ByVal C As Color, ByVal Adjustment As Integer) As Color

        Dim CurrentBrightness As Single = C.GetBrightness

        Try
            Return Color.FromArgb(Adjust(C.R, -Adjustment), Adjust(C.G, -Adjustment), Adjust(C.B, -Adjustment))
        Catch ex As Exception
            Return C
        End Try

    End Function

    ''' <summary>
    ''' Mirror of Darken: a negative Adjustment darkens.
    ''' </summary>
    Public Function Lighten(ByVal C As Color, ByVal Adjustment As Integer) As Color

        Dim CurrentBrightness As Single = C.GetBrightness

        Try
            Return Color.FromArgb(Adjust(C.R, +Adjustment), Adjust(C.G, +Adjustment), Adjust(C.B, +Adjustment))
        Catch ex As Exception
            Return C
        End Try

    End Function

    ''' <summary>
    ''' Clamps Current + Adjustment only on the side the sign points to, which covers every case for
    ''' inputs in 0..255. For example, Adjust(30, -50) gives 0 and Adjust(200, 100) gives 255.
    ''' </summary>
    Private Function Adjust(ByVal Current As Integer, ByVal Adjustment As Integer) As Integer
        If Adjustment < 0 Then
            If Current + Adjustment < 0 Then
                Return 0
            Else
                Return Current + Adjustment
            End If
        Else
            If Current + Adjustment > 255 Then
                Return 255
            Else
                Return Current + Adjustment
            End If
        End If
    End Function
End Module
End Namespace
