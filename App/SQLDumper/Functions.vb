' Holds module-level helpers: one quicksort partition step over Table objects keyed by OrderId,
' and the version string used by the update check.
Namespace SQLDumper
Module Functions
    ''' <summary>
    ''' Takes the element at nLower as pivot, moves OrderIds up to the pivot left and larger ones
    ''' right, then swaps the pivot into nInner and returns it; e.g. OrderIds 5,8,2 become 2,5,8 and
    ''' 1 is returned.
    ''' </summary>
    Function Partition(ByRef tables As ArrayList, _
                       ByVal nLower As Integer, _
                       ByVal nUpper As Integer) As Integer

        Dim nOuter As Integer = nLower + 1
        Dim nInner As Integer = nUpper
        Dim Pivot As Core.Structure.Table = CType(tables(nLower), Core.Structure.Table)
        Dim temp As Core.Structure.Table

        While (nOuter <= nInner)
            While (nOuter <= nInner) AndAlso _
                  CType(tables(nOuter), Core.Structure.Table).OrderId <= Pivot.OrderId
                nOuter += 1
            End While
            While (nOuter <= nInner) AndAlso _
                  CType(tables(nInner), Core.Structure.Table).OrderId > Pivot.OrderId
                nInner -= 1
            End While
            If (nOuter < nInner) Then
                temp = CType(tables(nOuter), Core.Structure.Table)
                tables(nOuter) = tables(nInner)
                tables(nInner) = temp
                nOuter += 1
                nInner -= 1
            End If
        End While
        temp = CType(tables(nLower), Core.Structure.Table)
        tables(nLower) = tables(nInner)
        tables(nInner) = temp
        Return nInner
    End Function

    Public Function Version() As String
        Version = My.Application.Info.Version.Major & "." & My.Application.Info.Version.Minor & "." & My.Application.Info.Version.Revision
    End Function

End Module
End Namespace
