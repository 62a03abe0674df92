' Enumerations for graph kind, alarm level, scale mode, drawing job and monitor scroll state.
Option Strict On
Option Explicit On

''' <summary>
''' クラスを定義します
''' </summary>
Public Class clsConst

  Friend Enum eGraphType
    nMoni = 0
    nGraph = 1
  End Enum

  ''' <summary>
  ''' アラームの種類
  ''' </summary>
  Friend Enum eAlarmType
    nNone = &H0
    nAlarm = &H1
    nStop = &H2
  End Enum

  ''' <summary>
  ''' スケールの定義
  ''' </summary>
  Friend Enum eScaleDivStep

    nDiv

    nStep

  End Enum


  Friend Enum eDrawType
    nNone
    nMoniPoint
    nLine
    nLineMass
    nAll_NLine
    nAll
    nAllAndMoniPoint
    nImage
    nSetting
    nSetExplanatory
    ''' <summary>
    ''' These names repeat eMoniScrollStatus but carry other values: here nMoniScrollTop is 10,
    ''' there it is 0, so a plain cast between the two enums gives a different member.
    ''' </summary>
    nMoniScrollTop
    nMoniScrollToRepeat
    nMoniScrollRepeat
  End Enum

  Friend Enum eMoniScrollStatus
    nMoniScrollTop
    nMoniScrollToRepeat
    nMoniScrollRepeat
  End Enum


End Class
