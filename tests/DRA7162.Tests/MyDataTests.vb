Imports MyData

Public Class MyDataTests

    Private Function NewCollection() As clsItemCollection
        ' Three item types are keyed 1 (String), 2 (Single, format "0.00") and 12 (Double).
        ' SetInit(3) is called once all items are added, and the tests use positions 0 to 2.
        Dim c As New clsItemCollection()
        Dim sng As New clsItemSingle()
        sng.sFormat = "0.00"
        c.Add(2, sng)
        c.Add(1, New clsItemString())
        c.Add(12, New clsItemDouble())
        c.SetInit(3)
        Return c
    End Function

    <Fact>
    Public Sub CollectionKeepsKeyOrderAndFormatsRowsWithHolesEmpty()
        Dim c As clsItemCollection = NewCollection()
        ' Column order follows the sorted keys 1, 2, 12. Values go in one tab apart, with one
        ' vbCrLf-ended line per position, 0 and 1.
        c.SetValueByKey(1, 0, "a")
        c.SetValueByKey(2, 0, 1.5F)
        c.SetValueByKey(12, 0, 2.25)
        c.SetValueByKey(1, 1, "b")
        c.SetValueByKey(12, 1, -3.0)
        ' key 12 sorts after key 2 because keys are padded; position 1 of the Single is a hole
        Assert.Equal("a" & vbTab & "1.50" & vbTab & "2.25" & vbCrLf & "b" & vbTab & vbTab & "-3" & vbCrLf,
                     c.GetValueStringWithFormatByIndex(0, 0, 2, 1, vbCrLf))
    End Sub

    <Fact>
    Public Sub MaxMinSkipsHoleDataInTheViewRange()
        Dim c As clsItemCollection = NewCollection()
        ' Position 1 of key 12 is never set, so the view range 0 to 2 covers a hole that SetMaxMin
        ' must pass over.
        c.SetValueByKey(12, 0, 4.0)
        c.SetValueByKey(12, 2, -1.0)
        c.SetViewPoint(0, 2)
        ' SetMaxMin has to run after SetViewPoint and before either getter, since the getters read
        ' the results it stores.
        c.SetMaxMin()
        Dim dblMax As Double, dblMin As Double, nAt As Integer
        c.GetMaxValueByKey(12, nAt, dblMax)
        Assert.Equal(4.0, dblMax)
        c.GetMinValueByKey(12, nAt, dblMin)
        Assert.Equal(-1.0, dblMin)
        ' nAt gives the position of the minimum. Here that is 2, where −1.0 was stored.
        Assert.Equal(2, nAt)
    End Sub

    <Fact>
    Public Sub DivisionAndMultiplicationLeaveHolesMissing()
        Dim c As clsItemCollection = NewCollection()
        c.SetValueByKey(2, 0, 3.0F)
        c.SetValueByKey(12, 0, 4.0)
        ' 3.0 / 2 × 10 = 15, shown as "15.00" through the Single's format. 4.0 / 2 × 10 = 20 on
        ' the Double, shown as "20". Position 1 is a hole in both, so that line holds only the
        ' tab.
        c.DivDataArrayByKey(2, 2.0F)
        c.TimesDataArrayByKey(2, 10.0F)
        c.DivDataArrayByKey(12, 2.0)
        c.TimesDataArrayByKey(12, 10.0)
        Assert.Equal("15.00" & vbTab & "20" & vbCrLf & vbTab & vbCrLf, c.GetValueStringWithFormatByIndex(1, 0, 2, 1, vbCrLf))
    End Sub

    <Fact>
    Public Sub SetHoleDataParsesTextForTheItemsType()
        Dim c As clsItemCollection = NewCollection()
        c.SetHoleData(2, "-9")
        ' Once "-9" is registered as key 2's hole value, storing −9 there reads back as an empty
        ' string. Text for the Double key 12 that cannot be parsed throws FormatException.
        c.SetValueByKey(2, 0, -9.0F)
        Assert.Equal("", c.GetValueStringByKey(2, 0))
        Assert.Throws(Of FormatException)(Sub() c.SetHoleData(12, "x"))
    End Sub

End Class
