' Does the host shell's part: it creates FireDiagram, shows it in a window and hands it the
' engine's data from a file through the stand-in app.
' Arguments: the data file, the drawing name, and an optional convection bank number.

Imports System.Windows
Imports ATVFireDiagram
Imports ATVInterfacesVB

Module Program

    <STAThread>
    Sub Main(ByVal args As String())
        Dim diagram As New FireDiagram
        diagram.DrawingName = args(1)
        Dim window As New Window With {.Title = args(1), .Content = diagram}
        ' SetApp draws at once, and FIRE_Tube_Layout fits itself to the control's actual size,
        ' which is 0 until the window has loaded. A bank set before SetApp would fail.
        AddHandler window.Loaded,
            Sub()
                diagram.SetApp(New ATVFileApp(args(0)))
                If args.Length > 2 Then diagram.ConvectionBank = CShort(args(2))
            End Sub
        Call New Application().Run(window)
    End Sub

End Module
