' Stand-in for the diagram control that draws the fired-heater drawings. The real control is
' a renderer and is not rebuilt here: this one holds every value that it is handed and shows
' them as plain text lines, with each length labelled through ConvertLength.

Imports System.Globalization
Imports System.Runtime.CompilerServices
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports AspenTech.EDR.Infrastructure.Events
Imports AspenTech.EDR.Infrastructure.Interfaces

''' <summary>
''' Each property setter stores its value in one dictionary through Hold, keyed by the caller's
''' member name plus the index for indexed properties, and each getter reads it back through Held.
''' DisplayExchangerDiagram turns that dictionary into text lines in insertion order, raising
''' ConvertLength twice for every Single and ExcelEnabled once, so the handlers must be attached
''' before it runs for those lines to carry text. It then measures the text to set
''' PreferredAspectRatio and sets hMf to 1. Copy, PrintPicture and the six bitmap types of
''' SavePictureAs render the control as it currently looks. Any other drawing type writes the stored
''' lines as DXF, so those lines exist only after a display and are emptied by Clear. Zooming scales
''' the control through a layout transform and reports the new factor back through ShellZoomChanged.
''' </summary>
Public Class FireExchangerDiagram
    Inherits UserControl
    Implements IShellZoomable

    Public Enum eDrawingType
        PNG
        BMP
        JPG
        GIF
        TIF
        WDP
        DXF
    End Enum

    Public Class ConvertLengthEventArgs
        Inherits EventArgs

        ' 2 asks for inches, any other value for millimetres.
        Public Property OutputUnits As Integer
        ' In metres.
        Public Property Length As Single
        Public Property sValue As String
    End Class

    Public Class ExcelEnabledEventArgs
        Inherits EventArgs

        Public Property Enabled As Boolean
    End Class

    Public Class MouseClickEventArgs
        Inherits EventArgs
    End Class

    Public Event ConvertLength(ByVal sender As Object, ByVal e As ConvertLengthEventArgs)
    Public Event ExcelEnabled(ByVal sender As Object, ByVal e As ExcelEnabledEventArgs)
    Public Event MouseClick(ByVal sender As Object, ByVal e As MouseClickEventArgs)
    Public Event ShellZoomChanged(ByVal sender As Object, ByVal e As ShellZoomChangedEventArgs)

    ' The values that Refresh hands over, each under its property's name, or its name and
    ' index, in the order they were first set. Single values are lengths in metres.
    Private ReadOnly m_Values As New Dictionary(Of String, Object)
    Private ReadOnly m_Text As New TextBlock
    Private ReadOnly m_Lines As New List(Of String)
    Private m_hMf As Integer
    Private m_PreferredAspectRatio As Single
    Private m_Zoom As Double = 1

    Public Sub New()
        Background = Brushes.White
        Content = m_Text
    End Sub

    ' Nonzero once a drawing has been shown.
    Public ReadOnly Property hMf As Integer
        Get
            Return m_hMf
        End Get
    End Property

    ' Height over width of the text last shown.
    Public ReadOnly Property PreferredAspectRatio As Single
        Get
            Return m_PreferredAspectRatio
        End Get
    End Property

    ' A value that is not set reads as Nothing, which is 0 or False.
    Private Function Held(Optional ByVal index As Integer? = Nothing, <CallerMemberName> Optional ByVal name As String = "") As Object
        Dim value As Object = Nothing
        m_Values.TryGetValue(ValueKey(name, index), value)
        Return value
    End Function

    Private Sub Hold(ByVal value As Object, Optional ByVal index As Integer? = Nothing, <CallerMemberName> Optional ByVal name As String = "")
        m_Values(ValueKey(name, index)) = value
    End Sub

    Private Function ValueKey(ByVal name As String, ByVal index As Integer?) As String
        If index.HasValue Then Return name & "(" & index.Value & ")"
        Return name
    End Function

    Public Property DrawingName As String
        Get
            Return Held()
        End Get
        Set(ByVal Value As String)
            Hold(Value)
        End Set
    End Property

    Public Property TubeRowLayout As Integer
        Get
            Return Held()
        End Get
        Set(ByVal Value As Integer)
            Hold(Value)
        End Set
    End Property

    Public Property StackType As Integer
        Get
            Return Held()
        End Get
        Set(ByVal Value As Integer)
            Hold(Value)
        End Set
    End Property

    Public Property NumberOfFireboxes As Integer
        Get
            Return Held()
        End Get
        Set(ByVal Value As Integer)
            Hold(Value)
        End Set
    End Property

    Public Property NumberOfConvectionBanks As Integer
        Get
            Return Held()
        End Get
        Set(ByVal Value As Integer)
            Hold(Value)
        End Set
    End Property

    Public Property TubeOrientation As Integer
        Get
            Return Held()
        End Get
        Set(ByVal Value As Integer)
            Hold(Value)
        End Set
    End Property

    Public Property FiredHeaterType As Integer
        Get
            Return Held()
        End Get
        Set(ByVal Value As Integer)
            Hold(Value)
        End Set
    End Property

    Public Property FireboxCalculationType As Integer
        Get
            Return Held()
        End Get
        Set(ByVal Value As Integer)
            Hold(Value)
        End Set
    End Property

    Public Property PathLayout As Integer
        Get
            Return Held()
        End Get
        Set(ByVal Value As Integer)
            Hold(Value)
        End Set
    End Property

    Public Property FireboxDiameter As Single
        Get
            Return Held()
        End Get
        Set(ByVal Value As Single)
            Hold(Value)
        End Set
    End Property

    Public Property FireboxHeight As Single
        Get
            Return Held()
        End Get
        Set(ByVal Value As Single)
            Hold(Value)
        End Set
    End Property

    Public Property FireboxLength As Single
        Get
            Return Held()
        End Get
        Set(ByVal Value As Single)
            Hold(Value)
        End Set
    End Property

    Public Property FireboxWidth As Single
        Get
            Return Held()
        End Get
        Set(ByVal Value As Single)
            Hold(Value)
        End Set
    End Property

    Public Property FireboxWallThickness As Single
        Get
            Return Held()
        End Get
        Set(ByVal Value As Single)
            Hold(Value)
        End Set
    End Property

    Public Property FireboxCoilDiameter As Single
        Get
            Return Held()
        End Get
        Set(ByVal Value As Single)
            Hold(Value)
        End Set
    End Property

    Public Property GasOffTakeLength As Single
        Get
            Return Held()
        End Get
        Set(ByVal Value As Single)
            Hold(Value)
        End Set
    End Property

    Public Property GasOffTakeWidth As Single
        Get
            Return Held()
        End Get
        Set(ByVal Value As Single)
            Hold(Value)
        End Set
    End Property

    Public Property NumberOfTubesPerPath As Integer
        Get
            Return Held()
        End Get
        Set(ByVal Value As Integer)
            Hold(Value)
        End Set
    End Property

    Public Property NumberOfRoofTubesPerPath As Integer
        Get
            Return Held()
        End Get
        Set(ByVal Value As Integer)
            Hold(Value)
        End Set
    End Property

    Public Property NumberOfPaths As Integer
        Get
            Return Held()
        End Get
        Set(ByVal Value As Integer)
            Hold(Value)
        End Set
    End Property

    Public Property NumberOfZones As Integer
        Get
            Return Held()
        End Get
        Set(ByVal Value As Integer)
            Hold(Value)
        End Set
    End Property

    Public Property NumCells As Integer
        Get
            Return Held()
        End Get
        Set(ByVal Value As Integer)
            Hold(Value)
        End Set
    End Property

    Public Property NumLines As Integer
        Get
            Return Held()
        End Get
        Set(ByVal Value As Integer)
            Hold(Value)
        End Set
    End Property

    Public Property TubeLength As Single
        Get
            Return Held()
        End Get
        Set(ByVal Value As Single)
            Hold(Value)
        End Set
    End Property

    Public Property RoofTubeLength As Single
        Get
            Return Held()
        End Get
        Set(ByVal Value As Single)
            Hold(Value)
        End Set
    End Property

    Public Property RoofTubeOrientation As Integer
        Get
            Return Held()
        End Get
        Set(ByVal Value As Integer)
            Hold(Value)
        End Set
    End Property

    Public Property TubeWallClearance As Single
        Get
            Return Held()
        End Get
        Set(ByVal Value As Single)
            Hold(Value)
        End Set
    End Property

    Public Property FirstTubeHeight As Single
        Get
            Return Held()
        End Get
        Set(ByVal Value As Single)
            Hold(Value)
        End Set
    End Property

    ' The engine's flow direction less one, which shadows WPF's FlowDirection.
    Public Shadows Property FlowDirection As Integer
        Get
            Return Held()
        End Get
        Set(ByVal Value As Integer)
            Hold(Value)
        End Set
    End Property

    Public Property TwinCentreRowLayout As Integer
        Get
            Return Held()
        End Get
        Set(ByVal Value As Integer)
            Hold(Value)
        End Set
    End Property

    Public Property TubePitch As Single
        Get
            Return Held()
        End Get
        Set(ByVal Value As Single)
            Hold(Value)
        End Set
    End Property

    ' A layout code, not a length.
    Public Property TubeLayout As Integer
        Get
            Return Held()
        End Get
        Set(ByVal Value As Integer)
            Hold(Value)
        End Set
    End Property

    Public Property TubeOutsideDiameter As Single
        Get
            Return Held()
        End Get
        Set(ByVal Value As Single)
            Hold(Value)
        End Set
    End Property

    Public Property NumberOfRows As Integer
        Get
            Return Held()
        End Get
        Set(ByVal Value As Integer)
            Hold(Value)
        End Set
    End Property

    Public Property TransversePitch As Single
        Get
            Return Held()
        End Get
        Set(ByVal Value As Single)
            Hold(Value)
        End Set
    End Property

    Public Property LongitudinalPitch As Single
        Get
            Return Held()
        End Get
        Set(ByVal Value As Single)
            Hold(Value)
        End Set
    End Property

    Public Property FirstTubeRight As Boolean
        Get
            Return Held()
        End Get
        Set(ByVal Value As Boolean)
            Hold(Value)
        End Set
    End Property

    Public Property CounterCurrentFlow As Boolean
        Get
            Return Held()
        End Get
        Set(ByVal Value As Boolean)
            Hold(Value)
        End Set
    End Property

    Public Property FlowPatternInSeries As Boolean
        Get
            Return Held()
        End Get
        Set(ByVal Value As Boolean)
            Hold(Value)
        End Set
    End Property

    Public Property TubeDiameter(ByVal index As Integer) As Single
        Get
            Return Held(index)
        End Get
        Set(ByVal Value As Single)
            Hold(Value, index)
        End Set
    End Property

    Public Property TubeSeparation(ByVal index As Integer) As Single
        Get
            Return Held(index)
        End Get
        Set(ByVal Value As Single)
            Hold(Value, index)
        End Set
    End Property

    Public Property RoofTubeDiameter(ByVal index As Integer) As Single
        Get
            Return Held(index)
        End Get
        Set(ByVal Value As Single)
            Hold(Value, index)
        End Set
    End Property

    Public Property RoofTubeSeparation(ByVal index As Integer) As Single
        Get
            Return Held(index)
        End Get
        Set(ByVal Value As Single)
            Hold(Value, index)
        End Set
    End Property

    Public Property BankStreamNumber(ByVal index As Integer) As Integer
        Get
            Return Held(index)
        End Get
        Set(ByVal Value As Integer)
            Hold(Value, index)
        End Set
    End Property

    Public Property BankStreamName(ByVal index As Integer) As String
        Get
            Return Held(index)
        End Get
        Set(ByVal Value As String)
            Hold(Value, index)
        End Set
    End Property

    Public Property BankStreamInflowFrom(ByVal index As Integer) As Integer
        Get
            Return Held(index)
        End Get
        Set(ByVal Value As Integer)
            Hold(Value, index)
        End Set
    End Property

    Public Property BankStreamOutflowTo(ByVal index As Integer) As Integer
        Get
            Return Held(index)
        End Get
        Set(ByVal Value As Integer)
            Hold(Value, index)
        End Set
    End Property

    Public Property BankStreamFlowDirection(ByVal index As Integer) As Integer
        Get
            Return Held(index)
        End Get
        Set(ByVal Value As Integer)
            Hold(Value, index)
        End Set
    End Property

    Public Property BankStreamRows(ByVal index As Integer) As Integer
        Get
            Return Held(index)
        End Get
        Set(ByVal Value As Integer)
            Hold(Value, index)
        End Set
    End Property

    Public Property BankStreamTubes(ByVal index As Integer) As Integer
        Get
            Return Held(index)
        End Get
        Set(ByVal Value As Integer)
            Hold(Value, index)
        End Set
    End Property

    Public Sub Clear()
        m_Values.Clear()
        m_Lines.Clear()
        m_Text.Text = ""
    End Sub

    ''' <summary>
    ''' Shows a line for each value held, and a last line with the answer to ExcelEnabled.
    ''' </summary>
    Public Sub DisplayExchangerDiagram()
        m_Lines.Clear()
        For Each value As KeyValuePair(Of String, Object) In m_Values
            m_Lines.Add(value.Key & " = " & Label(value.Value))
        Next
        Dim excel As New ExcelEnabledEventArgs
        RaiseEvent ExcelEnabled(Me, excel)
        m_Lines.Add("ExcelEnabled = " & excel.Enabled)

        m_Text.Text = String.Join(Environment.NewLine, m_Lines)
        m_Text.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        m_PreferredAspectRatio = m_Text.DesiredSize.Height / m_Text.DesiredSize.Width
        m_hMf = 1
    End Sub

    ' A length is written as ConvertLength gives it for OutputUnits 1 and then 2.
    Private Function Label(ByVal value As Object) As String
        If Not TypeOf value Is Single Then Return value.ToString()
        Dim labels As New List(Of String)
        For outputUnits As Integer = 1 To 2
            Dim args As New ConvertLengthEventArgs With {.OutputUnits = outputUnits, .Length = value}
            RaiseEvent ConvertLength(Me, args)
            labels.Add(args.sValue)
        Next
        Return String.Join(" = ", labels)
    End Function

    Protected Overrides Sub OnMouseUp(ByVal e As MouseButtonEventArgs)
        MyBase.OnMouseUp(e)
        RaiseEvent MouseClick(Me, New MouseClickEventArgs)
    End Sub

    Private Function Picture() As RenderTargetBitmap
        Dim bitmap As New RenderTargetBitmap(CInt(ActualWidth), CInt(ActualHeight), 96, 96, PixelFormats.Pbgra32)
        bitmap.Render(Me)
        Return bitmap
    End Function

    Public Sub Copy()
        Clipboard.SetImage(Picture())
    End Sub

    Public Sub PrintPicture()
        Dim dialog As New PrintDialog
        If dialog.ShowDialog() = True Then dialog.PrintVisual(Me, DrawingName)
    End Sub

    Public Function SavePictureAs(ByVal drawingType As eDrawingType, ByVal fileName As String) As Integer
        Dim encoder As BitmapEncoder
        Select Case drawingType
            Case eDrawingType.PNG
                encoder = New PngBitmapEncoder
            Case eDrawingType.BMP
                encoder = New BmpBitmapEncoder
            Case eDrawingType.JPG
                encoder = New JpegBitmapEncoder
            Case eDrawingType.GIF
                encoder = New GifBitmapEncoder
            Case eDrawingType.TIF
                encoder = New TiffBitmapEncoder
            Case eDrawingType.WDP
                encoder = New WmpBitmapEncoder
            Case Else
                SaveDxf(fileName)
                Return 0
        End Select
        encoder.Frames.Add(BitmapFrame.Create(Picture()))
        Using stream As IO.Stream = IO.File.Create(fileName)
            encoder.Save(stream)
        End Using
        Return 0
    End Function

    ' Each text line becomes a TEXT entity one unit high, the lines going down from y = 0.
    Private Sub SaveDxf(ByVal fileName As String)
        Dim dxf As New List(Of String) From {"0", "SECTION", "2", "ENTITIES"}
        For nLine As Integer = 0 To m_Lines.Count - 1
            dxf.AddRange({"0", "TEXT", "8", "0", "10", "0", "20", (-1.5 * nLine).ToString(CultureInfo.InvariantCulture), "30", "0", "40", "1", "1", m_Lines(nLine)})
        Next
        dxf.AddRange({"0", "ENDSEC", "0", "EOF"})
        IO.File.WriteAllLines(fileName, dxf)
    End Sub

#Region " IShellZoomable "

    Public ReadOnly Property SupportsZoom() As Boolean Implements IShellZoomable.SupportsZoom
        Get
            Return True
        End Get
    End Property

    Public Sub Zoom(ByVal oldValue As Double, ByVal newValue As Double) Implements IShellZoomable.Zoom
        m_Zoom = newValue
        LayoutTransform = New ScaleTransform(newValue, newValue)
        RaiseEvent ShellZoomChanged(Me, New ShellZoomChangedEventArgs(newValue))
    End Sub

    Public Sub ZoomToFit() Implements IShellZoomable.ZoomToFit
        Zoom(m_Zoom, 1)
    End Sub

    Public ReadOnly Property CurrentZoomFactor() As Double Implements IShellZoomable.CurrentZoomFactor
        Get
            Return m_Zoom
        End Get
    End Property

    Public Function GetCurrentZoomFactor() As Double
        Return m_Zoom
    End Function

#End Region

End Class
