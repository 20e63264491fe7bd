' Stand-in for the host shell's units of measure: a class for one kind of quantity that
' converts its values between units and writes them with a unit's label.

Public Interface IATVUOMCls
    ReadOnly Property DefaultUOM As Integer
    Function ConvertUnit(ByVal value As Single, ByVal fromIndex As Integer, ByVal toIndex As Integer) As Single
    Function GetUOMIndex(ByVal name As String) As Integer
    Function Trim_Renamed(ByVal value As Single, ByVal index As Integer) As String
    Function GetUomString(ByVal name As String) As String
End Interface

''' <summary>
''' Short lengths. The engine holds them in metres, so the metre is the default unit.
''' </summary>
Public Class LengthShortUom
    Implements IATVUOMCls

    ' The units by index, the size of each in metres, and the decimals each is written with.
    Private ReadOnly m_Names As String() = {"m", "mm", "in"}
    Private ReadOnly m_Metres As Double() = {1, 0.001, 0.0254}
    Private ReadOnly m_Decimals As Integer() = {4, 1, 3}

    Public ReadOnly Property DefaultUOM As Integer Implements IATVUOMCls.DefaultUOM
        Get
            Return 0
        End Get
    End Property

    Public Function ConvertUnit(ByVal value As Single, ByVal fromIndex As Integer, ByVal toIndex As Integer) As Single Implements IATVUOMCls.ConvertUnit
        Return value * m_Metres(fromIndex) / m_Metres(toIndex)
    End Function

    Public Function GetUOMIndex(ByVal name As String) As Integer Implements IATVUOMCls.GetUOMIndex
        Return Array.IndexOf(m_Names, name)
    End Function

    ' The number is rounded to the unit's decimals, and trailing zeros are left out.
    Public Function Trim_Renamed(ByVal value As Single, ByVal index As Integer) As String Implements IATVUOMCls.Trim_Renamed
        Return value.ToString("0." & New String("#"c, m_Decimals(index)))
    End Function

    Public Function GetUomString(ByVal name As String) As String Implements IATVUOMCls.GetUomString
        Return m_Names(GetUOMIndex(name))
    End Function
End Class
