' Stand-in for the host shell's application object: it hands a control the engine's data
' from a plain text file that holds one name a line, followed by its values, separated by
' blanks.

Public Class ATVFileApp
    Implements IATVApp

    Private ReadOnly m_Variables As New Dictionary(Of String, ATVVariable)
    Private ReadOnly m_Service As New ATVService

    Public Sub New(ByVal path As String)
        For Each line As String In IO.File.ReadAllLines(path)
            Dim words As String() = line.Split(New Char() {" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
            If words.Length > 0 Then m_Variables(words(0)) = New ATVVariable(words.Skip(1).ToArray())
        Next
        ' The shell's own settings come from the same file.
        m_Service.StartUpMode = Scalars("StartUpMode").ValuePureSI
    End Sub

    Public ReadOnly Property ATVService As ATVService Implements IATVApp.ATVService
        Get
            Return m_Service
        End Get
    End Property

    Public ReadOnly Property Scalars(ByVal name As String) As ATVVariable Implements IATVApp.Scalars
        Get
            Return Arrays(name)
        End Get
    End Property

    ' A name that the file doesn't hold reads as a variable with no items.
    Public ReadOnly Property Arrays(ByVal name As String) As ATVVariable Implements IATVApp.Arrays
        Get
            If m_Variables.ContainsKey(name) Then Return m_Variables(name)
            Return New ATVVariable(New String() {})
        End Get
    End Property

    ' 1 in the file is True.
    Public ReadOnly Property EnableExcel As Boolean Implements IATVApp.EnableExcel
        Get
            Return Scalars("EnableExcel").ValuePureSI = 1
        End Get
    End Property
End Class
