''' <summary>
''' Tests two MyUtility helpers: ListViewItemComparer ordering rows by one column in either
''' direction, and PrevInstance, which should report false when this test process is the only copy
''' running.
''' </summary>
Public Class MyUtilityTests

    <Fact>
    Public Sub ListViewItemComparerSortsByColumnBothWays()
        Dim rows As New ArrayList()
        rows.Add(New ListViewItem(New String() {"a", "2"}))
        rows.Add(New ListViewItem(New String() {"b", "1"}))
        rows.Add(New ListViewItem(New String() {"c", "3"}))
        ' Column 1 holds 2, 1, 3, so ascending puts b first and c last; direction -1 reverses that
        ' order.
        rows.Sort(New MyUtility.ListViewItemComparer(1, 1))
        Assert.Equal("b", CType(rows(0), ListViewItem).Text)
        Assert.Equal("c", CType(rows(2), ListViewItem).Text)
        rows.Sort(New MyUtility.ListViewItemComparer(1, -1))
        Assert.Equal("c", CType(rows(0), ListViewItem).Text)
        Assert.Equal("b", CType(rows(2), ListViewItem).Text)
    End Sub

    <Fact>
    Public Sub PrevInstanceIsFalseForTheOnlyCopy()
        Assert.False(New MyUtility.clsUtility().PrevInstance())
    End Sub

End Class
