Namespace Dao

''' <summary>
''' List に、要素の公開フィールド名を指定した並べ替えを加えたもの。
''' </summary>
Public Class ListCus(Of T)
    Inherits List(Of T)

    ''' <summary>
    ''' pFieldName の公開フィールドの値で並べ替える。同じ値の要素は元の順を保つ。
    ''' </summary>
    Public Sub SortCus(ByVal pFieldName As String, ByVal pSortType As eSortType)
        ' GetField finds public fields only, not properties. An unknown name gives Nothing, and
        ' the key lambda then throws while ToList sorts.
        Dim _Field As System.Reflection.FieldInfo = GetType(T).GetField(pFieldName)
        Dim _Sorted As List(Of T)
        If pSortType = eSortType.DESC Then
            ' OrderBy is stable, which keeps equal values in their old order. ToList copies before
            ' Clear because the query reads Me lazily.
            _Sorted = Me.OrderByDescending(Function(pItem) _Field.GetValue(pItem)).ToList
        Else
            _Sorted = Me.OrderBy(Function(pItem) _Field.GetValue(pItem)).ToList
        End If
        Me.Clear()
        Me.AddRange(_Sorted)
    End Sub

End Class

End Namespace
