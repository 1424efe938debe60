''' <summary>
''' Colours of the current visual theme used by the controls.
''' </summary>
Public Class VSThemedColors
    Public Shared ReadOnly ToolBorder As Color = ProfessionalColors.ToolStripBorder
End Class
