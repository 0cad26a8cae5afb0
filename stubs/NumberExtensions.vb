' Stand-in for the outside framework's number extensions: only the members the library calls.
Imports System.Runtime.CompilerServices

Namespace BellaLin.Framework.Net5.Extensions

    Public Module NumberExtensions

        ''' <summary>The quotient, or the fallback when the divisor is 0.</summary>
        <Extension>
        Public Function SafeDivideBy(value As Decimal, divisor As Decimal, fallback As Decimal) As Decimal
            Return If(divisor = 0D, fallback, value / divisor)
        End Function

        ''' <summary>Nothing when either operand is Nothing; otherwise as the Decimal form.</summary>
        <Extension>
        Public Function SafeDivideBy(value As Decimal?, divisor As Decimal?, fallback As Decimal) As Decimal?
            If Not value.HasValue OrElse Not divisor.HasValue Then Return Nothing
            Return value.Value.SafeDivideBy(divisor.Value, fallback)
        End Function

        <Extension>
        Public Function SafeDivideBy(value As Integer, divisor As Decimal, fallback As Decimal) As Decimal
            Return CDec(value).SafeDivideBy(divisor, fallback)
        End Function

        <Extension>
        Public Function RoundAwayFromZero(value As Decimal, digits As Integer) As Decimal
            Return Math.Round(value, digits, MidpointRounding.AwayFromZero)
        End Function

        ''' <summary>Rounds to the given decimals; a value exactly halfway goes towards the target.</summary>
        <Extension>
        Public Function RoundTowards(value As Decimal, target As Decimal, digits As Integer) As Decimal
            Dim scale = CDec(Math.Pow(10, digits))
            Dim scaled = value * scale
            Dim lower = Math.Floor(scaled)
            Dim fraction = scaled - lower
            If fraction > 0.5D OrElse (fraction = 0.5D AndAlso target * scale > scaled) Then lower += 1
            Return lower / scale
        End Function

        ''' <summary>The matchpoint top for n scores: 2 per result beaten.</summary>
        <Extension>
        Public Function ToTop(numberOfScores As Integer) As Integer
            Return 2 * (numberOfScores - 1)
        End Function

        ''' <summary>The 1-based position of the lower central of n values.</summary>
        <Extension>
        Public Function Median(count As Integer) As Integer
            Return (count + 1) \ 2
        End Function

        <Extension>
        Public Function IsOdd(value As Integer) As Boolean
            Return value Mod 2 <> 0
        End Function

        <Extension>
        Public Function RoundUpward(value As Double) As Integer
            Return CInt(Math.Ceiling(value))
        End Function

        <Extension>
        Public Function RoundToMultipleOfTenNearestToZero(value As Decimal) As Integer
            Return CInt(Math.Truncate(value / 10D) * 10D)
        End Function

        <Extension>
        Public Function RoundToMultipleOfTenFarthestFromZero(value As Decimal) As Integer
            Dim tens = Math.Truncate(value / 10D)
            If tens * 10D <> value Then tens += Math.Sign(value)
            Return CInt(tens * 10D)
        End Function

        <Extension>
        Public Function ToDecimal(value As Decimal?) As Decimal
            Return value.GetValueOrDefault()
        End Function

        <Extension>
        Public Function ToInteger(value As Integer?, defaultValue As Integer) As Integer
            Return value.GetValueOrDefault(defaultValue)
        End Function

    End Module

End Namespace
