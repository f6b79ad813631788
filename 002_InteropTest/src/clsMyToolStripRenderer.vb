''' <summary>
''' The toolbar's renderer.
''' </summary>
Public Class clsMyToolStripRenderer
    Inherits ToolStripProfessionalRenderer
End Class
