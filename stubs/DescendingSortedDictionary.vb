' Stand-in for the outside framework's DescendingSortedDictionary.
Namespace BellaLin.Framework.Net5.SpecialTypes

    ''' <summary>A SortedDictionary that iterates from the highest key down.</summary>
    Public Class DescendingSortedDictionary(Of TKey, TValue)
        Inherits SortedDictionary(Of TKey, TValue)

        Public Sub New()
            MyBase.New(Collections.Generic.Comparer(Of TKey).Create(Function(x, y) Collections.Generic.Comparer(Of TKey).Default.Compare(y, x)))
        End Sub

    End Class

End Namespace
