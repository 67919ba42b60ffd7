Imports OpenNETCF.WindowsCE.Notification
Imports System
Imports Microsoft.VisualBasic
Imports System.Drawing
Imports System.Windows.Forms
Imports OpenNETCF.WindowsCE.PocketOutlook

Namespace Stopwatch
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

#Region "Stauff for Menu"

    ''' <summary>
    ''' Shows the colour named in dForeColor on the Panel3 preview, then copies that colour to the
    ''' foreground of the three timer labels. An unrecognised name changes nothing on the panel and
    ''' raises no error.
    ''' </summary>
    Private Sub dForeColour()
        ' Each test is a separate If with no ElseIf, so all of them run on every call. The names
        ' are all different, so at most one branch can fire, and reordering the lines does not
        ' change the result.
        If dForeColor = "AliceBlue" Then Panel3.BackColor = Color.AliceBlue
        ' Every literal is spelled exactly as the matching Color property, capital letters
        ' included. The = operator here follows the file's Option Compare setting, which defaults
        ' to Binary, so under that default "antiquewhite" or "Antiquewhite" fails every test and
        ' the panel keeps its previous colour.
        If dForeColor = "AntiqueWhite" Then Panel3.BackColor = Color.AntiqueWhite
        If dForeColor = "Aqua" Then Panel3.BackColor = Color.Aqua
        ' If dForeColor is Nothing, Visual Basic's string = operator compares it without throwing
        ' and none of these tests succeeds, so an unset choice behaves like an unknown name: the
        ' panel is left alone and the labels copy its current colour.
        If dForeColor = "Aquamarine" Then Panel3.BackColor = Color.Aquamarine
        If dForeColor = "Azure" Then Panel3.BackColor = Color.Azure
        ' Worked case: with dForeColor = "Beige", this line paints the panel Beige. The other 139
        ' tests still run but all fail, and the label assignments below then copy Beige to all
        ' three labels.
        If dForeColor = "Beige" Then Panel3.BackColor = Color.Beige
        If dForeColor = "Bisque" Then Panel3.BackColor = Color.Bisque
        If dForeColor = "Black" Then Panel3.BackColor = Color.Black
        If dForeColor = "BlanchedAlmond" Then Panel3.BackColor = Color.BlanchedAlmond
        If dForeColor = "Blue" Then Panel3.BackColor = Color.Blue
        If dForeColor = "BlueViolet" Then Panel3.BackColor = Color.BlueViolet
        If dForeColor = "Brown" Then Panel3.BackColor = Color.Brown
        If dForeColor = "BurlyWood" Then Panel3.BackColor = Color.BurlyWood
        If dForeColor = "CadetBlue" Then Panel3.BackColor = Color.CadetBlue
        If dForeColor = "Chartreuse" Then Panel3.BackColor = Color.Chartreuse
        If dForeColor = "Chocolate" Then Panel3.BackColor = Color.Chocolate
        If dForeColor = "Coral" Then Panel3.BackColor = Color.Coral
        If dForeColor = "CornflowerBlue" Then Panel3.BackColor = Color.CornflowerBlue
        If dForeColor = "Cornsilk" Then Panel3.BackColor = Color.Cornsilk
        If dForeColor = "Crimson" Then Panel3.BackColor = Color.Crimson
        If dForeColor = "Cyan" Then Panel3.BackColor = Color.Cyan
        If dForeColor = "DarkBlue" Then Panel3.BackColor = Color.DarkBlue
        If dForeColor = "DarkCyan" Then Panel3.BackColor = Color.DarkCyan
        If dForeColor = "DarkGoldenrod" Then Panel3.BackColor = Color.DarkGoldenrod
        If dForeColor = "DarkGray" Then Panel3.BackColor = Color.DarkGray
        If dForeColor = "DarkGreen" Then Panel3.BackColor = Color.DarkGreen
        If dForeColor = "DarkKhaki" Then Panel3.BackColor = Color.DarkKhaki
        If dForeColor = "DarkMagenta" Then Panel3.BackColor = Color.DarkMagenta
        If dForeColor = "DarkOliveGreen" Then Panel3.BackColor = Color.DarkOliveGreen
        If dForeColor = "DarkOrange" Then Panel3.BackColor = Color.DarkOrange
        If dForeColor = "DarkOrchid" Then Panel3.BackColor = Color.DarkOrchid
        If dForeColor = "DarkRed" Then Panel3.BackColor = Color.DarkRed
        If dForeColor = "DarkSalmon" Then Panel3.BackColor = Color.DarkSalmon
        If dForeColor = "DarkSeaGreen" Then Panel3.BackColor = Color.DarkSeaGreen
        If dForeColor = "DarkSlateBlue" Then Panel3.BackColor = Color.DarkSlateBlue
        If dForeColor = "DarkSlateGray" Then Panel3.BackColor = Color.DarkSlateGray
        If dForeColor = "DarkTurquoise" Then Panel3.BackColor = Color.DarkTurquoise
        If dForeColor = "DarkViolet" Then Panel3.BackColor = Color.DarkViolet
        If dForeColor = "DeepPink" Then Panel3.BackColor = Color.DeepPink
        If dForeColor = "DeepSkyBlue" Then Panel3.BackColor = Color.DeepSkyBlue
        If dForeColor = "DimGray" Then Panel3.BackColor = Color.DimGray
        If dForeColor = "DodgerBlue" Then Panel3.BackColor = Color.DodgerBlue
        If dForeColor = "Firebrick" Then Panel3.BackColor = Color.Firebrick
        If dForeColor = "FloralWhite" Then Panel3.BackColor = Color.FloralWhite
        If dForeColor = "ForestGreen" Then Panel3.BackColor = Color.ForestGreen
        If dForeColor = "Fuchsia" Then Panel3.BackColor = Color.Fuchsia
        If dForeColor = "Gainsboro" Then Panel3.BackColor = Color.Gainsboro
        If dForeColor = "GhostWhite" Then Panel3.BackColor = Color.GhostWhite
        If dForeColor = "Gold" Then Panel3.BackColor = Color.Gold
        If dForeColor = "Goldenrod" Then Panel3.BackColor = Color.Goldenrod
        If dForeColor = "Gray" Then Panel3.BackColor = Color.Gray
        If dForeColor = "Green" Then Panel3.BackColor = Color.Green
        If dForeColor = "GreenYellow" Then Panel3.BackColor = Color.GreenYellow
        If dForeColor = "Honeydew" Then Panel3.BackColor = Color.Honeydew
        If dForeColor = "HotPink" Then Panel3.BackColor = Color.HotPink
        If dForeColor = "IndianRed" Then Panel3.BackColor = Color.IndianRed
        If dForeColor = "Indigo" Then Panel3.BackColor = Color.Indigo
        If dForeColor = "Ivory" Then Panel3.BackColor = Color.Ivory
        If dForeColor = "Khaki" Then Panel3.BackColor = Color.Khaki
        If dForeColor = "Lavender" Then Panel3.BackColor = Color.Lavender
        If dForeColor = "LavenderBlush" Then Panel3.BackColor = Color.LavenderBlush
        If dForeColor = "LawnGreen" Then Panel3.BackColor = Color.LawnGreen
        If dForeColor = "LemonChiffon" Then Panel3.BackColor = Color.LemonChiffon
        If dForeColor = "LightBlue" Then Panel3.BackColor = Color.LightBlue
        If dForeColor = "LightCoral" Then Panel3.BackColor = Color.LightCoral
        If dForeColor = "LightCyan" Then Panel3.BackColor = Color.LightCyan
        If dForeColor = "LightGoldenrodYellow" Then Panel3.BackColor = Color.LightGoldenrodYellow
        If dForeColor = "LightGray" Then Panel3.BackColor = Color.LightGray
        If dForeColor = "LightGreen" Then Panel3.BackColor = Color.LightGreen
        If dForeColor = "LightPink" Then Panel3.BackColor = Color.LightPink
        If dForeColor = "LightSalmon" Then Panel3.BackColor = Color.LightSalmon
        If dForeColor = "LightSeaGreen" Then Panel3.BackColor = Color.LightSeaGreen
        If dForeColor = "LightSkyBlue" Then Panel3.BackColor = Color.LightSkyBlue
        If dForeColor = "LightSlateGray" Then Panel3.BackColor = Color.LightSlateGray
        If dForeColor = "LightSteelBlue" Then Panel3.BackColor = Color.LightSteelBlue
        If dForeColor = "LightYellow" Then Panel3.BackColor = Color.LightYellow
        If dForeColor = "Lime" Then Panel3.BackColor = Color.Lime
        If dForeColor = "LimeGreen" Then Panel3.BackColor = Color.LimeGreen
        If dForeColor = "Linen" Then Panel3.BackColor = Color.Linen
        If dForeColor = "Magenta" Then Panel3.BackColor = Color.Magenta
        If dForeColor = "Maroon" Then Panel3.BackColor = Color.Maroon
        If dForeColor = "MediumAquamarine" Then Panel3.BackColor = Color.MediumAquamarine
        If dForeColor = "MediumBlue" Then Panel3.BackColor = Color.MediumBlue
        If dForeColor = "MediumOrchid" Then Panel3.BackColor = Color.MediumOrchid
        If dForeColor = "MediumPurple" Then Panel3.BackColor = Color.MediumPurple
        If dForeColor = "MediumSeaGreen" Then Panel3.BackColor = Color.MediumSeaGreen
        ' Because there is no ElseIf, a match near the top of the list still costs the full run of
        ' 140 string comparisons, so the time per call grows with the number of names listed, not
        ' with where the match sits.
        If dForeColor = "MediumSlateBlue" Then Panel3.BackColor = Color.MediumSlateBlue
        If dForeColor = "MediumSpringGreen" Then Panel3.BackColor = Color.MediumSpringGreen
        If dForeColor = "MediumTurquoise" Then Panel3.BackColor = Color.MediumTurquoise
        If dForeColor = "MediumVioletRed" Then Panel3.BackColor = Color.MediumVioletRed
        If dForeColor = "MidnightBlue" Then Panel3.BackColor = Color.MidnightBlue
        If dForeColor = "MintCream" Then Panel3.BackColor = Color.MintCream
        If dForeColor = "MistyRose" Then Panel3.BackColor = Color.MistyRose
        If dForeColor = "Moccasin" Then Panel3.BackColor = Color.Moccasin
        If dForeColor = "NavajoWhite" Then Panel3.BackColor = Color.NavajoWhite
        If dForeColor = "Navy" Then Panel3.BackColor = Color.Navy
        If dForeColor = "OldLace" Then Panel3.BackColor = Color.OldLace
        ' Olive (128,128,0), like Maroon (128,0,0), Navy (0,0,128), Teal (0,128,128) and Purple
        ' (128,0,128), uses half intensity in its channels, so these give darker readouts than the
        ' similarly named pure colours.
        If dForeColor = "Olive" Then Panel3.BackColor = Color.Olive
        If dForeColor = "OliveDrab" Then Panel3.BackColor = Color.OliveDrab
        If dForeColor = "Orange" Then Panel3.BackColor = Color.Orange
        If dForeColor = "OrangeRed" Then Panel3.BackColor = Color.OrangeRed
        If dForeColor = "Orchid" Then Panel3.BackColor = Color.Orchid
        If dForeColor = "PaleGoldenrod" Then Panel3.BackColor = Color.PaleGoldenrod
        If dForeColor = "PaleGreen" Then Panel3.BackColor = Color.PaleGreen
        If dForeColor = "PaleTurquoise" Then Panel3.BackColor = Color.PaleTurquoise
        If dForeColor = "PaleVioletRed" Then Panel3.BackColor = Color.PaleVioletRed
        ' Matches are whole-string and exact, so surrounding spaces, as in " PapayaWhip", defeat
        ' the test just as a misspelling does, and the panel keeps its earlier colour.
        If dForeColor = "PapayaWhip" Then Panel3.BackColor = Color.PapayaWhip
        If dForeColor = "PeachPuff" Then Panel3.BackColor = Color.PeachPuff
        If dForeColor = "Peru" Then Panel3.BackColor = Color.Peru
        If dForeColor = "Pink" Then Panel3.BackColor = Color.Pink
        If dForeColor = "Plum" Then Panel3.BackColor = Color.Plum
        If dForeColor = "PowderBlue" Then Panel3.BackColor = Color.PowderBlue
        If dForeColor = "Purple" Then Panel3.BackColor = Color.Purple
        If dForeColor = "Red" Then Panel3.BackColor = Color.Red
        If dForeColor = "RosyBrown" Then Panel3.BackColor = Color.RosyBrown
        If dForeColor = "RoyalBlue" Then Panel3.BackColor = Color.RoyalBlue
        If dForeColor = "SaddleBrown" Then Panel3.BackColor = Color.SaddleBrown
        ' A name listed twice would only assign the same colour twice, since every test runs and a
        ' later match overwrites an earlier one. Keeping the list in alphabetical order makes such
        ' a repeat easy to spot.
        If dForeColor = "Salmon" Then Panel3.BackColor = Color.Salmon
        If dForeColor = "SandyBrown" Then Panel3.BackColor = Color.SandyBrown
        If dForeColor = "SeaGreen" Then Panel3.BackColor = Color.SeaGreen
        If dForeColor = "SeaShell" Then Panel3.BackColor = Color.SeaShell
        If dForeColor = "Sienna" Then Panel3.BackColor = Color.Sienna
        ' Silver is 192,192,192, lighter than both Gray and DarkGray, which again shows the names
        ' cannot be ordered by lightness from their wording.
        If dForeColor = "Silver" Then Panel3.BackColor = Color.Silver
        If dForeColor = "SkyBlue" Then Panel3.BackColor = Color.SkyBlue
        If dForeColor = "SlateBlue" Then Panel3.BackColor = Color.SlateBlue
        If dForeColor = "SlateGray" Then Panel3.BackColor = Color.SlateGray
        If dForeColor = "Snow" Then Panel3.BackColor = Color.Snow
        If dForeColor = "SpringGreen" Then Panel3.BackColor = Color.SpringGreen
        If dForeColor = "SteelBlue" Then Panel3.BackColor = Color.SteelBlue
        If dForeColor = "Tan" Then Panel3.BackColor = Color.Tan
        If dForeColor = "Teal" Then Panel3.BackColor = Color.Teal
        If dForeColor = "Thistle" Then Panel3.BackColor = Color.Thistle
        If dForeColor = "Tomato" Then Panel3.BackColor = Color.Tomato
        If dForeColor = "Turquoise" Then Panel3.BackColor = Color.Turquoise
        If dForeColor = "Violet" Then Panel3.BackColor = Color.Violet
        If dForeColor = "Wheat" Then Panel3.BackColor = Color.Wheat
        If dForeColor = "White" Then Panel3.BackColor = Color.White
        If dForeColor = "WhiteSmoke" Then Panel3.BackColor = Color.WhiteSmoke
        If dForeColor = "Yellow" Then Panel3.BackColor = Color.Yellow
        ' The chain ends here. It has no branch for Transparent or for any SystemColors name such
        ' as ControlText, so those values fall through like any unknown name. A new colour needs
        ' its own If line above, in the same form, so that it runs before the label assignments
        ' read Panel3.BackColor.
        If dForeColor = "YellowGreen" Then Panel3.BackColor = Color.YellowGreen

        ' Panel3.BackColor is the only place the chosen colour is held, so these assignments must
        ' stay after the whole If chain. If no name matched, the labels take whatever colour the
        ' panel already had, which may be the previous choice or the panel's initial colour.
        lblTIMER1.ForeColor = Panel3.BackColor
        ' lblFRAC1 gets the same colour as lblTIMER1, so the fractional part matches the main
        ' readout of that timer.
        lblFRAC1.ForeColor = Panel3.BackColor
        ' Only these three labels are recoloured. Any other readout that should follow the chosen
        ' colour needs its own assignment here.
        lblTIMER2.ForeColor = Panel3.BackColor
    End Sub

#End Region
End Class
End Namespace
