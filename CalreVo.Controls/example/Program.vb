Imports System.Windows.Forms

''' <summary>
''' Starts the example window of the control library.
''' </summary>
Public Module Program

    <STAThread()>
    Public Sub Main()
        Application.EnableVisualStyles()
        Application.Run(New frmExample())
    End Sub

End Module
