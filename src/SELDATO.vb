''' <summary>
''' The main window, which Login opens once the chosen adapter answers.
''' </summary>
Public Class SELDATO
    Inherits Form

    Public Sub New()
        Text = "SELDATO"
    End Sub
End Class
