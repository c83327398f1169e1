' Stand-in for the FSUIPC client library and the flight simulator behind it.
' The "simulator" is simulator.txt in the working folder: one "OFFSET VALUE" line per offset
' (hex offset without &H, the raw value FSUIPC would hold), "PayloadWeightLbs N" and one line
' per fuel tank ("Left_Main N", ... pounds). No file: the simulator is not running.
Imports System.Globalization
Imports System.IO

''' <summary>
''' Imitates the FSUIPC client with a text file in place of a running simulator: Process reads the
''' file, lets each live Offset of the given group exchange its value, and rewrites the file only
''' when some offset had a value set by the program.
''' </summary>
Public Enum FSFuelTanks
    Left_Main
    Right_Main
    Centre_Main
    Centre_2
    Centre_3
    Left_Aux
    Left_Tip
    Right_Aux
    Right_Tip
    External_1
    External_2
End Enum

Friend Interface IOffset
    ReadOnly Property Group As String
    Function Exchange(lines As Dictionary(Of String, String)) As Boolean
End Interface

Public Class Offset(Of T)
    Implements IOffset

    Private ReadOnly key As String
    Private ReadOnly groupName As String
    Private current As T
    Private pending As Boolean

    Public Sub New(address As Integer)
        Me.New(Nothing, address, 0)
    End Sub

    ''' <summary>
    ''' The length is ignored here, whereas the real FSUIPC Offset uses it as the byte size of
    ''' string and array offsets.
    ''' </summary>
    Public Sub New(address As Integer, length As Integer)
        Me.New(Nothing, address, length)
    End Sub

    Public Sub New(group As String, address As Integer, length As Integer)
        key = address.ToString("X")
        groupName = group
        current = Simulator.Parse(Of T)(Nothing)
        SyncLock Simulator.Offsets
            Simulator.Offsets.Add(New WeakReference(Me))
        End SyncLock
    End Sub

    Public Property Value As T
        Get
            Return current
        End Get
        Set(value As T)
            current = value
            pending = True
        End Set
    End Property

    Private ReadOnly Property Group As String Implements IOffset.Group
        Get
            Return groupName
        End Get
    End Property

    ' A value the program set is written (True); otherwise the simulator's value is read.
    Private Function Exchange(lines As Dictionary(Of String, String)) As Boolean Implements IOffset.Exchange
        If pending Then
            lines(key) = Convert.ToString(current, CultureInfo.InvariantCulture)
            pending = False
            Return True
        End If
        Dim text As String = Nothing
        lines.TryGetValue(key, text)
        current = Simulator.Parse(Of T)(text)
        Return False
    End Function
End Class

Public Class FSUIPCConnection

    Public Shared Sub Open()
        If Not File.Exists(Simulator.FileName) Then
            ' Throws FileNotFoundException here, where the real library throws its own
            ' FSUIPCException when no simulator answers.
            Throw New FileNotFoundException("No flight simulator is running (" + Simulator.FileName + " not found).")
        End If
    End Sub

    ''' <summary>
    ''' Empty here; the real FSUIPC Close ends the connection to the simulator.
    ''' </summary>
    Public Shared Sub Close()
    End Sub

    Public Shared Sub Process()
        Simulator.Process(Nothing)
    End Sub

    Public Shared Sub Process(group As String)
        Simulator.Process(group)
    End Sub

    Public Shared ReadOnly Property PayloadServices As New PayloadServices()

End Class

Public Class PayloadServices
    Private lines As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

    Public Sub RefreshData()
        lines = Simulator.Read()
    End Sub

    Public ReadOnly Property PayloadWeightLbs As Double
        Get
            Return Simulator.Parse(Of Double)(Lookup("PayloadWeightLbs"))
        End Get
    End Property

    Public Function GetFuelTank(tank As FSFuelTanks) As FuelTank
        Return New FuelTank(Simulator.Parse(Of Double)(Lookup(tank.ToString())))
    End Function

    Private Function Lookup(name As String) As String
        Dim text As String = Nothing
        lines.TryGetValue(name, text)
        Return text
    End Function
End Class

Public Class FuelTank
    Public ReadOnly Property WeightLbs As Double

    Friend Sub New(weight As Double)
        WeightLbs = weight
    End Sub
End Class

Friend Module Simulator
    Public Const FileName As String = "simulator.txt"
    Public ReadOnly Offsets As New List(Of WeakReference)

    ' All lines of the file, by their first word; a missing file throws.
    Public Function Read() As Dictionary(Of String, String)
        Dim lines As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        For Each line In File.ReadAllLines(FileName)
            Dim parts = line.Trim().Split(New Char() {" "c}, 2)
            If parts(0) <> "" Then lines(parts(0)) = If(parts.Length > 1, parts(1), "")
        Next
        Return lines
    End Function

    Public Sub Process(group As String)
        Dim lines = Read()
        Dim written As Boolean = False
        SyncLock Offsets
            Offsets.RemoveAll(Function(w) Not w.IsAlive)
            For Each w In Offsets.ToArray()
                Dim o = TryCast(w.Target, IOffset)
                If o IsNot Nothing AndAlso o.Group = group AndAlso o.Exchange(lines) Then written = True
            Next
        End SyncLock
        If written Then File.WriteAllLines(FileName, lines.Select(Function(kv) kv.Key + " " + kv.Value))
    End Sub

    ' Missing or empty text reads as zero or empty.
    Public Function Parse(Of T)(text As String) As T
        If GetType(T) Is GetType(String) Then Return CType(CObj(If(text, "")), T)
        If String.IsNullOrWhiteSpace(text) Then Return CType(Convert.ChangeType(0, GetType(T)), T)
        Return CType(Convert.ChangeType(Decimal.Parse(text, NumberStyles.Float, CultureInfo.InvariantCulture), GetType(T), CultureInfo.InvariantCulture), T)
    End Function
End Module
