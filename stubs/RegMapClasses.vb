' Stand-in for the RegMapClasses library, which can't be had here: the register map and the
' command list, loaded from the comma-separated files that ship with the program.
Imports System.Collections.ObjectModel
Imports System.Globalization
Imports System.IO

Namespace RegMapClasses

    Public Class RegClass
        Public Property Label As String
        Public Property Page As Integer
        Public Property Address As UInt32
        Public Property IsTwosComp As Boolean
        Public Property Scale As Double
    End Class

    Public Class RegMapCollection
        Inherits KeyedCollection(Of String, RegClass)

        ''' <summary>Loads mapFile: a header line, then Label,Page,Address,IsTwosComp,Scale.</summary>
        Public Sub New(Optional ByVal mapFile As String = Nothing)
            If mapFile Is Nothing Then Return
            For Each line As String In File.ReadAllLines(mapFile).Skip(1)
                Dim f() As String = line.Split(","c)
                Add(New RegClass With {.Label = f(0), .Page = CInt(f(1)), .Address = Convert.ToUInt32(f(2), 16),
                    .IsTwosComp = Boolean.Parse(f(3)), .Scale = Double.Parse(f(4), CultureInfo.InvariantCulture)})
            Next
        End Sub

        Protected Overrides Function GetKeyForItem(ByVal item As RegClass) As String
            Return item.Label
        End Function
    End Class

    Public Class CommandClass
        Public Property Label As String
        Public Property RegLabel As String
        Public Property Value As UInt32
        Public Property Delay As Integer
    End Class

    Public Class CommandCollection
        Inherits KeyedCollection(Of String, CommandClass)

        ''' <summary>Loads commandFile: a header line, then Label,RegLabel,Value,Delay (ms).</summary>
        Public Sub New(ByVal commandFile As String)
            For Each line As String In File.ReadAllLines(commandFile).Skip(1)
                Dim f() As String = line.Split(","c)
                Add(New CommandClass With {.Label = f(0), .RegLabel = f(1), .Value = Convert.ToUInt32(f(2), 16), .Delay = CInt(f(3))})
            Next
        End Sub

        Protected Overrides Function GetKeyForItem(ByVal item As CommandClass) As String
            Return item.Label
        End Function
    End Class

End Namespace
