' Shows one of four fired-heater drawings (configuration, firebox layout, convection tube layout
' or convection bank layout) in an embedded FireExchangerDiagram, chosen by the DrawingName
' string. Refresh clears the diagram, copies scalars and arrays from the mApp data store into its
' properties, then calls DisplayExchangerDiagram. SetApp must run first, because SetApp, SetData,
' SetUnit and any change to ConvectionBank all end in Refresh, which reads mApp. The diagram calls
' back through events to format lengths, ask whether Excel is available, open the popup menu and
' report zoom changes. The IShellZoomable members pass zoom requests on to the diagram.
Imports System.Windows
Imports System.Windows.Controls
Imports ATVInterfacesVB
Imports ATVFireExchangeDiagram

Partial Public Class FireDiagram
    Inherits System.Windows.Controls.UserControl
    Implements AspenTech.EDR.Infrastructure.Interfaces.IShellZoomable

    ''' <summary>
    ''' Builds the popup menu in code. The diagram's MouseClick handler opens it, and Save As,
    ''' Print, Copy and Cancel are added in that order.
    ''' </summary>
    Protected Overrides Sub OnInitialized(e As EventArgs)
        MyBase.OnInitialized(e)

        ' Assigning these WithEvents fields attaches the Handles clauses on the menu Click
        ' handlers further down, so the handlers only fire once this method has run.
        mnuPopup = New ContextMenu
        mnuSaveAs = New MenuItem
        mnuPrint = New MenuItem
        mnuCopy = New MenuItem
        mnuRefresh = New MenuItem
        mnuCancel = New MenuItem

        mnuPopup.Name = "mnuPopup"

        mnuSaveAs.Name = "mnuSaveAs"
        mnuSaveAs.Header = "_Save As..."
        mnuSaveAs.IsEnabled = True
        mnuSaveAs.Visibility = Visibility.Visible

        mnuPrint.Name = "mnuPrint"
        mnuPrint.Header = "_Print"
        mnuPrint.IsEnabled = True
        mnuPrint.Visibility = Visibility.Visible

        mnuCopy.Name = "mnuCopy"
        mnuCopy.Header = "_Copy"

        mnuCancel.Name = "mnuCancel"
        mnuCancel.Header = "Cancel"

        With mnuPopup.Items
            .Add(mnuSaveAs)
            .Add(mnuPrint)
            .Add(mnuCopy)
            .Add(mnuCancel)
        End With

    End Sub
    Friend WithEvents mnuSaveAs As System.Windows.Controls.MenuItem
    Friend WithEvents mnuPrint As System.Windows.Controls.MenuItem
    Friend WithEvents mnuCopy As System.Windows.Controls.MenuItem
    Friend WithEvents mnuRefresh As System.Windows.Controls.MenuItem
    Friend WithEvents mnuCancel As System.Windows.Controls.MenuItem
    Friend WithEvents mnuPopup As System.Windows.Controls.ContextMenu
    ''' <summary>
    ''' Wraps the diagram instance named in the XAML, so every other member reaches it through this
    ''' one name.
    ''' </summary>
    Friend ReadOnly Property FireExchangerDiagram1 As FireExchangerDiagram
        Get
            Return fireExchangerDiagram
        End Get
    End Property

    Public Shadows Sub Assign(ByRef vName As String, Optional ByVal element As Integer = 0)

    End Sub

    Public Overloads Sub LoadLanguage()

    End Sub

    Public Sub Refresh()
        Dim nBank As Short
        Dim nTubeGroup, nTubeInGroup As Short
        Dim nTubeCount As Short

        ' When StartUpMode is above 2, Save As and Print are switched off. Only OnInitialized sets
        ' them back to enabled, so they stay off for later refreshes.
        If mApp.ATVService.StartUpMode > 2 Then
            mnuSaveAs.IsEnabled = False
            mnuPrint.IsEnabled = False
        End If

        ' Clears the diagram before the name is checked. An unknown or empty DrawingName, or an
        ' early Exit Sub in the tube layout case, therefore leaves a blank diagram rather than the
        ' old drawing.
        FireExchangerDiagram1.Clear()
        Select Case m_DrawingName
            Case "FIRE_Configuration_Diagram"
                With FireExchangerDiagram1
                    .DrawingName = m_DrawingName   'Configuration Diagram
                    ' The stored layout and stack selections are shifted down by one, so a stored
                    ' 1 reaches the diagram as 0.
                    .TubeRowLayout = mApp.Scalars("Fbox_TubeRowLayout").ValuePureSI - 1
                    .StackType = mApp.Scalars("Stack_Type").ValuePureSI - 1
                    .NumberOfFireboxes = mApp.Scalars("Fbox_NumFireboxesInDrawing").ValuePureSI
                    .NumberOfConvectionBanks = mApp.Scalars("Fbox_NumCbanks").ValuePureSI
                    .TubeOrientation = mApp.Scalars("FBrow_TubeOrientation").ValuePureSI
                    .DisplayExchangerDiagram()
                End With
            Case "FIRE_Firebox_Layout"
                With FireExchangerDiagram1
                    .DrawingName = m_DrawingName   'FIRE_Firebox_Layout drawing
                    .FiredHeaterType = mApp.Scalars("Fbox_FiredHeaterType").ValuePureSI
                    .FireboxCalculationType = mApp.Scalars("CalcType_Firebox").ValuePureSI
                    .PathLayout = mApp.Scalars("FBrow_PassLayout").ValuePureSI
                    .FireboxDiameter = mApp.Scalars("Fbox_Diameter").ValuePureSI
                    .FireboxHeight = mApp.Scalars("Fbox_Height").ValuePureSI
                    .FireboxLength = mApp.Scalars("Fbox_Length").ValuePureSI
                    .FireboxWidth = mApp.Scalars("Fbox_Width").ValuePureSI
                    .FireboxWallThickness = mApp.Scalars("FBcalc_WallThickness").ValuePureSI
                    .FireboxCoilDiameter = mApp.Scalars("Fbox_CoilDiameter").ValuePureSI
                    ' Only the first element of each gas off-take array is used.
                    .GasOffTakeLength = mApp.Arrays("FBGap_Length").ValuesPureSI(1)
                    .GasOffTakeWidth = mApp.Arrays("FBGap_Width").ValuesPureSI(1)
                    If mApp.Scalars("FBrow_NumPathsInLine").ValuePureSI > 0 Then
                        .NumberOfTubesPerPath = mApp.Scalars("FBrow_NumTubes").ValuePureSI / mApp.Scalars("FBrow_NumPathsInLine").ValuePureSI
                    End If
                    .NumberOfTubesPerPath = mApp.Scalars("FBrow_NumTubesInPath").ValuePureSI
                    .NumberOfRoofTubesPerPath = mApp.Scalars("FBroof_NumTubesInPath").ValuePureSI
                    .NumberOfPaths = mApp.Scalars("FBrow_NumPasses").ValuePureSI
                    ' Heater types 2 and 3 halve the pass count and type 4 quarters it, rounding
                    ' down. For example, type 2 with 7 passes gives Floor(3.5) = 3, and type 4
                    ' with 10 passes gives 2.
                    If (.FiredHeaterType = 2) Then .NumberOfPaths = System.Math.Floor(mApp.Scalars("FBrow_NumPasses").ValuePureSI / 2)
                    If (.FiredHeaterType = 3) Then .NumberOfPaths = System.Math.Floor(mApp.Scalars("FBrow_NumPasses").ValuePureSI / 2)
                    If (.FiredHeaterType = 4) Then .NumberOfPaths = System.Math.Floor(mApp.Scalars("FBrow_NumPasses").ValuePureSI / 4)

                    .NumberOfZones = mApp.Scalars("FBzone_NumZones").ValuePureSI
                    ' Heater types above 2 read their layout from Fbox_TubeRowLayoutBox together
                    ' with a stored orientation. Lower types take the cylindrical branch below.
                    If (.FiredHeaterType > 2) Then
                        .TubeRowLayout = mApp.Scalars("Fbox_TubeRowLayoutBox").ValuePureSI - 1
                        .TubeOrientation = mApp.Scalars("FBrow_TubeOrientation").ValuePureSI
                        ' Layout 6 (stored value 7) replaces the path count from above with one
                        ' divided by the number of lines. For example, type 3 with 8 passes on 2
                        ' lines gives 4, and type 4 with 16 passes on 2 lines gives 16/2/2 = 4.
                        ' When NumLines is 0 the earlier value is kept.
                        If (.TubeRowLayout = 6) Then
                            .NumCells = mApp.Scalars("FBox_NumCells").ValuePureSI
                            .NumLines = mApp.Scalars("FBrow_NumLines").ValuePureSI
                            If .FiredHeaterType = 3 And .NumLines > 0 Then
                                .NumberOfPaths = System.Math.Floor(mApp.Scalars("FBrow_NumPasses").ValuePureSI / .NumLines)
                            End If
                            If .FiredHeaterType = 4 And .NumLines > 0 Then
                                .NumberOfPaths = System.Math.Floor(mApp.Scalars("FBrow_NumPasses").ValuePureSI / 2 / .NumLines)
                            End If

                        End If
                        ' Layouts 4 and 5 also override the earlier division. Type 3 uses the full
                        ' pass count and type 4 uses half, so 10 passes become 10 and 5
                        ' respectively.
                        If (.TubeRowLayout = 4 Or .TubeRowLayout = 5) Then
                            If .FiredHeaterType = 3 Then
                                .NumberOfPaths = System.Math.Floor(mApp.Scalars("FBrow_NumPasses").ValuePureSI)
                            End If
                            If .FiredHeaterType = 4 Then
                                .NumberOfPaths = System.Math.Floor(mApp.Scalars("FBrow_NumPasses").ValuePureSI / 2)
                            End If

                        End If
                    Else
                        ' In the cylindrical branch, orientation follows the shifted layout
                        ' whenever that is 1 or more, and is otherwise forced to 1. A stored 3
                        ' gives layout 2 and orientation 2; a stored 1 gives layout 0 and
                        ' orientation 1.
                        .TubeRowLayout = mApp.Scalars("Fbox_TubeRowLayoutCyl").ValuePureSI - 1
                        If .TubeRowLayout >= 1 Then
                            .TubeOrientation = .TubeRowLayout
                        Else
                            .TubeOrientation = 1
                        End If
                    End If

                    .TubeLength = mApp.Scalars("FBrow_TubeLength").ValuePureSI
                    .RoofTubeLength = mApp.Scalars("FBroof_TubeLength").ValuePureSI
                    .RoofTubeOrientation = mApp.Scalars("FBroof_TubeOrientation").ValuePureSI
                    .TubeWallClearance = mApp.Scalars("FBrow_TubeClearance").ValuePureSI
                    .FirstTubeHeight = mApp.Scalars("FBrow_Tube1ToEdgeDistance").ValuePureSI

                    ' The stored direction is shifted to 0 or 1. Direction 0 numbers the wall
                    ' tubes upward from 1, and direction 1 numbers them downward from the total.
                    .FlowDirection = mApp.Scalars("FBrow_FlowDirection").ValuePureSI - 1
                    nTubeCount = 0
                    ' Roof groups are skipped in this count because roof tubes get their own
                    ' index, nRoofTube, in the loop below.
                    If .FlowDirection = 1 Then
                        ' The group count covers wall and roof groups together, because the
                        ' per-group arrays index both kinds in one sequence.
                        Dim nNumTubeGroups As Short
                        nNumTubeGroups = mApp.Scalars("FBrow_NumTubeGroups").ValuePureSI + mApp.Scalars("FBroof_NumTubeGroups").ValuePureSI
                        For nTubeGroup = 1 To nNumTubeGroups
                            If mApp.Arrays("FBtube_Location").ValuesPureSI(nTubeGroup) <> e_TubeLocation.Roof Then
                                nTubeCount += mApp.Arrays("FBtube_NumSeries").ValuesPureSI(nTubeGroup)
                            End If
                        Next
                        ' The extra 1 is needed because the loop below decrements before
                        ' assigning. With non-roof groups of 3 and 4 tubes the count starts at 8,
                        ' so the tubes are stored at indexes 7 down to 1 and index 0 is never
                        ' used.
                        nTubeCount += 1
                    End If

                    Dim nRoofTube As Short
                    nRoofTube = 0
                    Dim nNumTubeGroupes As Short
                    nNumTubeGroupes = mApp.Scalars("FBrow_NumTubeGroups").ValuePureSI + mApp.Scalars("FBroof_NumTubeGroups").ValuePureSI
                    ' Walks the groups in the same order as the counting loop, giving each tube
                    ' one slot in TubeDiameter and TubeSeparation.
                    For nTubeGroup = 1 To nNumTubeGroupes
                        If mApp.Arrays("FBtube_Location").ValuesPureSI(nTubeGroup) <> e_TubeLocation.Roof Then
                            For nTubeInGroup = 1 To mApp.Arrays("FBtube_NumSeries").ValuesPureSI(nTubeGroup)
                                If .FlowDirection = 0 Then
                                    nTubeCount += 1
                                End If
                                If .FlowDirection = 1 Then
                                    nTubeCount -= 1
                                End If

                                .TubeDiameter(nTubeCount) = mApp.Arrays("FBtube_OutsideDiameter").ValuesPureSI(nTubeGroup)

                                ' With a double-pass layout, separation is scaled by the number of
                                ' paths. For example, 2 paths with a group separation of 0.1 store
                                ' 0.2.
                                If .PathLayout = e_PassLayout.DoublePass Then
                                    .TubeSeparation(nTubeCount) = .NumberOfPaths * mApp.Arrays("FBtube_Separation").ValuesPureSI(nTubeGroup)
                                Else
                                    .TubeSeparation(nTubeCount) = mApp.Arrays("FBtube_Separation").ValuesPureSI(nTubeGroup)
                                End If
                            Next
                        Else
                            ' Roof tubes are always numbered upward from 1 in their own arrays,
                            ' whatever the flow direction.
                            For nTubeInGroup = 1 To mApp.Arrays("FBtube_NumSeries").ValuesPureSI(nTubeGroup)
                                nRoofTube += 1
                                .RoofTubeDiameter(nRoofTube) = mApp.Arrays("FBtube_OutsideDiameter").ValuesPureSI(nTubeGroup)
                                If .PathLayout = e_PassLayout.DoublePass Then
                                    .RoofTubeSeparation(nRoofTube) = .NumberOfPaths * mApp.Arrays("FBtube_Separation").ValuesPureSI(nTubeGroup)
                                Else
                                    .RoofTubeSeparation(nRoofTube) = mApp.Arrays("FBtube_Separation").ValuesPureSI(nTubeGroup)
                                End If
                            Next
                        End If
                    Next
                    .TwinCentreRowLayout = 30
                    .DisplayExchangerDiagram()
                End With
            Case "FIRE_Tube_Layout"
                With FireExchangerDiagram1

                    ' With no convection banks there is nothing to draw, so the diagram is left
                    ' cleared.
                    If (mApp.Scalars("Fbox_NumCbanks").Value = 0) Then Exit Sub

                    ' If any input for the selected bank is still uninitialized in the engine, the
                    ' method returns before anything is drawn. Or evaluates every status check,
                    ' not just until the first match.
                    If mApp.Arrays("Cbank_TubeNumber").EngineStatus(m_ConvectionBank) = ATVEngineStatus.esNotInitialized Or _
                    mApp.Arrays("Cbank_TubePitch").EngineStatus(m_ConvectionBank) = ATVEngineStatus.esNotInitialized Or _
                    mApp.Arrays("Cbank_TubeLayout").EngineStatus(m_ConvectionBank) = ATVEngineStatus.esNotInitialized Or _
                    mApp.Arrays("CBtube_OutsideDiameter").EngineStatus(m_ConvectionBank) = ATVEngineStatus.esNotInitialized Or _
                    mApp.Arrays("Cbank_NumPathsInRow").EngineStatus(m_ConvectionBank) = ATVEngineStatus.esNotInitialized Or _
                    mApp.Arrays("Cbank_NumRows").EngineStatus(m_ConvectionBank) = ATVEngineStatus.esNotInitialized Or _
                    mApp.Arrays("Cbank_NumTubesInPathInRow").EngineStatus(m_ConvectionBank) = ATVEngineStatus.esNotInitialized Or _
                    mApp.Arrays("CBtube_PitchInRow").EngineStatus(m_ConvectionBank) = ATVEngineStatus.esNotInitialized Or _
                    mApp.Arrays("CBtube_RowPitch").EngineStatus(m_ConvectionBank) = ATVEngineStatus.esNotInitialized Then


                        Exit Sub
                    End If
                    .DrawingName = m_DrawingName    'FIRE_tube_Layout drawing
                    Dim nCbTubeGroup As Short
                    Dim nPathsInRow, nRows, nTubesPerPath As Short
                    Dim dTubePitch, dOutsideDiam, dTubeLayout, dlongitudinalPitch, dtransversePitch As Single

                    ' Cbank_TubeNumber gives the tube group used by this bank. The outside
                    ' diameter below is looked up by that group number, not by the bank index.
                    nCbTubeGroup = mApp.Arrays("Cbank_TubeNumber").ValuesPureSI(m_ConvectionBank)
                    dTubePitch = mApp.Arrays("Cbank_TubePitch").ValuesPureSI(m_ConvectionBank)
                    dTubeLayout = mApp.Arrays("Cbank_TubeLayout").ValuesPureSI(m_ConvectionBank)
                    dOutsideDiam = mApp.Arrays("CBtube_OutsideDiameter").ValuesPureSI(nCbTubeGroup)
                    nPathsInRow = mApp.Arrays("Cbank_NumPathsInRow").ValuesPureSI(m_ConvectionBank)
                    nRows = mApp.Arrays("Cbank_NumRows").ValuesPureSI(m_ConvectionBank)
                    nTubesPerPath = mApp.Arrays("Cbank_NumTubesInPathInRow").ValuesPureSI(m_ConvectionBank)
                    dtransversePitch = mApp.Arrays("CBtube_PitchInRow").ValuesPureSI(m_ConvectionBank)
                    dlongitudinalPitch = mApp.Arrays("CBtube_RowPitch").ValuesPureSI(m_ConvectionBank)

                    .TubePitch = dTubePitch
                    .TubeLayout = dTubeLayout
                    .TubeOutsideDiameter = dOutsideDiam
                    .NumberOfPaths = nPathsInRow
                    .NumberOfRows = nRows
                    .NumberOfTubesPerPath = nTubesPerPath


                    .TransversePitch = dtransversePitch
                    .LongitudinalPitch = dlongitudinalPitch
                    .FirstTubeRight = True
                    ' An overall flow direction of 1 sets counter-current flow; any other value
                    ' clears it. The rows-in-series flag below follows the same rule.
                    If mApp.Arrays("Cbank_OverallFlowDirection").ValuesPureSI(m_ConvectionBank) = 1 Then
                        .CounterCurrentFlow = True
                    Else
                        .CounterCurrentFlow = False
                    End If
                    If mApp.Arrays("Cbank_RowsInSeries").ValuesPureSI(m_ConvectionBank) = 1 Then
                        .FlowPatternInSeries = True
                    Else
                        .FlowPatternInSeries = False
                    End If
                    .DisplayExchangerDiagram()
                    ' After drawing, the width is shrunk by a factor of 0.999. TubeLayout_Resize
                    ' then sets Width and Height again from the control's actual size.
                    FireExchangerDiagram1.Width = FireExchangerDiagram1.Width * 0.999
                    TubeLayout_Resize()
                End With
            Case "FIRE_Convection_Bank_Layout"
                With FireExchangerDiagram1
                    .DrawingName = m_DrawingName   'Convection Bank Layout
                    .NumberOfConvectionBanks = mApp.Scalars("Fbox_NumCbanks").ValuePureSI
                    ' Fills per-bank arrays indexed from 1 to the bank count. If the count is 0
                    ' the loop is skipped and only the layout and firebox count are set.
                    For nBank = 1 To .NumberOfConvectionBanks
                        .BankStreamNumber(nBank) = mApp.Arrays("Cbank_Stream").ValuesPureSI(nBank)
                        ' The stream name is looked up by the bank's stream number, so Strm_Name
                        ' must have an entry for every stream a bank refers to.
                        .BankStreamName(nBank) = mApp.Arrays("Strm_Name").szValuesPureSI(.BankStreamNumber(nBank))

                        .BankStreamInflowFrom(nBank) = mApp.Arrays("Cbank_FlowHistory").ValuesPureSI(nBank)
                        .BankStreamOutflowTo(nBank) = mApp.Arrays("Cbank_StreamOutflowTo").ValuesPureSI(nBank)
                        .BankStreamFlowDirection(nBank) = mApp.Arrays("Cbank_OverallFlowDirection").ValuesPureSI(nBank)
                        .BankStreamRows(nBank) = mApp.Arrays("Cbank_NumRows").ValuesPureSI(nBank)
                        ' The tube total is rows times paths per row times tubes per path in row.
                        ' For example, 4 rows, 2 paths and 6 tubes give 48.
                        .BankStreamTubes(nBank) = mApp.Arrays("Cbank_NumRows").ValuesPureSI(nBank) * mApp.Arrays("Cbank_NumPathsInRow").ValuesPureSI(nBank) * mApp.Arrays("Cbank_NumTubesInPathInRow").ValuesPureSI(nBank)
                    Next
                    .TubeRowLayout = mApp.Scalars("Fbox_TubeRowLayout").ValuePureSI - 1
                    .NumberOfFireboxes = mApp.Scalars("Fbox_NumFireboxesInDrawing").ValuePureSI
                    .DisplayExchangerDiagram()
                End With

        End Select
    End Sub

    Public WriteOnly Property Required() As Boolean
        Set(ByVal Value As Boolean)

        End Set
    End Property

    ''' <summary>
    ''' Reports 1 in every case.
    ''' </summary>
    Public ReadOnly Property Status() As Short
        Get
            Status = 1
        End Get
    End Property


    Public WriteOnly Property Unit() As String
        Set(ByVal Value As String)

        End Set
    End Property

    Public ReadOnly Property ControlParent() As Object
        Get

        End Get
    End Property

    ''' <summary>
    ''' The application object behind every data read, unit lookup and Excel query. SetApp sets it
    ''' and UnloadControl sets it back to Nothing.
    ''' </summary>
    Dim mApp As IATVApp

    Public Property Enabled() As Boolean
        Get
            Enabled = Me.IsEnabled
        End Get
        Set(ByVal Value As Boolean)

        End Set
    End Property

    #Region "Public Properties"

    Private Const m_def_DrawingName As String = ""
    Private Const m_def_ConvectionBank As Short = 1
    ''' <summary>
    ''' Selects the Refresh case. It defaults to an empty string, which matches no case.
    ''' </summary>
    Dim m_DrawingName As String
    ''' <summary>
    ''' The 1-based convection bank index used by the tube layout drawing. It defaults to 1.
    ''' </summary>
    Dim m_ConvectionBank As Short

    Public Property DrawingName() As String
        Get
            DrawingName = m_DrawingName
        End Get
        Set(ByVal Value As String)
            m_DrawingName = Value
        End Set
    End Property

    Public Property ConvectionBank() As Short
        Get
            ConvectionBank = m_ConvectionBank
        End Get
        Set(ByVal Value As Short)
            ' A redraw happens only when the value changes, and 0 is stored as 1. Setting 0 while
            ' the bank is already 1 still redraws, because the 0 <> 1 test passes first.
            If m_ConvectionBank <> Value Then
                If Value = 0 Then
                    m_ConvectionBank = 1
                    Refresh()
                Else : m_ConvectionBank = Value : Refresh()
                End If
            End If
        End Set
    End Property

    Public Event ShellZoomChanged(ByVal Sender As Object, ByVal e As AspenTech.EDR.Infrastructure.Events.ShellZoomChangedEventArgs)

#End Region

    ''' <summary>
    ''' The control takes the parent's full width and is 360 units shorter than the parent.
    ''' </summary>
    Public Sub Resize(ByRef wParent As Single, ByRef hParent As Single)
        Me.Width = wParent
        Me.Height = hParent - 360
    End Sub 'Set the Width and Height of the control to fit in its container object

    ''' <summary>
    ''' Stores the application and draws at once, so DrawingName should be set before this call to
    ''' get a drawing the first time.
    ''' </summary>
    Public Sub SetApp(ByVal pApp As IATVApp)
        mApp = pApp
        SetData()
    End Sub

    'The control drops its reference as the active control of the ATVapp service
    'and sets the ATVapp object variable to Nothing.
    Public Sub UnloadControl()
        ' Clearing the active control has to come before mApp is set to Nothing, since it goes
        ' through mApp. After this, nothing that reads mApp can run until SetApp is called again.
        mApp.ATVService.ActiveControl = Nothing
        mApp = Nothing
    End Sub

    'Sub to display current data.  This will mimic a "Show Data" command.
    Public Sub SetData()
        Refresh()
    End Sub

    'Sub to load current English or SI unit.  This will mimic a "Show SI/ EN" unit command.
    Public Sub SetUnit()
        ' SetUnit and SetData both end in the same full Refresh.
        Refresh()
    End Sub

    Public Sub SetMonitor(ByRef Monitor As Object, ByRef ParentName As String)

    End Sub

    ''' <summary>
    ''' The diagram asks for display text for a length. Output unit code 2 selects inches and any
    ''' other code selects millimetres, and the formatted result is returned in sValue.
    ''' </summary>
    Private Sub FireExchangerDiagram1_ConvertLength(ByVal eventSender As System.Object, ByVal eventArgs As FireExchangerDiagram.ConvertLengthEventArgs) Handles fireExchangerDiagram.ConvertLength
        Dim sOutputUnits As String

        Select Case eventArgs.OutputUnits
            Case 2
                sOutputUnits = "in"
            Case Else
                sOutputUnits = "mm"
        End Select
        eventArgs.sValue = ConvertValue("LengthShort", eventArgs.Length, sOutputUnits)
    End Sub

    Private Sub FireExchangerDiagram1_ExcelEnabled(ByVal eventSender As System.Object, ByVal eventArgs As FireExchangerDiagram.ExcelEnabledEventArgs) Handles fireExchangerDiagram.ExcelEnabled
        ' Answers the diagram's query straight from the application's Excel setting.
        eventArgs.Enabled = mApp.EnableExcel
    End Sub

    Private Sub FireExchangerDiagram1_MouseClickEvent(ByVal eventSender As System.Object, ByVal eventArgs As FireExchangerDiagram.MouseClickEventArgs) Handles fireExchangerDiagram.MouseClick
        ' Every diagram click attaches the popup menu and opens it immediately, rather than
        ' waiting for the usual right-click.
        Me.ContextMenu = mnuPopup
        Me.ContextMenu.IsOpen = True
    End Sub

    Private Sub FireExchangerDiagram1_ShellZoomChanged(ByVal eventSender As System.Object, ByVal eventArgs As AspenTech.EDR.Infrastructure.Events.ShellZoomChangedEventArgs) Handles fireExchangerDiagram.ShellZoomChanged
        ' Re-raises the diagram's zoom change to this control's listeners, passing on the original
        ' sender and a new argument with the same zoom value.
        RaiseEvent ShellZoomChanged(eventSender, New AspenTech.EDR.Infrastructure.Events.ShellZoomChangedEventArgs(eventArgs.ZoomToSet))
    End Sub
    Public Sub mnuCopy_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuCopy.Click
        FireExchangerDiagram1.Copy()
    End Sub

    Private Sub mnuRefresh_Click(ByVal sender As System.Object, ByVal args As System.Windows.RoutedEventArgs) Handles mnuRefresh.Click
        Me.Refresh()
    End Sub

    Public Sub mnuPrint_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuPrint.Click
        FireExchangerDiagram1.PrintPicture()
    End Sub

    Public Sub mnuSaveAs_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuSaveAs.Click

        Dim drawingType As FireExchangerDiagram.eDrawingType

        Dim dialog As New Microsoft.Win32.SaveFileDialog()

        dialog.DefaultExt = "png"
        ' FilterIndex is 1-based in the order of this filter string. The Select below depends on
        ' that order, so a new format must be added at the same position in both places.
        dialog.Filter = "PNG Files (*.png)|*.png|Bitmap Files (*.bmp)|*.bmp|JPEG Files (*.jpg)|*.jpg|GIF Files (*.gif)|*.gif|TIFF Files (*.tif)|*.tif|Windows Media Photo Files (*.wdp)|*.wdp|DXF Files (*.dxf)|*.dxf"
        dialog.FileName = ""
        Dim dialogResult As Nullable(Of Boolean) = dialog.ShowDialog()
        If dialogResult.HasValue AndAlso dialogResult.Value Then

            Select Case dialog.FilterIndex
                Case 1
                    'PNG
                    drawingType = ATVFireExchangeDiagram.FireExchangerDiagram.eDrawingType.PNG
                Case 2
                    'BMP
                    drawingType = ATVFireExchangeDiagram.FireExchangerDiagram.eDrawingType.BMP

                Case 3
                    'JPG
                    drawingType = ATVFireExchangeDiagram.FireExchangerDiagram.eDrawingType.JPG

                Case 4
                    'GIF
                    drawingType = ATVFireExchangeDiagram.FireExchangerDiagram.eDrawingType.GIF

                Case 5
                    'TIFF
                    drawingType = ATVFireExchangeDiagram.FireExchangerDiagram.eDrawingType.TIF

                Case 6
                    'WDP
                    drawingType = ATVFireExchangeDiagram.FireExchangerDiagram.eDrawingType.WDP

                Case 7
                    drawingType = ATVFireExchangeDiagram.FireExchangerDiagram.eDrawingType.DXF

            End Select
            Try
                ' An existing file is deleted before saving. If the delete or the save fails, the
                ' exception text is shown in a message box and nothing more is done.
                If IO.File.Exists(dialog.FileName) Then
                    IO.File.Delete(dialog.FileName)
                End If


                FireExchangerDiagram1.SavePictureAs(drawingType, dialog.FileName)
            Catch exc As Exception
                MessageBox.Show(exc.Message)
            End Try
        End If


    End Sub

    Public Function GetBottom(ByRef nTop As Integer) As Integer
        Dim PictureHeight As Integer

        ' A nonzero hMf counts as True here.
        If FireExchangerDiagram1.hMf Then
            'hMf is 0 if the control hasn't talked to the engine since its first loaded.
            PictureHeight = FireExchangerDiagram1.PreferredAspectRatio * 10757
            ' The returned value is nTop plus a height computed from the diagram's preferred
            ' aspect ratio.
            GetBottom = nTop + PictureHeight
        Else 'Until data is sent to the control, this value needs to be something that
            'will avoid overlapping the table on the next page below it.
            GetBottom = -1
        End If
    End Function

    Private Sub UserControl_InitProperties()

        m_DrawingName = m_def_DrawingName
        m_ConvectionBank = m_def_ConvectionBank
    End Sub

    Private Sub FireDiagram_Resize(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.SizeChangedEventArgs) Handles MyBase.SizeChanged
    End Sub

    ''' <summary>
    ''' Fits the diagram inside the control while keeping its shape. PreferredAspectRatio is height
    ''' over width. With ratio 0.5 and a 400 by 150 control, 150 is below 200, so the diagram
    ''' becomes 300 wide and 150 high. In a 400 by 300 control it becomes 400 wide and 200 high.
    ''' </summary>
    Private Sub TubeLayout_Resize()

        'this sub is used to make the form keep its shape when resized.
        Dim WidthOverHeight As Single
        Dim ratio As Single

        With FireExchangerDiagram1

            ratio = .PreferredAspectRatio

            WidthOverHeight = (1 / ratio)
            If Me.ActualHeight < ratio * Me.ActualWidth Then
                .Width = WidthOverHeight * Me.ActualHeight
                .Height = Me.ActualHeight
            Else
                .Height = ratio * Me.ActualWidth
                .Width = Me.ActualWidth
            End If
            ' Clears the control's background after the resize.
            Me.Background = Nothing
        End With
    End Sub

    Private Function ConvertValue(ByRef sType As String, ByRef vValue As Single, ByRef OutputUnits As String) As String
        Dim uom As ATVInterfacesVB.IATVUOMCls
        Dim vResult As Single

        ' Gets the unit object for the measurement type, for example LengthShort. Values arrive in
        ' its default unit.
        uom = mApp.ATVService.GetUom(sType)

        With uom

            ' Converts from the default unit to the requested one, trims the number for that unit,
            ' then adds a space and the unit's display text.
            vResult = .ConvertUnit(vValue, .DefaultUOM, .GetUOMIndex(OutputUnits))
            ConvertValue = .Trim_Renamed(vResult, .GetUOMIndex(OutputUnits)) & " " & .GetUomString(OutputUnits)

        End With
    End Function
    ''' <summary>
    ''' Same action as the Copy menu item.
    ''' </summary>
    Public Function CopyDrawingToClipboard() As Integer

        FireExchangerDiagram1.Copy()

    End Function

    Public Sub New()

        InitializeComponent()
        ' Sets the defaults after InitializeComponent, so the diagram field exists before anything
        ' can refresh.
        Call UserControl_InitProperties()

    End Sub

#Region " IShellZoomable "

    Public ReadOnly Property SupportsZoom() As Boolean Implements AspenTech.EDR.Infrastructure.Interfaces.IShellZoomable.SupportsZoom
        Get
            ' When the diagram does not implement IShellZoomable, zoom is reported as unsupported.
            ' Zoom and ZoomToFit below then do nothing.
            Dim shellZoom As AspenTech.EDR.Infrastructure.Interfaces.IShellZoomable = TryCast(Me.FireExchangerDiagram1, AspenTech.EDR.Infrastructure.Interfaces.IShellZoomable)
            If Not (shellZoom Is Nothing) Then
                Return shellZoom.SupportsZoom
            End If

            Return False
        End Get
    End Property

    Public Sub Zoom(ByVal oldValue As Double, ByVal newValue As Double) Implements AspenTech.EDR.Infrastructure.Interfaces.IShellZoomable.Zoom
        Dim shellZoom As AspenTech.EDR.Infrastructure.Interfaces.IShellZoomable = TryCast(Me.FireExchangerDiagram1, AspenTech.EDR.Infrastructure.Interfaces.IShellZoomable)
        If Not (shellZoom Is Nothing) Then
            shellZoom.Zoom(oldValue, newValue)
        End If
    End Sub

    Public Sub ZoomToFit() Implements AspenTech.EDR.Infrastructure.Interfaces.IShellZoomable.ZoomToFit
        Dim shellZoom As AspenTech.EDR.Infrastructure.Interfaces.IShellZoomable = TryCast(Me.FireExchangerDiagram1, AspenTech.EDR.Infrastructure.Interfaces.IShellZoomable)
        If Not (shellZoom Is Nothing) Then
            shellZoom.ZoomToFit()
        End If
    End Sub

    ''' <summary>
    ''' Gets the current zoom factor.
    ''' </summary>
    Public ReadOnly Property CurrentZoomFactor() As Double Implements AspenTech.EDR.Infrastructure.Interfaces.IShellZoomable.CurrentZoomFactor
        Get
            ' Unlike the other zoom members, this calls the diagram directly without the interface
            ' check.
            Return FireExchangerDiagram1.GetCurrentZoomFactor()
        End Get
    End Property

#End Region

End Class
