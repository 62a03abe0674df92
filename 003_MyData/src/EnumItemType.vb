''' <summary>
''' 要素のタイプ (clsItem.nItemType の値: 0 Integer, 1 Single, 2 Double, 3 String, 4 Date, 5 Short)
''' </summary>
Public Enum EnumItemType
    iTypeDouble = 2
    iTypeString = 3
    iTypeDate = 4
    iTypeShort = 5
End Enum
