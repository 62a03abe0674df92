Imports MyData

Public Enum eLineStyles
    nNone = 0
    nSolid      '실선
    nDot        '점선일반
    n2Dot       '점선1:2
    n5Dot       '점선1:5
    n1Ten       '1:10
    n1TenW      '1:10 흰색
    n2Ten       '1:20
    nDash       '대쉬
    ''' <summary>
    ''' nCount is 9, one past nDash; it counts the styles and is not itself a style.
    ''' </summary>
    nCount
End Enum
#Region "마크 모양 관련"
Public Enum eMarkStyles
    nNone
    nCircle         '원
    nTriangle       '삼각형'
    nRectangle      '사각형
    nCircleFill      '원
    nTriangleFill    '삼각형'
    nRectangleFill   '사각형
    ''' <summary>
    ''' Same rule: nCount is 7.
    ''' </summary>
    nCount
End Enum
#End Region

#Region "선 모양 관련"
Public Enum eLineCaps
    nNone = 0
    nRound
    nCount
End Enum
#End Region
