' Serves as the base for a hardware-driven process. It holds the device control and condition
' objects handed in by the caller, a background worker, the process name, index and message, a
' completion flag, a check flag and a user-cancel flag, and the owning code sets and polls these
' through properties. Its one shared routine turns an error key into multi-line message text from
' the process resource file. Dispose releases only the constant holder and the resource manager,
' and after that SetText_Error can no longer be used.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.ComponentModel
Imports MyDraLibrary.MyDra_Const

''' <summary>プロセス管理（基本）</summary>
Public Class clsProcessM
    Implements IDisposable

#Region "クラス内変数"
    '----------------------------------------------------------------------------------------------------
    'クラス内変数（宣言）
    '----------------------------------------------------------------------------------------------------
    Protected m_blnDisposed As Boolean = False                                              'Disposeフラグ
    ''' <summary>
    ''' The resource base name is the runtime type's assembly name plus .resProcessM, so a derived
    ''' class in another assembly looks up that assembly's resource file.
    ''' </summary>
    Protected m_cLocRM As New System.Resources.ResourceManager(Me.GetType.Assembly.GetName.Name & ".resProcessM", Me.GetType.Assembly) 'リソースマネージャ

    ''' <summary>
    ''' Holds eFlagMoni values as a plain Integer and starts at nNone; the nFlagMoni property
    ''' accepts any integer.
    ''' </summary>
    Protected m_nFlagMoni As Integer = eFlagMoni.nNone                                      '変換完了フラグ
    Protected m_nFlagCheck As Integer = 0                                                   'チェックフラグ
    ''' <summary>
    ''' This flag is set from outside through blnCanceled; this class only stores it and never
    ''' resets it to False itself.
    ''' </summary>
    Protected m_blnCanceled As Boolean = False                                              'ユーザー・キャンセルフラグ

    'ハードアクセス
    Protected WithEvents m_cDraCtrl As MyDraLibrary.clsDraCtrl                              'DraCtrl
    Protected m_cDraCond As MyDraLibrary.clsDraCond                                             'DraCond
    'プロセス情報
    Protected m_sProcessName As String = String.Empty                                       'プロセス名
    ''' <summary>
    ''' Declared WithEvents so that handlers can bind to the worker's events; no instance is created
    ''' in this class.
    ''' </summary>
    Protected WithEvents m_BGW As System.ComponentModel.BackgroundWorker                    'バックグラウンドワーカー
    Protected m_nProcessIndex As Integer                                                    'プロセスインデックス
    ''' <summary>
    ''' Code outside reads this only through sProcessMsg, while derived classes write the protected
    ''' field directly.
    ''' </summary>
    Protected m_sProcessMsg As String = String.Empty                                        'プロセスメッセージ
    Protected m_cConstDra As New MyDraLibrary.clsConstDra
#End Region

#Region "デストラクタ"
    '----------------------------------------------------------------------------------------------------
    'デストラクタ
    '----------------------------------------------------------------------------------------------------
    Public Sub Dispose() Implements System.IDisposable.Dispose 'Ver.02
        ' The flag makes repeated calls do nothing; only the two references below are cleared, and
        ' m_cDraCtrl, m_cDraCond and m_BGW are left as they are.
        If Not m_blnDisposed Then
            m_cConstDra = Nothing
            m_cLocRM = Nothing

            m_blnDisposed = True
            GC.SuppressFinalize(Me)
        End If
    End Sub
#End Region

#Region "プロパティ"

#Region "自クラスの変数のために外部からアクセスがある場合、アクセス制限を付加する場合"

    ''' <summary>
    ''' This property is write-only: the caller supplies the instance, and only derived code reads
    ''' it through the protected field.
    ''' </summary>
    Protected Friend WriteOnly Property cDraCtrl() As MyDraLibrary.clsDraCtrl           'ハードウェアインスタンス
        Set(ByVal Value As MyDraLibrary.clsDraCtrl)
            m_cDraCtrl = Value
        End Set
    End Property

    Protected Friend WriteOnly Property cDraCond() As MyDraLibrary.clsDraCond                   'ハードウェア設定条件クラス
        Set(ByVal Value As MyDraLibrary.clsDraCond)
            m_cDraCond = Value
        End Set
    End Property

    Protected Friend Property blnCanceled() As Boolean                                  'ユーザー・キャンセルフラグ
        Get
            Return m_blnCanceled
        End Get
        Set(ByVal Value As Boolean)
            m_blnCanceled = Value
        End Set
    End Property

    Protected Friend Property sProcessName() As String                                  'プロセス名
        Get
            Return m_sProcessName
        End Get
        Set(ByVal Value As String)
            m_sProcessName = Value
        End Set
    End Property

    Protected Friend ReadOnly Property sProcessMsg() As String                          'プロセスメッセージ
        Get
            Return m_sProcessMsg
        End Get
    End Property

    Protected Friend Property nProcessIndex() As Integer                                'プロセス・インデックス
        Get
            Return m_nProcessIndex
        End Get
        Set(ByVal Value As Integer)
            m_nProcessIndex = Value
        End Set
    End Property

    Protected Friend Property nFlagMoni() As Integer                                    '完了フラグ
        Get
            Return m_nFlagMoni
        End Get
        Set(ByVal Value As Integer)
            m_nFlagMoni = Value
        End Set
    End Property

    Protected Friend Property nFlagCheck() As Integer                                   'チェックフラグ
        Get
            Return m_nFlagCheck
        End Get
        Set(ByVal Value As Integer)
            m_nFlagCheck = Value
        End Set
    End Property

#End Region

#End Region


#Region "メソッド"
#Region "プライベート・プロテクト"

    ''' <summary>記入可能なテキストをセットする</summary>
    Protected Function SetText_Error(ByVal sMsg As String) As String
        Dim sText As String = String.Empty
        Dim sCRLF As String
        ' CR+LF is built from character codes 13 and 10 and separates each resource line in the
        ' result.
        With New System.Text.StringBuilder
            .Append(System.Convert.ToChar(13)) 'CR
            .Append(System.Convert.ToChar(10)) 'LF
            sCRLF = .ToString
        End With

        ' Keys must match exactly and are case-sensitive under the default binary compare. An
        ' empty key gives the 002 header plus the general return line. Each known key gives the
        ' 001 header, its own line and a return line, so FDT_SAVE_ERROR yields three lines, and
        ' NOT_CONNECT_ERROR uses its own return line.
        Select Case sMsg
            Case String.Empty
                sText = m_cLocRM.GetString("clsProcessM.002", Global_CI) & sCRLF + _
                   m_cLocRM.GetString("clsProcessM.ERROR_RETURN", Global_CI)

            Case "NOT_CONNECT_ERROR"
                sText = m_cLocRM.GetString("clsProcessM.001", Global_CI) & sCRLF + _
                    m_cLocRM.GetString("clsProcessM.NOT_CONNECT_ERROR", Global_CI) & sCRLF + _
                    m_cLocRM.GetString("clsProcessM.NOT_CONNECT_ERROR_RETURN", Global_CI)

            Case "FDT_GET_DATA_ERROR"
                sText = m_cLocRM.GetString("clsProcessM.001", Global_CI) & sCRLF + _
                    m_cLocRM.GetString("clsProcessM.FDT_GET_DATA_ERROR", Global_CI) & sCRLF + _
                    m_cLocRM.GetString("clsProcessM.ERROR_RETURN", Global_CI)

            Case "FDT_GET_MONI_ERROR"
                sText = m_cLocRM.GetString("clsProcessM.001", Global_CI) & sCRLF + _
                    m_cLocRM.GetString("clsProcessM.FDT_GET_MONI_ERROR", Global_CI) & sCRLF + _
                    m_cLocRM.GetString("clsProcessM.ERROR_RETURN", Global_CI)

            Case "FDT_SAVE_ERROR"
                sText = m_cLocRM.GetString("clsProcessM.001", Global_CI) & sCRLF + _
                    m_cLocRM.GetString("clsProcessM.FDT_SAVE_ERROR", Global_CI) & sCRLF + _
                    m_cLocRM.GetString("clsProcessM.ERROR_RETURN", Global_CI)

            Case "COMMUNICATION_ERROR"
                sText = m_cLocRM.GetString("clsProcessM.001", Global_CI) & sCRLF + _
                    m_cLocRM.GetString("clsProcessM.COMMUNICATION_ERROR", Global_CI) & sCRLF + _
                    m_cLocRM.GetString("clsProcessM.ERROR_RETURN", Global_CI)

            Case Else
                ' An unknown key is treated as finished text and appended as given under the 001
                ' header.
                sText = m_cLocRM.GetString("clsProcessM.001", Global_CI) & sCRLF + sMsg
        End Select

        Return sText
    End Function
#End Region
#End Region

#Region "定数"
    ''' <summary>
    ''' These are the values stored in m_nFlagMoni: nNone is the initial state and nWait is the only
    ''' other one.
    ''' </summary>
    Protected Friend Enum eFlagMoni
        nNone = 0
        nWait = 1
    End Enum
#End Region

End Class
