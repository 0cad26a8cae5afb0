' Stand-in for the outside framework's collection and string extensions: only the members the library calls.
Imports System.Runtime.CompilerServices

Namespace BellaLin.Framework.Net5.Extensions

    Public Module CollectionExtensions

        ''' <summary>Adds the pair when the key is new; an existing key keeps its value.</summary>
        <Extension>
        Public Sub SafeAdd(Of TKey, TValue)(dictionary As Dictionary(Of TKey, TValue), key As TKey, value As TValue)
            dictionary.TryAdd(key, value)
        End Sub

        ''' <summary>The value under the key, or Nothing when the key is missing.</summary>
        <Extension>
        Public Function SafeGet(Of TKey, TValue)(dictionary As Dictionary(Of TKey, TValue), key As TKey) As TValue
            Dim value As TValue = Nothing
            dictionary.TryGetValue(key, value)
            Return value
        End Function

        <Extension>
        Public Function AllValuesAreDifferent(values As IEnumerable(Of Integer)) As Boolean
            Return values.Distinct().Count() = values.Count()
        End Function

        <Extension>
        Public Function IsNullOrWhiteSpace(value As String) As Boolean
            Return String.IsNullOrWhiteSpace(value)
        End Function

    End Module

End Namespace
