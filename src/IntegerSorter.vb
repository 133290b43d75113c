''' <summary>
''' Compares two Objects as Integers in ascending order for non-generic sorting; CType converts
''' each, so a value that doesn't convert makes Compare throw.
''' </summary>
Public Class IntegerSorter
    Implements System.Collections.IComparer

    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
        Dim intX As Integer = CType(x, Integer)
        Dim intY As Integer = CType(y, Integer)
        Return intX.CompareTo(intY)
    End Function
End Class
