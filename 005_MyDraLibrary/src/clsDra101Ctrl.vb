' Drives a DRA-101 through one of three interfaces: socket, NI GPIB or Contec GPIB. Each SetCond
' overload replaces m_cIF, so it must run before any command is sent. SetDraWithCheckHardOnOff
' probes which channels answer and sets their hardware and software on/off flags. It then finds
' the largest memory size any channel accepts, applies all settings through SetDra_Sub and reads
' the version. SetDra only applies settings. Both public methods hold m_cThreadLock around their
' commands and raise the SetDraEnd event when done. SetDra_Sub takes no lock, so it is called only
' from inside them.
Option Strict On
Option Explicit On
Option Infer Off

Imports MyIfCtrl

Public Class clsDra101Ctrl
    Inherits clsDraCtrl

    'DRA101用のソケット通信設定をする
    Public Overrides Sub SetCond(ByVal c As clsSocketCond)
        ' DirectCast converts no data, so the instrument name is written onto the caller's own
        ' condition object.
        DirectCast(c, clsIfCond).sInstrumentName = "DRA-101"
        ' The previous interface object is dropped before a new one takes its place; any settings
        ' it held do not carry over.
        m_cIF = Nothing
        m_cIF = New clsDra_SOCKET
        m_cIF.cCond = DirectCast(c, clsIfCond)
        m_cIF.SetCond()

        SetInitParam(10)
    End Sub

    'これは結果としてGpibNIが呼ばれる
    'DRA101用のGPIB設定(NI仕様)をする
    Public Overrides Sub SetCond(ByVal c As clsGpibNiCond)
        DirectCast(c, clsIfCond).sInstrumentName = "DRA-101"
        'EOSモード設定
        c.blnTerminateReadOnEndOfString = True
        '末端文字設定
        Select Case DirectCast(c, clsIfCond).nDelim
            ' 0 selects LF (0x0A) and 1 selects CR (0x0D) as the read terminator. Any other nDelim
            ' leaves bytEndOfStringCharacter as it was.
            Case 0
                c.bytEndOfStringCharacter = &HA
            Case 1
                c.bytEndOfStringCharacter = &HD
        End Select
        c.blnServiceRequest = True

        m_cIF = Nothing
        m_cIF = New clsDra_GPIB_NI
        m_cIF.cCond = DirectCast(c, clsIfCond)
        m_cIF.SetCond()

        SetInitParam(10)
    End Sub

    'DRA101用のGPIB設定(Contec仕様)をする
    Public Overrides Sub SetCond(ByVal c As clsGpibContecCond)
        DirectCast(c, clsIfCond).sInstrumentName = "DRA-101"
        m_cIF = Nothing
        ' Unlike the socket and NI overloads, this one does not call SetInitParam.
        m_cIF = New clsDra_GPIB_CONTEC
        m_cIF.cCond = DirectCast(c, clsIfCond)
        m_cIF.SetCond()
    End Sub

    '対象のDRAをチェックして、オン・オフする
    Public Overrides Sub SetDraWithCheckHardOnOff(ByVal cDraCond As clsDraCond, ByRef nMaxMemory As Integer)
        ' Holds one result per channel, indexed by nCh - 1, so every nCh must lie in 1 to
        ' m_nLCh_Def.
        Dim nRet_ERRCH(m_nLCh_Def - 1) As Integer
        Dim bytBuf() As Integer

        Try
            'Lockを掛ける
            m_cThreadLock.Lock()

            ' Each SendCommand is followed by ReadAscii, which consumes that command's reply
            ' before the next one is sent.
            m_cIF.SendCommand("HLT S")
            m_cIF.ReadAscii()
            ' Uses the two-digit year with ";" separators, and the current culture calendar
            ' applies.
            m_cIF.SendCommand("DTE " & Date.Now.ToString("yy;MM;dd"))
            m_cIF.ReadAscii()
            m_cIF.SendCommand("TME " & Date.Now.ToString("HH;mm;ss"))
            m_cIF.ReadAscii()
            'mERRRは返ってこない
            AnyCommand("SET " & 1.ToString & ";" & cDraCond.cInfoCond.nNumOfCh.ToString, 1, cDraCond.cInfoCond.nNumOfCh)
            ' After the SET command, a channel whose entry here is 0 is treated as present.
            SetRet_ERRCH(nRet_ERRCH)
            '条件にONOFF設定
            For Each typDraChCond As clsDraChCond In cDraCond.cDraChConds.GetValueList
                ' A channel that did not answer is marked absent and its software switch is forced
                ' off, so no command later targets missing hardware.
                If nRet_ERRCH(typDraChCond.nCh - 1) = 0 Then
                    'DRAが存在
                    typDraChCond.nHardOnOff = 1
                Else
                    'DRAが存在しない
                    typDraChCond.nHardOnOff = 0

                    'もしもソフトオンオフがオンなら、それをオフに戻す
                    typDraChCond.nOnOff = 0
                End If
            Next
            ' If no channel is switched on, every present channel is switched on, so at least one
            ' channel is targeted when any hardware answered.
            If cDraCond.cDraChConds.GetCount_OnOff = 0 Then
                For Each typDraChCond As clsDraChCond In cDraCond.cDraChConds.GetValueList
                    '一枚もオンがなかったから少なくともハードオンは存在するので、みんなオンにする
                    typDraChCond.nOnOff = typDraChCond.nHardOnOff
                Next
            End If
            '条件にonoff設定
            cDraCond.cDraChConds.SetOnOffArray()
            'メモリ確認
            bytBuf = New Integer() {49152, 114688, 245760, 507904}
            ' Probes from the largest size (507904) down to 49152, so the first size accepted is
            ' the largest the hardware supports.
            For nMem As Integer = bytBuf.Length - 1 To 0 Step -1
                'retに対応する場所に-1をセット
                For n As Integer = 0 To nRet_ERRCH.Length - 1
                    ' Results are reset to -1 before each probe, so a 0 left over from the
                    ' previous size cannot count as acceptance.
                    nRet_ERRCH(n) = -1
                Next
                AnyCommand("MRY " & bytBuf(nMem).ToString, cDraCond.cDraChConds.nOnOffArray)

                SetRet_ERR(nRet_ERRCH)

                '動作可能なDRAVerが確認できたら、他を確認する必要はない
                For Each cDraChCond As clsDraChCond In cDraCond.cDraChConds.GetValueList
                    ' Any one on channel returning 0 accepts this size. Exit For leaves only the
                    ' channel loop; the size loop stops at the next test.
                    If nRet_ERRCH(cDraChCond.nCh - 1) = 0 Then
                        nMaxMemory = bytBuf(nMem)
                        Exit For
                    End If
                Next
                '動作可能なDRAVerが確認できたら、抜ける
                If nMaxMemory > 0 Then Exit For
            Next

            'その他の設定を行う
            SetDra_Sub(cDraCond)

            'ＯＮ・ＯＦＦのセット完了
            AnyCommand("VER")
            ' The version string comes from the first switched-on channel's reply. If no channel
            ' is on, sVer keeps its previous value.
            For Each cDraChCond As clsDraChCond In cDraCond.cDraChConds.GetValueList
                If cDraChCond.nOnOff = 1 Then
                    cDraCond.cInfoCond.sVer = m_cConstDra.GetDraVersionString(m_sRet(cDraChCond.nCh - 1))
                    Exit For
                End If
            Next

            'フラグを立てる
            RaiseEvent_SetDraEnd()

        Catch
            ' The exception is rethrown unchanged; the Finally block still releases the lock.
            Throw
        Finally
            'Lockを解除する
            m_cThreadLock.UnLock()
        End Try

    End Sub

    ''' <summary>
    ''' Applies settings without probing the hardware, under the same lock and with the same
    ''' completion event as SetDraWithCheckHardOnOff.
    ''' </summary>
    Public Overrides Sub SetDra(ByVal cDraCond As clsDraCond)

        Try
            'Lockを掛ける
            m_cThreadLock.Lock()

            'データセット
            SetDra_Sub(cDraCond)

            'フラグを立てる
            RaiseEvent_SetDraEnd()

        Catch
            Throw
        Finally
            'Lockを解除する
            m_cThreadLock.UnLock()
        End Try

    End Sub

    'Lockを掛けない　ただ設定するだけ
    '内部処理用
    Protected Overrides Sub SetDra_Sub(ByVal cDraCond As clsDraCond)

        Dim cComCond As clsDraCommonCond = cDraCond.cCommonCond
        Dim cConds As clsDraChCondCollection = cDraCond.cDraChConds
        '条件設定　DRAそれぞれ********************************************************************

        If cConds.GetCount_OnOff > 0 Then

            'DRA周波数セット
            AnyCommand(m_cConstDra.GetClkCommand(1.0F), cConds.nOnOffArray)
            ' The clock is set to 1.0 (sent as "CLK 1") before the per-channel settings; the real
            ' sample clock is sent afterwards.
            SetRet_End()
            'AD条件共通設定**************************************************************************************
            'ATT　チャネルでなく全体設定で良い→全て個別設定にする
            SetChAndBV_ForSetDra(cConds)
            'ローパス設定
            SetChAndLPF_ForSetDra(cConds)
            'Ave設定
            SetChAndAVE_ForSetDra(cConds)
            'トリガーレベルのセット
            SetChAndTGL_ForSetDra(cConds)

            'レンジのセット
            SetChAndRNG_ForSetDra(cConds)

            'センサの設定
            SetChAndSEN_ForSetDra(cConds)

            ' The on/off array is rebuilt here, so the remaining commands target the current
            ' switch state.
            cConds.SetOnOffArray()
            'コメントをセット
            SetChAndAny(cConds.nOnOffArray, 1, String.Empty) 'コメント行のために文字の意味なし

            '波形帯域、サンプリングタイム、メモリの設定
            'サンプルクロックのセット
            AnyCommand(m_cConstDra.GetClkCommand(cComCond.sngSampleClockMilliSec), cConds.nOnOffArray)
            SetRet_End()

            '測定データ数のセット 
            AnyCommand("MRY " & cComCond.nMemory.ToString, cConds.nOnOffArray)
            ' Example: nMemory 114688 sends "MRY 114688".
            SetRet_End()

            'プリメモリー設定
            AnyCommand("MRY " & "-" & cComCond.nPreMemory.ToString, cConds.nOnOffArray)
            ' Pre-memory uses the same MRY command with a minus sign; nPreMemory 1000 sends "MRY
            ' -1000".
            SetRet_End()
            '設定完了
        End If

    End Sub

    '感度
    Protected Overrides Sub SetChAndSEN_ForSetDra(ByVal cConds As clsDraChCondCollection)

        ' Channels that are off keep 0 here, since only on channels are filled.
        Dim nSensParam(m_nLCh_Def - 1) As Integer
        'センサ
        For Each cChCond As clsDraChCond In cConds.GetValueList
            If cChCond.nOnOff = 1 Then nSensParam(cChCond.nCh - 1) = m_cConstDra.GetSenParam(cChCond.sngSense)
        Next
        ' Each loop runs 724 times (300 through 1023), passing the loop value both as the numeric
        ' argument and inside the SEN1 or SEN2 text.
        For n As Integer = 300 To 1023
            SetChAndAny(nSensParam, n, "SEN1;" & n.ToString)
        Next

        For n As Integer = 300 To 1023
            SetChAndAny(nSensParam, n, "SEN2;" & n.ToString)
        Next
    End Sub


End Class
