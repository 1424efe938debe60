' Event handler types of the controls.

Public Delegate Sub VSCellPositionEventHandler(ByVal sender As Object, ByVal e As VSCellPositionEventArgs)
''' <summary>
''' Source is the dragged cell, Target the cell it is dropped on.
''' </summary>
Public Delegate Sub VSGridDragEventHandler(ByVal Source As VSGridDragEventArgs, ByVal Target As VSGridDragEventArgs)
Public Delegate Sub VSGridColumnMovedEventHandler(ByVal sender As Object, ByVal e As VSGridColumnMovedEventArgs)
Public Delegate Sub VSProcessingStepEventHandler(ByVal sender As Object, ByVal e As VSProcessingStepEventArgs)
Public Delegate Sub VSFormatCellEventHandler(ByVal sender As Object, ByVal e As VSFormatCellEventArgs)
Public Delegate Sub VSCancelEventHandler(ByVal sender As Object, ByVal e As VSCancelEventArgs)
Public Delegate Sub VSDiagramBoxClicEventHandler(ByVal sender As Object, ByVal e As VSDiagramBoxClicEventArgs)
Public Delegate Sub VSDiagramLinkClicEventHandler(ByVal sender As Object, ByVal e As VSDiagramLinkClicEventArgs)
Public Delegate Sub VSToolStripColorClickEventHandler(ByVal sender As Object, ByVal color As Color)
