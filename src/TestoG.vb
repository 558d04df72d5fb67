''' <summary>
''' The suite's text box: puliscicampi clears it like a TextBox.
''' </summary>
Public Class TestoG
    Inherits TextBox
End Class
