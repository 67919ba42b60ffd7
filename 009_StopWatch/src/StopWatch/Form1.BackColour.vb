' Maps a colour name held in the string fBackColor onto the System.Drawing.Color of the same name,
' then paints both Panel2 and the form itself with it. The single method fBackColour reads
' fBackColor, which it shares with the rest of the partial class Form1, so that string must hold
' the wanted name before the method is called. Each name is tested by its own If block, and once
' all the tests are done the form's background is copied from Panel2. As a result the two surfaces
' end every call with the same colour. A name that matches no block leaves Panel2 unchanged, and
' the form then takes on Panel2's existing colour.
Namespace Stopwatch
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Resolves fBackColor by testing it against a list of colour names in alphabetical order,
    ''' where every literal spells the same name as the Color property it assigns. The tests are
    ''' separate If blocks, so every comparison runs on each call, even after a match has been
    ''' found. No two literals are equal, so at most one block can fire, and the outcome does not
    ''' depend on the order of the blocks.
    ''' </summary>
    Private Sub fBackColour()

        ' Comparison uses the VB string = operator, so whether "aliceblue" would also match
        ' depends on the Option Compare setting in effect; under Binary the case must be exact.
        ' This operator treats a fBackColor of Nothing as an empty string, so Nothing matches no
        ' block and raises no error.
        If fBackColor = "AliceBlue" Then
            Panel2.BackColor = Color.AliceBlue
        End If
        If fBackColor = "AntiqueWhite" Then
            Panel2.BackColor = Color.AntiqueWhite
        End If
        If fBackColor = "Aqua" Then
            Panel2.BackColor = Color.Aqua
        End If
        If fBackColor = "Aquamarine" Then
            Panel2.BackColor = Color.Aquamarine
        End If
        If fBackColor = "Azure" Then
            Panel2.BackColor = Color.Azure
        End If
        If fBackColor = "Beige" Then
            Panel2.BackColor = Color.Beige
        End If
        If fBackColor = "Bisque" Then
            Panel2.BackColor = Color.Bisque
        End If
        ' Trace for fBackColor = "Black": every earlier block compares false, this one sets Panel2
        ' to Color.Black, and all the remaining blocks compare false, so Black survives to the
        ' copy at the end.
        If fBackColor = "Black" Then
            Panel2.BackColor = Color.Black
        End If
        If fBackColor = "BlanchedAlmond" Then
            Panel2.BackColor = Color.BlanchedAlmond
        End If
        If fBackColor = "Blue" Then
            Panel2.BackColor = Color.Blue
        End If
        If fBackColor = "BlueViolet" Then
            Panel2.BackColor = Color.BlueViolet
        End If
        If fBackColor = "Brown" Then
            Panel2.BackColor = Color.Brown
        End If
        If fBackColor = "BurlyWood" Then
            Panel2.BackColor = Color.BurlyWood
        End If
        If fBackColor = "CadetBlue" Then
            Panel2.BackColor = Color.CadetBlue
        End If
        If fBackColor = "Chartreuse" Then
            Panel2.BackColor = Color.Chartreuse
        End If
        If fBackColor = "Chocolate" Then
            Panel2.BackColor = Color.Chocolate
        End If
        If fBackColor = "Coral" Then
            Panel2.BackColor = Color.Coral
        End If
        If fBackColor = "CornflowerBlue" Then
            Panel2.BackColor = Color.CornflowerBlue
        End If
        If fBackColor = "Cornsilk" Then
            Panel2.BackColor = Color.Cornsilk
        End If
        If fBackColor = "Crimson" Then
            Panel2.BackColor = Color.Crimson
        End If
        If fBackColor = "Cyan" Then
            Panel2.BackColor = Color.Cyan
        End If
        If fBackColor = "DarkBlue" Then
            Panel2.BackColor = Color.DarkBlue
        End If
        If fBackColor = "DarkCyan" Then
            Panel2.BackColor = Color.DarkCyan
        End If
        If fBackColor = "DarkGoldenrod" Then
            Panel2.BackColor = Color.DarkGoldenrod
        End If
        ' Whole-string equality keeps overlapping names apart: "DarkGray" fires only here and
        ' never fires the plain "Gray" test further down, and the reverse also holds.
        If fBackColor = "DarkGray" Then
            Panel2.BackColor = Color.DarkGray
        End If
        If fBackColor = "DarkGreen" Then
            Panel2.BackColor = Color.DarkGreen
        End If
        If fBackColor = "DarkKhaki" Then
            Panel2.BackColor = Color.DarkKhaki
        End If
        If fBackColor = "DarkMagenta" Then
            Panel2.BackColor = Color.DarkMagenta
        End If
        If fBackColor = "DarkOliveGreen" Then
            Panel2.BackColor = Color.DarkOliveGreen
        End If
        If fBackColor = "DarkOrange" Then
            Panel2.BackColor = Color.DarkOrange
        End If
        If fBackColor = "DarkOrchid" Then
            Panel2.BackColor = Color.DarkOrchid
        End If
        If fBackColor = "DarkRed" Then
            Panel2.BackColor = Color.DarkRed
        End If
        If fBackColor = "DarkSalmon" Then
            Panel2.BackColor = Color.DarkSalmon
        End If
        If fBackColor = "DarkSeaGreen" Then
            Panel2.BackColor = Color.DarkSeaGreen
        End If
        If fBackColor = "DarkSlateBlue" Then
            Panel2.BackColor = Color.DarkSlateBlue
        End If
        If fBackColor = "DarkSlateGray" Then
            Panel2.BackColor = Color.DarkSlateGray
        End If
        If fBackColor = "DarkTurquoise" Then
            Panel2.BackColor = Color.DarkTurquoise
        End If
        If fBackColor = "DarkViolet" Then
            Panel2.BackColor = Color.DarkViolet
        End If
        If fBackColor = "DeepPink" Then
            Panel2.BackColor = Color.DeepPink
        End If
        If fBackColor = "DeepSkyBlue" Then
            Panel2.BackColor = Color.DeepSkyBlue
        End If
        If fBackColor = "DimGray" Then
            Panel2.BackColor = Color.DimGray
        End If
        If fBackColor = "DodgerBlue" Then
            Panel2.BackColor = Color.DodgerBlue
        End If
        ' The literal uses a lowercase b, matching the Color property name, so under Binary
        ' comparison a stored value of "FireBrick" would not match this block.
        If fBackColor = "Firebrick" Then
            Panel2.BackColor = Color.Firebrick
        End If
        If fBackColor = "FloralWhite" Then
            Panel2.BackColor = Color.FloralWhite
        End If
        If fBackColor = "ForestGreen" Then
            Panel2.BackColor = Color.ForestGreen
        End If
        If fBackColor = "Fuchsia" Then
            Panel2.BackColor = Color.Fuchsia
        End If
        If fBackColor = "Gainsboro" Then
            Panel2.BackColor = Color.Gainsboro
        End If
        If fBackColor = "GhostWhite" Then
            Panel2.BackColor = Color.GhostWhite
        End If
        If fBackColor = "Gold" Then
            Panel2.BackColor = Color.Gold
        End If
        If fBackColor = "Goldenrod" Then
            Panel2.BackColor = Color.Goldenrod
        End If
        ' Plain "Gray" matches only this block. It does not hit "DarkGray", "DimGray",
        ' "LightGray", "SlateGray" or the other longer names, because the whole string must be
        ' equal.
        If fBackColor = "Gray" Then
            Panel2.BackColor = Color.Gray
        End If
        If fBackColor = "Green" Then
            Panel2.BackColor = Color.Green
        End If
        If fBackColor = "GreenYellow" Then
            Panel2.BackColor = Color.GreenYellow
        End If
        If fBackColor = "Honeydew" Then
            Panel2.BackColor = Color.Honeydew
        End If
        If fBackColor = "HotPink" Then
            Panel2.BackColor = Color.HotPink
        End If
        If fBackColor = "IndianRed" Then
            Panel2.BackColor = Color.IndianRed
        End If
        If fBackColor = "Indigo" Then
            Panel2.BackColor = Color.Indigo
        End If
        If fBackColor = "Ivory" Then
            Panel2.BackColor = Color.Ivory
        End If
        If fBackColor = "Khaki" Then
            Panel2.BackColor = Color.Khaki
        End If
        If fBackColor = "Lavender" Then
            Panel2.BackColor = Color.Lavender
        End If
        If fBackColor = "LavenderBlush" Then
            Panel2.BackColor = Color.LavenderBlush
        End If
        If fBackColor = "LawnGreen" Then
            Panel2.BackColor = Color.LawnGreen
        End If
        If fBackColor = "LemonChiffon" Then
            Panel2.BackColor = Color.LemonChiffon
        End If
        If fBackColor = "LightBlue" Then
            Panel2.BackColor = Color.LightBlue
        End If
        If fBackColor = "LightCoral" Then
            Panel2.BackColor = Color.LightCoral
        End If
        If fBackColor = "LightCyan" Then
            Panel2.BackColor = Color.LightCyan
        End If
        ' Any extra character, such as a trailing space after the name, makes this comparison
        ' fail, and the panel keeps its previous colour.
        If fBackColor = "LightGoldenrodYellow" Then
            Panel2.BackColor = Color.LightGoldenrodYellow
        End If
        If fBackColor = "LightGray" Then
            Panel2.BackColor = Color.LightGray
        End If
        If fBackColor = "LightGreen" Then
            Panel2.BackColor = Color.LightGreen
        End If
        If fBackColor = "LightPink" Then
            Panel2.BackColor = Color.LightPink
        End If
        If fBackColor = "LightSalmon" Then
            Panel2.BackColor = Color.LightSalmon
        End If
        If fBackColor = "LightSeaGreen" Then
            Panel2.BackColor = Color.LightSeaGreen
        End If
        If fBackColor = "LightSkyBlue" Then
            Panel2.BackColor = Color.LightSkyBlue
        End If
        If fBackColor = "LightSlateGray" Then
            Panel2.BackColor = Color.LightSlateGray
        End If
        If fBackColor = "LightSteelBlue" Then
            Panel2.BackColor = Color.LightSteelBlue
        End If
        If fBackColor = "LightYellow" Then
            Panel2.BackColor = Color.LightYellow
        End If
        ' Example: "LimeGreen" compares false here and true in the next block, while "Lime"
        ' compares true only here; a prefix never matches a longer name.
        If fBackColor = "Lime" Then
            Panel2.BackColor = Color.Lime
        End If
        If fBackColor = "LimeGreen" Then
            Panel2.BackColor = Color.LimeGreen
        End If
        If fBackColor = "Linen" Then
            Panel2.BackColor = Color.Linen
        End If
        If fBackColor = "Magenta" Then
            Panel2.BackColor = Color.Magenta
        End If
        If fBackColor = "Maroon" Then
            Panel2.BackColor = Color.Maroon
        End If
        If fBackColor = "MediumAquamarine" Then
            Panel2.BackColor = Color.MediumAquamarine
        End If
        If fBackColor = "MediumBlue" Then
            Panel2.BackColor = Color.MediumBlue
        End If
        If fBackColor = "MediumOrchid" Then
            Panel2.BackColor = Color.MediumOrchid
        End If
        If fBackColor = "MediumPurple" Then
            Panel2.BackColor = Color.MediumPurple
        End If
        If fBackColor = "MediumSeaGreen" Then
            Panel2.BackColor = Color.MediumSeaGreen
        End If
        If fBackColor = "MediumSlateBlue" Then
            Panel2.BackColor = Color.MediumSlateBlue
        End If
        If fBackColor = "MediumSpringGreen" Then
            Panel2.BackColor = Color.MediumSpringGreen
        End If
        If fBackColor = "MediumTurquoise" Then
            Panel2.BackColor = Color.MediumTurquoise
        End If

        ' The blank line above does not end the sequence; this test runs on every call like all
        ' the others.
        If fBackColor = "MediumVioletRed" Then
            Panel2.BackColor = Color.MediumVioletRed
        End If
        If fBackColor = "MidnightBlue" Then
            Panel2.BackColor = Color.MidnightBlue
        End If
        If fBackColor = "MintCream" Then
            Panel2.BackColor = Color.MintCream
        End If
        If fBackColor = "MistyRose" Then
            Panel2.BackColor = Color.MistyRose
        End If
        If fBackColor = "Moccasin" Then
            Panel2.BackColor = Color.Moccasin
        End If
        If fBackColor = "NavajoWhite" Then
            Panel2.BackColor = Color.NavajoWhite
        End If
        If fBackColor = "Navy" Then
            Panel2.BackColor = Color.Navy
        End If
        If fBackColor = "OldLace" Then
            Panel2.BackColor = Color.OldLace
        End If
        If fBackColor = "Olive" Then
            Panel2.BackColor = Color.Olive
        End If
        If fBackColor = "OliveDrab" Then
            Panel2.BackColor = Color.OliveDrab
        End If
        If fBackColor = "Orange" Then
            Panel2.BackColor = Color.Orange
        End If
        If fBackColor = "OrangeRed" Then
            Panel2.BackColor = Color.OrangeRed
        End If
        If fBackColor = "Orchid" Then
            Panel2.BackColor = Color.Orchid
        End If
        If fBackColor = "PaleGoldenrod" Then
            Panel2.BackColor = Color.PaleGoldenrod
        End If
        If fBackColor = "PaleGreen" Then
            Panel2.BackColor = Color.PaleGreen
        End If
        If fBackColor = "PaleTurquoise" Then
            Panel2.BackColor = Color.PaleTurquoise
        End If
        If fBackColor = "PaleVioletRed" Then
            Panel2.BackColor = Color.PaleVioletRed
        End If
        If fBackColor = "PapayaWhip" Then
            Panel2.BackColor = Color.PapayaWhip
        End If
        If fBackColor = "PeachPuff" Then
            Panel2.BackColor = Color.PeachPuff
        End If
        If fBackColor = "Peru" Then
            Panel2.BackColor = Color.Peru
        End If
        If fBackColor = "Pink" Then
            Panel2.BackColor = Color.Pink
        End If
        If fBackColor = "Plum" Then
            Panel2.BackColor = Color.Plum
        End If
        If fBackColor = "PowderBlue" Then
            Panel2.BackColor = Color.PowderBlue
        End If
        If fBackColor = "Purple" Then
            Panel2.BackColor = Color.Purple
        End If
        ' Only the exact string "Red" reaches this block; "DarkRed", "IndianRed", "OrangeRed",
        ' "MediumVioletRed" and "PaleVioletRed" each match their own block instead.
        If fBackColor = "Red" Then
            Panel2.BackColor = Color.Red
        End If
        If fBackColor = "RosyBrown" Then
            Panel2.BackColor = Color.RosyBrown
        End If
        If fBackColor = "RoyalBlue" Then
            Panel2.BackColor = Color.RoyalBlue
        End If
        If fBackColor = "SaddleBrown" Then
            Panel2.BackColor = Color.SaddleBrown
        End If
        If fBackColor = "Salmon" Then
            Panel2.BackColor = Color.Salmon
        End If
        If fBackColor = "SandyBrown" Then
            Panel2.BackColor = Color.SandyBrown
        End If
        If fBackColor = "SeaGreen" Then
            Panel2.BackColor = Color.SeaGreen
        End If
        If fBackColor = "SeaShell" Then
            Panel2.BackColor = Color.SeaShell
        End If
        If fBackColor = "Sienna" Then
            Panel2.BackColor = Color.Sienna
        End If
        If fBackColor = "Silver" Then
            Panel2.BackColor = Color.Silver
        End If
        If fBackColor = "SkyBlue" Then
            Panel2.BackColor = Color.SkyBlue
        End If
        If fBackColor = "SlateBlue" Then
            Panel2.BackColor = Color.SlateBlue
        End If
        If fBackColor = "SlateGray" Then
            Panel2.BackColor = Color.SlateGray
        End If
        If fBackColor = "Snow" Then
            Panel2.BackColor = Color.Snow
        End If
        If fBackColor = "SpringGreen" Then
            Panel2.BackColor = Color.SpringGreen
        End If
        If fBackColor = "SteelBlue" Then
            Panel2.BackColor = Color.SteelBlue
        End If
        If fBackColor = "Tan" Then
            Panel2.BackColor = Color.Tan
        End If
        If fBackColor = "Teal" Then
            Panel2.BackColor = Color.Teal
        End If
        If fBackColor = "Thistle" Then
            Panel2.BackColor = Color.Thistle
        End If
        If fBackColor = "Tomato" Then
            Panel2.BackColor = Color.Tomato
        End If
        If fBackColor = "Turquoise" Then
            Panel2.BackColor = Color.Turquoise
        End If
        If fBackColor = "Violet" Then
            Panel2.BackColor = Color.Violet
        End If
        If fBackColor = "Wheat" Then
            Panel2.BackColor = Color.Wheat
        End If
        ' "White" matches only here, while "WhiteSmoke", "FloralWhite", "GhostWhite",
        ' "AntiqueWhite" and "NavajoWhite" are each handled by their own test.
        If fBackColor = "White" Then
            Panel2.BackColor = Color.White
        End If
        If fBackColor = "WhiteSmoke" Then
            Panel2.BackColor = Color.WhiteSmoke
        End If
        If fBackColor = "Yellow" Then
            Panel2.BackColor = Color.Yellow
        End If
        ' This is the last test in the list. If none of the blocks matched, Panel2.BackColor still
        ' holds whatever colour it had before this call.
        If fBackColor = "YellowGreen" Then
            Panel2.BackColor = Color.YellowGreen
        End If

        ' Copying from Panel2 rather than from fBackColor gives the form the resolved Color value.
        ' On an unmatched name it also brings the form into line with the panel's existing colour.
        ' This line must stay after all the tests so that it reads the final panel colour; if it
        ' were moved above them, the form would show the colour from the previous call.
        Me.BackColor = Panel2.BackColor

    End Sub

End Class
End Namespace
