' Drives the DRA-10X family through the shared controller base. A SetCond overload chooses the
' transport, socket, NI GPIB or Contec GPIB, and stores the interface object in m_cIF. For NI GPIB
' it also moves the ServiceRequest handler from the old interface to the new one.
' SetDraWithCheckHardOnOff halts the unit, sets its date and time, finds the channels that reply
' without error and the largest memory size one of them accepts, then runs SetDra_Sub and reads a
' version string. SetDra runs only SetDra_Sub. Both hold m_cThreadLock throughout, so the
' instrument is never driven by two setups at once.
Option Explicit On
Option Strict On

Imports MyIfCtrl

Public Class clsDra10XCtrl
    Inherits clsDraCtrl


#Region "基本機能"

    Public Sub New()
        MyBase.New()

    End Sub


    ''' <summary>
    ''' The condition object is shared, not copied: it gets the instrument name, becomes the new
    ''' interface's cCond, and the interface's SetCond reads it from there.
    ''' </summary>
    Public Overrides Sub SetCond(ByVal c As clsSocketCond)
        c.sInstrumentName = "DRA-10X"

        '古い通信オブジェクトをCloseする
        m_cIF = Nothing

        '通信オブジェクトを作成する
        m_cIF = New clsDra_SOCKET

        '通信設定をコピーする
        m_cIF.cCond = c

        '通信オブジェクトの内部状態を設定する
        m_cIF.SetCond()

        SetInitParam(10)
    End Sub

    Public Overrides Sub SetCond(ByVal c As clsGpibNiCond)
        c.sInstrumentName = "DRA-10X"

        'NI-VISAはEOS受信でReadを終了する
        c.blnTerminateReadOnEndOfString = True

        'Delimeter
        Select Case c.nDelim
            ' Maps nDelim 0 to LF and 1 to CR as the NI read terminator; other values keep the
            ' existing byte.
            Case 0
                c.bytEndOfStringCharacter = CByte(Asc(vbLf))
            Case 1
                c.bytEndOfStringCharacter = CByte(Asc(vbCr))
        End Select

        'シリアルポーリングでDataが来たか知る
        c.blnServiceRequest = True

        '古い通信オブジェクトをCloseする
        Dim cOldNi As clsDra_GPIB_NI = TryCast(m_cIF, clsDra_GPIB_NI)
        ' Detaching the handler from the previous NI interface before replacing it keeps that
        ' object from calling ServiceRequest again; a socket or Contec interface fails the TryCast
        ' and is simply dropped.
        If cOldNi IsNot Nothing Then
            RemoveHandler cOldNi.evtServiceRequest, AddressOf ServiceRequest
        End If
        m_cIF = Nothing

        '通信オブジェクトを作成する
        m_cIF = New clsDra_GPIB_NI
        '通信設定をコピーする
        m_cIF.cCond = c

        '通信オブジェクトの内部状態を設定する
        m_cIF.SetCond()

        '割り込みイベントハンドラを定義する
        AddHandler DirectCast( _
        m_cIF, clsDra_GPIB_NI).evtServiceRequest, _
        AddressOf ServiceRequest

        ' Runs only after the new interface and its handler are in place.
        SetInitParam(10)
    End Sub

    Public Overrides Sub SetCond(ByVal c As clsGpibContecCond)
        c.sInstrumentName = "DRA-10X"

        '古い通信オブジェクトをCloseする
        m_cIF = Nothing

        '通信オブジェクトを作成する
        m_cIF = New clsDra_GPIB_CONTEC

        '通信設定をコピーする
        m_cIF.cCond = c

        '通信オブジェクトの内部状態を設定する

        m_cIF.SetCond()
    End Sub

    ''' <summary>
    ''' Mutates the caller's cDraCond: channel nHardOnOff and nOnOff, the On/Off array, and
    ''' cInfoCond.sVer, and writes the probed memory size to nMaxMemory. The work runs under
    ''' m_cThreadLock, and exceptions are rethrown unchanged.
    ''' </summary>
    Public Overrides Sub SetDraWithCheckHardOnOff( _
    ByVal cDraCond As clsDraCond, _
    ByRef nMaxMemory As Integer)

        ' Error codes per logical channel; channel nCh uses slot nCh - 1.
        Dim nRet_ERRCH(m_nLCh_Def - 1) As Integer

        Try
            m_cThreadLock.Lock()

            'セットアップチェックの時はDRAが測定中に中断する可能性があるので
            '先にHLTコマンドを送る
            'また，もしHLTされていたとしてもH 1,0のようなコマンドを投げたときに
            '正しくエラーを返すようにHLTコマンドを送る
            m_cIF.SendCommand("HLT S")
            ' Reading right after each direct command keeps replies in step with the commands that
            ' caused them.
            m_cIF.ReadAscii()

            '■言語設定．UNITコマンドで設定してもいいが，
            'ややこしいので無視する
            '■クロックは1000ms=1秒
            m_cIF.SendCommand("DTE " & _
            System.DateTime.Now().ToString("yy;MM;dd"))
            ' The date goes out as two-digit year, month and day separated by semicolons; time
            ' uses a 24-hour clock in the same layout.
            m_cIF.ReadAscii()
            m_cIF.SendCommand("TME " & _
            System.DateTime.Now().ToString("HH;mm;ss"))
            m_cIF.ReadAscii()

            ' With nNumOfCh = 4 this sends "SET 1;4" across channels 1 to 4, and SetRet_ERRCH then
            ' collects each channel's error code.
            AnyCommand("SET " + 1.ToString + ";" + cDraCond.cInfoCond.nNumOfCh.ToString, _
             1, cDraCond.cInfoCond.nNumOfCh)
            '1：スタート，50：エンド
            'Send And Read LastやTReadを使うと必ず250ms遅延する
            Me.SetRet_ERRCH(nRet_ERRCH)
            'エラーチャネルをチェック
            Dim oDraChCond As clsDraChCond
            ' Only an error code of 0 keeps a channel usable. Anything else forces nHardOnOff and
            ' nOnOff to 0 even if the user had ticked it.
            For Each oDraChCond In cDraCond.cDraChConds.GetValueList
                '有効なリターンコード
                If nRet_ERRCH(oDraChCond.nCh - 1) = 0 Then
                    oDraChCond.nHardOnOff = 1
                Else
                    'エラーのチャネルはOn/Offをオフする
                    oDraChCond.nHardOnOff = 0
                    oDraChCond.nOnOff = 0
                End If
            Next oDraChCond

            '一つもＯＮしていなければHardOnOffと同じ値をOnOffに代入する
            If cDraCond.cDraChConds.GetCount_OnOff = 0 Then
                ' If the probe leaves nothing On, every channel that answered is turned On by
                ' copying nHardOnOff into nOnOff.
                For Each oDraChCond In cDraCond.cDraChConds.GetValueList

                    oDraChCond.nOnOff = oDraChCond.nHardOnOff

                Next oDraChCond
            End If

            '全チャネル分のOnOff配列を作る
            'プロパティにセットする
            'ユーザーが編集すべきはcDraCond.cDraChConds(I).nOnOffであって
            'プロパティcDraCond.cDraChConds.nOnOffArray(I)ではない
            cDraCond.cDraChConds.SetOnOffArray()


            '#506メモリチェック
            Dim nDelayMemoryArray() As Integer
            ' Memory sizes to probe; the loop below starts at the largest.
            nDelayMemoryArray = New Integer() {49152, 114688, 245760, 507904} '1.0f
            Dim I As Integer
            ' Descends from 507904 toward 49152 and exits as soon as nMaxMemory becomes positive.
            For I = nDelayMemoryArray.Length - 1 To 0 Step -1
                'エラー応答配列に-1を入れておくことで
                'エラーナンバーをセットして返すか，LASTを返すか？
                '両方のケースに対応できる
                'すでにデフォルトイニシャライズ(=0)されているが，
                'エラーを返したか否かわかるようにわざと-1を入れておく
                Dim nCh As Integer
                ' Refilled with -1 on every pass so a slot still at -1 means that channel sent no
                ' number.
                For nCh = 0 To nRet_ERRCH.Length - 1
                    nRet_ERRCH(nCh) = -1
                Next nCh
                'LCh数だけ作っておけばGPIB-CONTECが受信したときにメモリオーバーして
                'もエラーを返さないのでなんとかなるだろう

                'ここは一括送信にする
                AnyCommand("MRY " + nDelayMemoryArray(I).ToString, _
                cDraCond.cDraChConds.nOnOffArray)

                '#70A指定するメモリーここまで
                'エラーナンバーを返す
                Me.SetRet_ERR(nRet_ERRCH)

                ' The first channel with a 0 reply decides. For example, if 507904 gets no 0 but
                ' 245760 does, nMaxMemory ends at 245760.
                For Each oDraChCond In cDraCond.cDraChConds.GetValueList

                    '有効なリターンコード
                    If nRet_ERRCH(oDraChCond.nCh - 1) = 0 Then
                        'メモリチェックしたことをユーザーに見せる必要はないし，
                        '#500_HardOnOffとは無関係な変数にしたほうがいい，
                        '例外もある訳だし．また，HardOnOff=0のときにOnOff=0にするので
                        '当然，OnOffをみればMemoryチェックは全部１だと分かってしまう
                        nMaxMemory = nDelayMemoryArray(I)
                        Exit For
                    End If
                Next oDraChCond
                '次の値
                If nMaxMemory > 0 Then Exit For
            Next I

            ' Applies the full setup with the On/Off selection produced above.
            SetDra_Sub(cDraCond)

            'VERコマンドで何かのChを返す必要がある．そうでないと
            '#500_HardOnOff画面
            AnyCommand("VER")
            ' Uses the VER reply stored for the first channel that is On. If none is On, sVer
            ' keeps its earlier value.
            For Each cChCond As clsDraChCond In cDraCond.cDraChConds.GetValueList()
                If cChCond.nOnOff = 1 Then
                    cDraCond.cInfoCond.sVer = _
                    m_cConstDra.GetDraVersionString(m_sRet(cChCond.nCh - 1))
                    Exit For
                End If
            Next
            'イベント
            Me.RaiseEvent_SetDraEnd()
            Exit Sub

        Catch ex As Exception
            Throw
        Finally
            ' The unlock runs whether the method leaves through Exit Sub or by rethrowing.
            m_cThreadLock.UnLock()
        End Try
    End Sub

    ''' <summary>
    ''' Setup without the channel and memory probe; the set-end event fires only when SetDra_Sub
    ''' completes.
    ''' </summary>
    Public Overrides Sub SetDra( _
    ByVal cDraCond As clsDraCond _
    )
        Try

            'スレッドロックする
            m_cThreadLock.Lock()
            SetDra_Sub(cDraCond)

            Me.RaiseEvent_SetDraEnd()

        Catch ex As Exception
            Throw
        Finally
            m_cThreadLock.UnLock()
        End Try
    End Sub

    ''' <summary>
    ''' Does nothing when no channel is On. Otherwise it sets the clock to 1.0 ms, then the
    ''' per-channel BV, LPF, AVE and TGL settings, optionally EXL, then RNG and SEN. Next it
    ''' rebuilds and sends the On/Off array, then the configured clock, memory and negated
    ''' pre-memory, with SetRet_End after each AnyCommand.
    ''' </summary>
    Protected Overrides Sub SetDra_Sub( _
    ByVal cDraCond As clsDraCond _
    )
        Dim oDraCommonCond As clsDraCommonCond
        Dim oDraChCondCollection As clsDraChCondCollection

        oDraCommonCond = cDraCond.cCommonCond

        oDraChCondCollection = cDraCond.cDraChConds

        'オンチャネルががある時
        If oDraChCondCollection.GetCount_OnOff > 0 Then

            'クロック
            AnyCommand( _
            m_cConstDra.GetClkCommand(1.0F), _
            oDraChCondCollection.nOnOffArray)
            SetRet_End()

            SetChAndBV_ForSetDra(oDraChCondCollection)

            SetChAndLPF_ForSetDra(oDraChCondCollection)

            SetChAndAVE_ForSetDra(oDraChCondCollection)

            SetChAndTGL_ForSetDra(oDraChCondCollection)

            '■■■■■■■■■■■■■■■■■■■■■■
            '-(H) SET 330;1   ! EXL100% for all channels

            If oDraCommonCond.nOnOffMemoryPartitionTrigger = 1 Then
                ' EXL is sent only when nOnOffMemoryPartitionTrigger is exactly 1, using
                ' nContinuousTriggerLevelPercent as the level.
                SetChAndEXL_ForSetDra(oDraChCondCollection, oDraCommonCond.nContinuousTriggerLevelPercent)

            End If
            '■■■■■■■■■■■■■■■■■■■■■■

            'CHを設定する
            '■■■■■■■■■■■■■■■■■■■■■■

            SetChAndRNG_ForSetDra(oDraChCondCollection)

            'SEN
            SetChAndSEN_ForSetDra(oDraChCondCollection)
            '■■■■■■■■■■■■■■■■■■■■■■

            '全チャネル分のOnOff配列を作る
            'プロパティにセットする
            'ユーザーが編集すべきはcDraCond.cDraChConds(I).nOnOffであって
            'プロパティcDraCond.cDraChConds.nOnOffArray(I)ではない
            oDraChCondCollection.SetOnOffArray()

            ' Pushes the rebuilt On/Off array with index 1 and empty command text.
            SetChAndAny( _
            oDraChCondCollection.nOnOffArray, _
            1, _
            String.Empty)

            'クロック
            AnyCommand( _
            m_cConstDra.GetClkCommand(oDraCommonCond.sngSampleClockMilliSec), _
            oDraChCondCollection.nOnOffArray)
            SetRet_End()

            'メモリー
            AnyCommand( _
            "MRY " + oDraCommonCond.nMemory.ToString, _
            oDraChCondCollection.nOnOffArray)
            ' The pre-memory line below prefixes "-", so nPreMemory 500 gives "MRY -500".
            SetRet_End()

            'プレメモリー
            AnyCommand( _
            "MRY " + "-" + oDraCommonCond.nPreMemory.ToString, _
            oDraChCondCollection.nOnOffArray)
            SetRet_End()

        End If


    End Sub

    ''' <summary>
    ''' Off channels keep 0 in nSenArray and On channels get GetSenParam of their sngSense. The same
    ''' array is then sent for every index 300 through 1023, first as SEN1 and then as SEN2, which
    ''' makes 1448 SetChAndAny calls.
    ''' </summary>
    Protected Overrides Sub SetChAndSEN_ForSetDra( _
    ByVal cConds As clsDraChCondCollection _
    )
        Dim nSenArray(m_nLCh_Def - 1) As Integer

        For Each oDraChCond As clsDraChCond In cConds.GetValueList
            'チェックボックスがONの時
            If oDraChCond.nOnOff = 1 Then
                nSenArray(oDraChCond.nCh - 1) = _
                m_cConstDra.GetSenParam(oDraChCond.sngSense)
            End If
        Next oDraChCond

        'SET
        For I As Integer = 300 To 1023
            SetChAndAny( _
            nSenArray, _
            I, _
            "SEN1;" + I.ToString)
        Next I
        For I As Integer = 300 To 1023
            SetChAndAny( _
            nSenArray, _
            I, _
            "SEN2;" + I.ToString)
        Next I

    End Sub

#End Region

End Class
