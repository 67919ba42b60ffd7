''' <summary>
''' A button drawn as a picture. Main creates one (ImageAmountCalc) but never places it on a panel.
''' </summary>
Public Class ImageButton
    Inherits System.Windows.Forms.Control
End Class
