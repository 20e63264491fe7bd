' Stand-in for the host shell's interface to the engine's data, as the shell hands it to a
' control through SetApp. The real shell is a host program and is not rebuilt here.

''' <summary>
''' The engine's data and the shell's services, as a control reads them.
''' </summary>
Public Interface IATVApp
    ReadOnly Property ATVService As ATVService
    ReadOnly Property Scalars(ByVal name As String) As ATVVariable
    ReadOnly Property Arrays(ByVal name As String) As ATVVariable
    ReadOnly Property EnableExcel As Boolean
End Interface

''' <summary>
''' The shell's services: its start-up mode, the active control and the units of measure.
''' </summary>
Public Class ATVService
    ' Above 2, FireDiagram disables Save As and Print.
    Public Property StartUpMode As Short
    Public Property ActiveControl As Object

    ' Only short lengths are known here.
    Public Function GetUom(ByVal sType As String) As IATVUOMCls
        If sType = "LengthShort" Then Return New LengthShortUom
        Return Nothing
    End Function
End Class

''' <summary>
''' One named variable of the engine: a scalar is a variable with one item. Items are
''' numbered from 1, and an item that the engine doesn't hold reads as 0, or as empty text.
''' </summary>
Public Class ATVVariable
    Private ReadOnly m_Values As String()

    Public Sub New(ByVal values As String())
        m_Values = values
    End Sub

    Public ReadOnly Property Value As Double
        Get
            Return ValuesPureSI(1)
        End Get
    End Property

    Public ReadOnly Property ValuePureSI As Double
        Get
            Return ValuesPureSI(1)
        End Get
    End Property

    Public ReadOnly Property ValuesPureSI(ByVal index As Integer) As Double
        Get
            Return Val(szValuesPureSI(index))
        End Get
    End Property

    Public ReadOnly Property szValuesPureSI(ByVal index As Integer) As String
        Get
            If EngineStatus(index) = ATVEngineStatus.esNotInitialized Then Return ""
            Return m_Values(index - 1)
        End Get
    End Property

    Public ReadOnly Property EngineStatus(ByVal index As Integer) As ATVEngineStatus
        Get
            If index >= 1 And index <= m_Values.Length Then Return ATVEngineStatus.esInitialized
            Return ATVEngineStatus.esNotInitialized
        End Get
    End Property
End Class

Public Enum ATVEngineStatus
    esNotInitialized = 0
    esInitialized = 1
End Enum

' The engine numbers its options from 1. Option 1 of a tube group's location is the
' radiant wall.
Public Enum e_TubeLocation
    Roof = 2
End Enum

' Option 1 of the pass layout is a single pass.
Public Enum e_PassLayout
    DoublePass = 2
End Enum
