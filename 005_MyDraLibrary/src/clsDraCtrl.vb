''' <summary>
''' Drives a multi-channel measuring instrument over the command link in m_cIF. Public methods take
''' m_cThreadLock, send text commands, read the replies, and report results through events or
''' through the sRet and nRet arrays. Most settings go through SetChAndAny: it groups neighbouring
''' channels that share one value into runs, selects them with RES and SET, and then sends one
''' command to them, so a per-channel value costs one pass over every possible value. Replies are
''' split by comma into m_sRet, at index channel minus one, and the SetRet_ helpers parse or check
''' them, throwing with a message from m_cError when a reply is neither END nor an expected error.
''' m_cConstDra must be assigned through cConstDra before any call that builds commands from it, and
''' SetInitParam, if used, must run before any command because it resizes and clears the per-channel
''' arrays. Overridable members with empty bodies do nothing here unless a subclass overrides them.
''' </summary>
Public Class clsDraCtrl
    Implements IDisposable

    '********************************************************************************
    '*   Private Values
    '********************************************************************************
    '破棄したかの検出用
    Protected m_blnDisposed As Boolean = False
    '接続確認用
    Protected m_blnConnect As Boolean
    '通信クラス
    Protected m_cIF As MyIfCtrl.clsIfCtrl
    'Mutex
    Protected m_cThreadLock As clsThreadLock

    'SetRetFor関数用
    Protected m_nFCh_Def As Integer = 1       'デフォルト開始ch番号(定数)
    ''' <summary>
    ''' Number of channels the per-channel arrays are sized for; channels run from m_nFCh_Def up to
    ''' this value and are stored at index channel minus one. SetInitParam replaces it.
    ''' </summary>
    Protected m_nLCh_Def As Integer = 16      'デフォルト終了ch番号
    ''' <summary>
    ''' Filled by the AnyCommand overloads with one trimmed reply field per channel; an empty entry
    ''' means the channel got no field, and the SetRet_ helpers skip it.
    ''' </summary>
    Protected m_sRet() As String              'TRG?やMDT?などの戻り値格納用（奇数は下位2バイトのデータ、偶数は上位2バイトのデータ）
    ''' <summary>
    ''' Filled by SetRet_Int32; -1 marks a channel that had no reply field.
    ''' </summary>
    Protected m_nRet() As Integer             'MRY?などの戻り値格納用
    ''' <summary>
    ''' Filled by SetRet_Single; PositiveInfinity marks a channel that had no reply field.
    ''' </summary>
    Protected m_sngRet() As Single            'MDT?などの戻り値格納用

    'Primitive用Const格納用
    Protected m_cConstDra As clsConstDra
    'Error用
    Protected m_cError As clsError

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Only drops the references to the lock, error and constant objects; m_cIF is left as it
        ' is, so CloseIf is what ends the link. The flag makes a second call do nothing.
        If m_blnDisposed = False Then      'Disposeが呼ばれてなかったなら
            m_cThreadLock = Nothing
            m_cError = Nothing            'エラークラス
            m_cConstDra = Nothing

            m_blnDisposed = True          '検出用フラグを立てる
            ' Keeps any finalizer a subclass declares from running after Dispose.
            GC.SuppressFinalize(Me)
        End If
    End Sub

    Public Sub New()
        '通信クラス生成
        m_cThreadLock = New clsThreadLock
        ' m_cConstDra is not created here; it must be set through cConstDra before SetDra,
        ' SetCheck, SetCal or any SetChAnd method that asks it for commands or parameters.
        m_cIF = New MyIfCtrl.clsIfCtrl
        m_cIF.sngResponseArray = New Single() {0}
        m_cIF.sResponseArray = New String(0) {}
        'SetRet用
        ReDim m_sRet(m_nLCh_Def - 1)
        ReDim m_nRet(m_nLCh_Def - 1)
        ReDim m_sngRet(m_nLCh_Def - 1)
        'エラークラス生成
        m_cError = New clsError
    End Sub

    Public Sub SetInitParam(ByVal nLCh_Def As Integer)
        ' ReDim without Preserve clears m_sRet, m_nRet and m_sngRet. Every array later passed as a
        ' channel flag list must hold at least nLCh_Def entries, because SetChAndAny and the
        ' AnyCommand overloads index it up to nLCh_Def - 1.
        m_nLCh_Def = nLCh_Def
        m_cIF.sngResponseArray = New Single(0) {}
        m_cIF.sResponseArray = New String(0) {}
        ReDim m_sRet(m_nLCh_Def - 1)
        ReDim m_nRet(m_nLCh_Def - 1)
        ReDim m_sngRet(m_nLCh_Def - 1)
    End Sub

    ''' <summary>
    ''' Write-only; the object is kept by reference and supplies command strings, parameter tables
    ''' and version text.
    ''' </summary>
    Public WriteOnly Property cConstDra() As clsConstDra
        Set(ByVal c As clsConstDra)
            m_cConstDra = c
        End Set
    End Property

    ''' <summary>
    ''' Stored for callers only; nothing in this class reads it.
    ''' </summary>
    Public Property blnConnect() As Boolean
        Get
            Return m_blnConnect
        End Get
        Set(ByVal value As Boolean)
            m_blnConnect = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the live array, so its contents change with the next command; a caller that keeps
    ''' values must copy them first.
    ''' </summary>
    Public ReadOnly Property sRet() As String()
        Get
            Return m_sRet
        End Get
    End Property

    ''' <summary>
    ''' Also the live array, rewritten by the next SetRet_Int32.
    ''' </summary>
    Public ReadOnly Property nRet() As Integer()
        Get
            Return m_nRet
        End Get
    End Property

    ''' <summary>
    ''' Reads and replaces the interface's binary reply buffer; GetBDT reads into whatever buffer
    ''' was set here.
    ''' </summary>
    Public Property bytResponse() As Byte()
        Get
            Return m_cIF.bytResponse
        End Get
        Set(ByVal value As Byte())
            m_cIF.bytResponse = value
        End Set
    End Property

    '********************************************************************************
    '*   機器操作イベント
    '********************************************************************************
    '   QDT (1698の場合、MDT?の後に行う)
    '       <戻り値>    bytData:生データ
    Public Event evtRetByte_QDT(ByVal sender As Object, ByRef bytData() As Byte)
    '   MDT?
    '       <戻り値>    shortMDT    : 瞬時データ
    '                   shortARM    : アラーム状態
    Public Event evtRetInt16_MDT(ByVal sender As Object, ByRef shortMDT() As Short, ByRef shortARM() As Short)
    '*  1件スレッドロック版のMDT?
    Public Event evtRetInt32_MDT(ByVal sender As Object)
    '   EOC?
    '       <戻り値>  nEOC : 判定データ
    Public Event evtRetInt32_EOC(ByVal sender As Object, ByRef nEOC() As Integer)


    '   バランス
    Public Event evtSetBalEnd(ByVal sender As Object)
    '   チェック
    Public Event evtSetCheckEnd(ByVal sender As Object, ByVal nCheck As Integer)
    '   キャル保証
    Public Event evtSetCalEnd(ByVal sender As Object)
    'データ設定
    Public Event evtSetDraEnd(ByVal sender As Object)

    ''' <summary>
    ''' Friend, so other types in the same assembly can signal the end of a data setting.
    ''' </summary>
    Friend Sub RaiseEvent_SetDraEnd()
        RaiseEvent evtSetDraEnd(Me)
    End Sub

    '   データ取り込み
    '       <戻り値>  nCh:計測ch 
    '                 shortDataArray:計測データ
    Public Event evtGetDataEnd(ByVal sender As Object, ByVal nCh As Integer, ByRef shortDataArray() As Short, ByRef blnCanceled As Boolean)

    '   データメモリ分割トリガの計測メモリ数
    '       <戻り値> nMeasMemory : 計測メモリ数
    Public Event evtMeasMemory_DataMemoryDiviedTrigger(ByVal sender As Object, ByVal nMeasMemory As Integer)

    ''' <summary>
    ''' The sender argument is ignored; the event always reports this object as sender.
    ''' </summary>
    Friend Sub RaiseEvent_RetByte_QDT(ByVal sender As Object, ByRef bytData() As Byte)
        RaiseEvent evtRetByte_QDT(Me, bytData)
    End Sub

    ''' <summary>
    ''' Unlike the Friend raisers, this passes the given sender through unchanged.
    ''' </summary>
    Protected Sub ServiceRequest(ByVal sender As Object, ByVal nStatus As Integer)
        RaiseEvent evtServiceRequest(sender, nStatus)
    End Sub
    ''' <summary>
    ''' Raised in this class only through ServiceRequest.
    ''' </summary>
    Public Event evtServiceRequest(ByVal sender As Object, ByVal nStatus As Integer)


    '********************************************************************************
    '*   機器操作関数（基本パラメータ設定）
    '********************************************************************************
    '       <戻り値> cCond
    Public Overridable Function GetCond() As MyIfCtrl.clsIfCond
        Return m_cIF.cCond
    End Function
    ''' <summary>
    ''' The three SetCond overloads do nothing here; a subclass override is what applies the socket
    ''' or GPIB conditions.
    ''' </summary>
    Public Overridable Sub SetCond(ByVal c As MyIfCtrl.clsSocketCond)
    End Sub
    Public Overridable Sub SetCond(ByVal c As MyIfCtrl.clsGpibNiCond)
    End Sub
    Public Overridable Sub SetCond(ByVal c As MyIfCtrl.clsGpibContecCond)
    End Sub
    Public Sub OpenIf()
        ' The Catch only rethrows, so any exception from Openning reaches the caller unchanged.
        Try
            m_cIF.Openning()
        Catch
            Throw
        End Try
    End Sub
    Public Sub CloseIf()
        m_cIF.Close()
    End Sub


    '********************************************************************************
    '*   機器操作関数（RET戻り値指定関数）
    '********************************************************************************
    '*  m_sRet#に""をセットする関数
    Protected Sub SetRet_InitString()
        ' Clears every channel entry before an all-channel command, so channels missing from the
        ' reply read as empty and the SetRet_ helpers skip them.
        Dim ii As Integer
        For ii = 0 To m_sRet.Length - 1
            m_sRet(ii) = String.Empty
        Next
    End Sub

    'MRY? POP?専用
    Private Sub SetRet_InitString(ByVal nFCh As Integer, ByVal nLCh As Integer)
        ' Clears only channels nFCh..nLCh, counted from 1; entries of other channels keep the
        ' replies of earlier commands.
        Dim ii As Integer
        For ii = nFCh To nLCh
            m_sRet(ii - 1) = String.Empty
        Next
    End Sub

    '*  レスポンスの末尾がENDであることを確認する関数
    Protected Sub SetRet_End()
        ' Checks the whole default channel range.
        SetRet_End(m_nFCh_Def, m_nLCh_Def)
    End Sub

    'MRY? POP?専用
    Private Sub SetRet_End(ByVal nFCh As Integer, ByVal nLCh As Integer)
        ' Each non-empty entry must start with END. Any other reply throws with the text m_cError
        ' gives for it, and the first failing channel ends the check. A non-empty entry shorter
        ' than three characters makes Substring throw ArgumentOutOfRangeException instead.
        Dim ii As Integer
        Try
            For ii = nFCh To nLCh
                If Not String.IsNullOrEmpty(m_sRet(ii - 1)) Then
                    If m_sRet(ii - 1).Substring(0, 3) <> "END" Then
                        Throw New Exception(m_cError.GetErrMsg(m_sRet(ii - 1)))
                    End If
                End If
            Next
        Catch
            Throw
        End Try
    End Sub

    'MRY? POP?専用
    Private Sub SetRet_Int32()
        ' Presets every entry to -1, so a channel with no reply field can be told apart from a
        ' parsed 0.
        Dim ii As Integer
        For ii = 0 To m_nRet.Length - 1
            m_nRet(ii) = -1
        Next
        Try
            For ii = m_nFCh_Def To m_nLCh_Def
                If Not String.IsNullOrEmpty(m_sRet(ii - 1)) Then
                    ' When Int32.Parse fails, ii still holds the failing channel, so the thrown
                    ' message is built from that reply; an ERR reply in place of a number becomes
                    ' m_cError's message for it.
                    m_nRet(ii - 1) = Int32.Parse(m_sRet(ii - 1))
                End If
            Next
        Catch
            Throw New Exception(m_cError.GetErrMsg(m_sRet(ii - 1)))
        End Try
    End Sub

    ''' <summary>
    ''' Same scheme as SetRet_Int32, with PositiveInfinity as the no-reply mark. Single.Parse
    ''' follows the current culture's number format.
    ''' </summary>
    Private Sub SetRet_Single()
        Dim ii As Integer
        For ii = 0 To m_sngRet.Length - 1
            m_sngRet(ii) = Single.PositiveInfinity
        Next
        Try
            For ii = m_nFCh_Def To m_nLCh_Def
                If Not String.IsNullOrEmpty(m_sRet(ii - 1)) Then
                    m_sngRet(ii - 1) = Single.Parse(m_sRet(ii - 1))
                End If
            Next
        Catch
            Throw New Exception(m_cError.GetErrMsg(m_sRet(ii - 1)))
        End Try
    End Sub


    '*  END,ERR--が判定できる関数
    '   0(正常)    -> nErr() = 0
    '   1(ERR-・・・) -> nErr() = 1
    Protected Sub SetRet_ERR(ByRef nErr() As Integer)
        ' nErr must hold m_nLCh_Def entries. Only channels with a reply are written; the rest keep
        ' what the caller put there. Example: ERR-011 fails the END test, passes the
        ' four-character ERR- test and gives 1.
        Dim ii As Integer
        Try
            For ii = m_nFCh_Def To m_nLCh_Def
                If Not String.IsNullOrEmpty(m_sRet(ii - 1)) Then
                    If m_sRet(ii - 1).Substring(0, 3) = "END" Then
                        nErr(ii - 1) = 0
                    ElseIf m_sRet(ii - 1).Substring(0, 4) = "ERR-" Then
                        nErr(ii - 1) = 1
                    Else
                        Throw New Exception(m_cError.GetErrMsg(m_sRet(ii - 1)))
                    End If
                End If
            Next
        Catch
            Throw
        End Try
    End Sub

    '*  END,ERR-011 or ERR-012が判定できる関数
    '   0(正常)    -> nErr11(),nErr12() = 0
    '   1(ERR-011) -> nErr11()  = 1
    '   2(ERR-012) -> nErr12()  = 1
    Private Sub SetRet_ERR11or12(ByRef nErr11() As Integer, ByRef nErr12() As Integer)
        ' END clears both flags. ERR-011 sets only nErr11 and ERR-012 sets only nErr12, so the
        ' other array keeps its earlier value for that channel. Any other reply, including other
        ' ERR codes, throws.
        Dim ii As Integer
        Try
            For ii = m_nFCh_Def To m_nLCh_Def
                If Not String.IsNullOrEmpty(m_sRet(ii - 1)) Then
                    If m_sRet(ii - 1).Substring(0, 3) = "END" Then
                        nErr11(ii - 1) = 0
                        nErr12(ii - 1) = 0
                    ElseIf m_sRet(ii - 1).Substring(0, 7) = "ERR-011" Then
                        nErr11(ii - 1) = 1
                    ElseIf m_sRet(ii - 1).Substring(0, 7) = "ERR-012" Then
                        nErr12(ii - 1) = 1
                    Else
                        'エラーを表示     END以外に関してはここを記入すればエラーメッセージを表示できる
                        Throw New Exception(m_cError.GetErrMsg(m_sRet(ii - 1)))
                    End If
                End If
            Next
        Catch
            Throw
        End Try
    End Sub

    '*  END,ERR-16が判定できる関数
    '   0(正常)    -> nErr16 = 0
    '   1(ERR-016) -> nErr16 = 1
    Private Sub SetRet_ERR16(ByRef nErr16() As Integer)
        ' Same pattern with one flag: END gives 0, ERR-016 gives 1, and every other reply throws.
        Dim ii As Integer
        Try
            For ii = m_nFCh_Def To m_nLCh_Def
                If Not String.IsNullOrEmpty(m_sRet(ii - 1)) Then
                    If m_sRet(ii - 1).Substring(0, 3) = "END" Then
                        nErr16(ii - 1) = 0
                    ElseIf m_sRet(ii - 1).Substring(0, 7) = "ERR-016" Then
                        nErr16(ii - 1) = 1
                    Else
                        Throw New Exception(m_cError.GetErrMsg(m_sRet(ii - 1)))
                    End If
                End If
            Next
        Catch
            Throw
        End Try
    End Sub

    '*  END,ERRCH---が判定できる関数
    '   0(正常)    -> nErrCh() = 0
    '   1(ERR-・・・) -> nErrCh() = 1
    Protected Sub SetRet_ERRCH(ByRef nErrCh() As Integer)
        ' Same pattern for replies that start with ERRCH.
        Dim ii As Integer
        Try
            For ii = m_nFCh_Def To m_nLCh_Def
                If Not String.IsNullOrEmpty(m_sRet(ii - 1)) Then
                    If m_sRet(ii - 1).Substring(0, 3) = "END" Then
                        nErrCh(ii - 1) = 0
                    ElseIf m_sRet(ii - 1).Substring(0, 5) = "ERRCH" Then
                        nErrCh(ii - 1) = 1
                    Else
                        Throw New Exception(m_cError.GetErrMsg(m_sRet(ii - 1)))
                    End If
                End If
            Next
        Catch
            Throw
        End Try
    End Sub


    '********************************************************************************
    '*   通信関数
    '********************************************************************************
    '*  アンファインドコマンド
    '   <戻り値>     m_sRet()に格納
    '                すなわち次のコマンドを設定する前にm_sRet()から呼ぶこと
    Protected Sub AnyCommand(ByVal s As String, ByVal nFCh As Integer, ByVal nLCh As Integer)
        ' Sends s, then deals the comma-separated fields of the first reply line to channels
        ' nFCh..nLCh in order. Example: nFCh 3, nLCh 5 and reply END,END,END fill entries 2 to 4.
        ' The reply needs at least nLCh - nFCh + 1 fields or sTemp(nIdx) throws
        ' IndexOutOfRangeException; extra fields are ignored.
        SetRet_InitString(nFCh, nLCh)         'コマンド前の初期化
        m_cIF.SendCommand(s)                  'コマンド送信
        m_cIF.ReadAscii()                     'レスポンス受信
        Dim nIdx As Integer = 0
        Dim sTemp() As String
        Dim ii As Integer
        sTemp = m_cIF.sResponseArray(0).Split(","c)
        'm_sRet()に格納
        For ii = nFCh To nLCh
            m_sRet(ii - 1) = sTemp(nIdx).Trim()
            nIdx += 1
        Next
    End Sub
    Protected Sub AnyCommand(ByVal s As String, ByRef nCh_ValidArray() As Integer)
        ' Fields go in channel order only to channels flagged 1 in nCh_ValidArray; all other
        ' entries stay empty. Example: flags 1,0,1 and reply END,ERR-016 give channel 1 END and
        ' channel 3 ERR-016.
        SetRet_InitString()
        m_cIF.SendCommand(s)
        m_cIF.ReadAscii()
        Dim nIdx As Integer = 0
        Dim sTemp() As String
        Dim ii As Integer
        sTemp = m_cIF.sResponseArray(0).Split(","c)
        For ii = m_nFCh_Def To m_nLCh_Def
            If nCh_ValidArray(ii - 1) = 1 Then
                m_sRet(ii - 1) = sTemp(nIdx).Trim()
                nIdx += 1
            End If
        Next
    End Sub
    ''' <summary>
    ''' Keeps the whole first reply line, commas included, in m_sRet(0). Used for single-value
    ''' commands such as TTM 0 and VER.
    ''' </summary>
    Protected Sub AnyCommand(ByVal s As String)
        SetRet_InitString()
        m_cIF.SendCommand(s)
        m_cIF.ReadAscii()
        m_sRet(0) = m_cIF.sResponseArray(0).Trim()
    End Sub


    '*  TRG (POP除く)   ERR-16のエラーをblnErr16に格納
    Public Sub TRGCommand(ByVal s As String, ByRef nCh_ValidArray() As Integer, ByRef blnErr16 As Boolean)
        ' blnErr16 is only ever set to True here, never cleared, so the caller must pass False to
        ' learn whether this call saw ERR-016. Replies other than END and ERR-016 throw from
        ' SetRet_ERR16.
        Dim nErr16(m_nLCh_Def - 1) As Integer              'ERR-16用変数
        Try
            m_cThreadLock.Lock()
            AnyCommand(s, nCh_ValidArray)
            SetRet_ERR16(nErr16)
            Dim ii As Integer
            For ii = 0 To nErr16.Length - 1
                If nErr16(ii) = 1 Then
                    blnErr16 = True
                End If
            Next
        Catch
            Throw
        Finally
            m_cThreadLock.UnLock()
        End Try
    End Sub
    Public Sub TRGCommand(ByVal s As String, ByRef blnErr16 As Boolean)
        ' Single-reply form: the reply is not split, and the flag is set only when it starts with
        ' ERR-016. Other ERR replies are not turned into exceptions here.
        Try
            m_cThreadLock.Lock()
            m_cIF.SendCommand(s)
            m_cIF.ReadAscii()
            m_sRet(0) = m_cIF.sResponseArray(0).Trim()
            If m_sRet(0).Substring(0, 3) = "END" Then
                'End
            ElseIf m_sRet(0).Substring(0, 3) = "ERR" Then
                If m_sRet(0).Substring(0, 7) = "ERR-016" Then
                    blnErr16 = True
                End If
            End If
        Catch
            Throw
        Finally
            m_cThreadLock.UnLock()
        End Try
    End Sub

    Public Sub SRQCommand(ByVal nOnOff As Integer, ByVal nOutputTiming As Integer)
        Try
            m_cThreadLock.Lock()
            ' The reply is read but not checked.
            m_cIF.SendCommand("SRQ " + nOnOff.ToString() + ";" + nOutputTiming.ToString())
            m_cIF.ReadAscii()
        Catch
            Throw
        Finally
            m_cThreadLock.UnLock()
        End Try
    End Sub


    ''' <summary>
    ''' Takes no lock; its only caller here, GetMeasMemory_DataMemoryDiviedTrigger_WithEvent,
    ''' already holds m_cThreadLock. Every field must parse as an integer or Integer.Parse throws;
    ''' only channel 1's value is returned.
    ''' </summary>
    Private Function EOCCommand() As Int32
        m_cIF.SendCommand("EOC")
        m_cIF.ReadAscii()
        'レスポンス配列(Ascii前提 終端が#から始まらなければOK)
        Dim n() As Integer = Array.ConvertAll(Of String, Integer)(m_cIF.sResponseArray(0).Split(","c), AddressOf Integer.Parse)
        'Ch1のデータ
        Return n(0)
    End Function

    Public Overridable Sub EOCCommand_WithEvent()
        Dim n() As Integer
        'Mutex
        Try
            ' Lock_Once decides whether this poll runs at all: when it returns False, the method
            ' returns without sending anything. UnLock sits on the success path and in the Catch
            ' rather than in a Finally, so no UnLock is issued when the lock was not taken.
            If m_cThreadLock.Lock_Once = True Then
                m_cIF.SendCommand("EOC")
                m_cIF.ReadAscii()
                'レスポンス配列(Ascii前提 終端が#から始まらなければOK)
                n = Array.ConvertAll(Of String, Integer)(m_cIF.sResponseArray(0).Split(","c), AddressOf Integer.Parse)
                ' The handler gets the whole parsed array, one value per reply field. A
                ' non-numeric field, such as an error reply, makes Integer.Parse throw before the
                ' event is raised.
                RaiseEvent evtRetInt32_EOC(Me, n)
                m_cThreadLock.UnLock()
            End If
        Catch
            m_cThreadLock.UnLock()
            Throw
        End Try
    End Sub

    Public Sub HLTCommand()
        ' Sends HLT and reads its reply without checking it.
        Try
            m_cThreadLock.Lock()
            m_cIF.SendCommand("HLT")
            m_cIF.ReadAscii()
        Catch
            Throw
        Finally
            m_cThreadLock.UnLock()
        End Try
    End Sub
    Public Sub HLTCommand_WithoutReadAscii()
        Try
            m_cThreadLock.Lock()
            ' The HLT reply is left unread on the link.
            m_cIF.SendCommand("HLT")
        Catch
            Throw
        Finally
            m_cThreadLock.UnLock()
        End Try
    End Sub

    Public Sub STPCommand()
        Try
            m_cThreadLock.Lock()
            m_cIF.SendCommand("STP")
            m_cIF.ReadAscii()
        Catch
            Throw
        Finally
            m_cThreadLock.UnLock()
        End Try
    End Sub

    Public Sub MRYCommand_RetInt32(ByRef nCh_ValidArray() As Integer)
        Try
            m_cThreadLock.Lock()
            ' MRY ? goes to the flagged channels and their replies are parsed into nRet; unflagged
            ' channels read -1.
            AnyCommand("MRY ?", nCh_ValidArray)
            SetRet_Int32()
        Catch
            Throw
        Finally
            m_cThreadLock.UnLock()
        End Try
    End Sub

    Public Sub SetBalance(ByVal cCond As clsDraCond, ByVal blnStarinOption As Boolean)
        Dim nMDT() As Integer = New Integer(m_nLCh_Def - 1) {}
        Dim nERR11() As Integer = New Integer(m_nLCh_Def - 1) {}
        Dim nERR12() As Integer = New Integer(m_nLCh_Def - 1) {}
        Dim cChConds As clsDraChCondCollection = cCond.cDraChConds
        Try
            m_cThreadLock.Lock()
            ' Nothing is sent when no channel has balance on, but evtSetBalEnd is still raised.
            If cChConds.GetCount_BalOnOff() > 0 Then
                ' Selects the balance channels with RES and SET only; the empty command makes
                ' SetChAndAny send nothing after the selection.
                SetChAndAny(cChConds.nBalOnOffArray, 1, String.Empty)
                ' The reply is split over the balance channels only. END leaves both flags 0 for a
                ' channel, and any code other than ERR-011 or ERR-012 throws.
                AnyCommand("BAL", cChConds.nBalOnOffArray)
                SetRet_ERR11or12(nERR11, nERR12)       'ERR11,12を判定
                ' MDT is read right after BAL from the same channels; channels outside the balance
                ' set get -1 in m_nRet.
                AnyCommand("MDT", cChConds.nBalOnOffArray)
                SetRet_Int32()
                ' A clone, so later commands that rewrite m_nRet cannot change the values used for
                ' B below.
                nMDT = CType(m_nRet.Clone(), Integer())     'MDT値

                '判定後のMDT値とcChCondsのnCoeffBに格納
                For ii As Integer = m_nFCh_Def To m_nLCh_Def
                    If cChConds.nBalOnOffArray(ii - 1) = 1 Then
                        If nERR11(ii - 1) = 1 Then                      'ERR11
                            ' B = -MDT*AForBv cancels the remaining offset. Example: MDT 120 and
                            ' AForBv 2 (A 0.5 at 0.5Vrms) give B = -240.
                            cChConds(ii).sngCoeffB = nMDT(ii - 1) * cChConds(ii).sngCoeffAForBv * -1
                        ElseIf nERR12(ii - 1) = 1 Then                  'ERR12(BAL1の場合以外有り得ない)
                            ' ERR-012 with MDT at 32767 gives B 0, whatever blnStarinOption says.
                            If nMDT(ii - 1) = 32767 Then               'バランスできない場合→1698側の強制判定
                                cChConds(ii).sngCoeffB = 0
                            ElseIf blnStarinOption = True Then          'バランス2ボタンでスタ（検定用）の場合
                                cChConds(ii).sngCoeffB = nMDT(ii - 1) * cChConds(ii).sngCoeffAForBv * -1
                            Else                                       'バランス2ボタンでスタ以外の場合
                                cChConds(ii).sngCoeffB = 0
                            End If
                        Else
                            ' END, or a channel with neither flag set, gets B 0.
                            cChConds(ii).sngCoeffB = 0
                        End If
                    End If
                Next
                ' These two run only after every balance channel's B is written, so anything they
                ' derive from the channel conditions sees the new values.
                cChConds.SetDTrgLevelDra()
                cChConds.SetUpperLevelDra()
                ' Trigger, UPP and LOW levels are then re-sent; EXL is sent only when
                ' memory-partition triggering is on.
                SetChAndTGL_ForSetDra(cChConds)              'TGL
                If cCond.cCommonCond.nOnOffMemoryPartitionTrigger = 1 Then
                    SetChAndEXL_ForSetDra(cChConds, cCond.cCommonCond.nContinuousTriggerLevelPercent)
                End If
                SetChAndUPP_ForSetDra(cChConds)
                SetChAndLOW_ForSetDra(cChConds)
                ' Reselects the measuring channels, so later commands address them rather than the
                ' last level group.
                SetChAndAny(cChConds.nOnOffArray, 1, String.Empty)        '0設定
            End If
            RaiseEvent evtSetBalEnd(Me)
        Catch
            Throw
        Finally
            m_cThreadLock.UnLock()
        End Try
    End Sub

    '-------------------------------------------------------------------------------
    '　チェックオンオフ設定
    '-------------------------------------------------------------------------------
    '   nCheck : 設定するトリガ種別ー1(全ch),-2(測定ch)
    '            0(固定メモリ-NEXT-),1(オートトレース-NEXT-)
    '            2(トレンドメモリ-NEXT-),3(トレース-NEXT-)
    '            4(エコートレンドメモリ-NEXT-),5(トレース-ECHO-)
    '-------------------------------------------------------------------------------
    Public Sub SetCheck(ByVal nCheck As Integer, ByVal cChConds As clsDraChCondCollection)
        ' Nothing is sent unless some channel has check on. -1 and -2 only select channels (check
        ' channels or measuring channels) and send no command; nCheck values outside -2..5 do
        ' nothing.
        Dim sTemp() As String
        Try
            m_cThreadLock.Lock()
            'チェックキャプチャーオンが1つでもある場合
            If cChConds.GetCount_CheckOnOff() > 0 Then
                'ON:1(設定値) OFF;:0
                Select Case nCheck
                    Case -1
                        SetChAndAny(cChConds.nCheckOnOffArray, 1, String.Empty)
                    Case -2
                        SetChAndAny(cChConds.nOnOffArray, 1, String.Empty)
                    Case 0      'トリガ0用
                        ' Cases 0 and 1 send one command and store one text in every channel of
                        ' the collection, checked or not: the whole reply when it has no comma,
                        ' otherwise its first field. Example: reply 12,34 gives every channel 12.
                        AnyCommand(m_cConstDra.GetCheckCommand(nCheck))
                        sTemp = m_sRet(0).Split(","c)
                        If sTemp.Length = 1 Then
                            For Each c As clsDraChCond In cChConds.GetValueList
                                c.sData = m_sRet(0)
                            Next
                        Else
                            For Each c As clsDraChCond In cChConds.GetValueList
                                c.sData = sTemp(0)
                            Next
                        End If
                    Case 1      'トリガ1用
                        AnyCommand(m_cConstDra.GetCheckCommand(nCheck))
                        sTemp = m_sRet(0).Split(","c)
                        If sTemp.Length = 1 Then
                            For Each c As clsDraChCond In cChConds.GetValueList
                                c.sData = m_sRet(0)
                            Next
                        Else
                            For Each c As clsDraChCond In cChConds.GetValueList
                                c.sData = sTemp(0)
                            Next
                        End If
                    Case 2, 3, 4, 5
                        ' Here each channel gets its own field. Channels whose check flag is not 1
                        ' get an empty string, because AnyCommand cleared their entries first.
                        ' c.nCh must lie within 1..m_nLCh_Def.
                        AnyCommand(m_cConstDra.GetCheckCommand(nCheck), cChConds.nCheckOnOffArray)
                        For Each c As clsDraChCond In cChConds.GetValueList
                            c.sData = m_sRet(c.nCh - 1)
                        Next
                End Select
            End If
        Catch
            Throw
        Finally
            m_cThreadLock.UnLock()
        End Try
    End Sub

    Public Sub SetCal(ByVal nFlagCal As Integer, ByVal cChConds As clsDraChCondCollection)
        Try
            m_cThreadLock.Lock()
            ' Flags 9 and 99 only send MON to the measuring channels; RNG, SEN and CAL are not
            ' sent.
            If nFlagCal = 9 OrElse nFlagCal = 99 Then
                SetChAndCAL_Off(cChConds)
            Else
                '測定ONch設定
                SetChAndRNG_ForSetDra(cChConds)              'RNG
                ' RNG and SEN are set for the measuring channels before any CAL step.
                SetChAndSEN_ForSetDra(cChConds)              'SEN
                SetChAndAny(cChConds.nOnOffArray, 1, String.Empty)        '測定ONに設定

                'キャルオンオフ
                If cChConds.GetCount_CalOnOff() > 0 Then
                    ' Flags other than 1, -1 and 0 send no CAL, but the measuring channels are
                    ' still reselected and evtSetCalEnd is still raised.
                    Select Case nFlagCal
                        Case 1      'プラス方向キャル
                            SetChAndCAL_Positive(cChConds)
                        Case -1     'マイナス方向キャル
                            SetChAndCAL_Negative(cChConds)
                        Case 0      'ゼロ
                            SetChAndCAL_Zero(cChConds)
                    End Select
                    ' Reselects the measuring channels, since each CAL helper leaves the selection
                    ' on its last CAL group.
                    SetChAndAny(cChConds.nOnOffArray, 1, String.Empty)
                End If
            End If
            RaiseEvent evtSetCalEnd(Me)
        Catch
            Throw
        Finally
            m_cThreadLock.UnLock()
        End Try
    End Sub

    'START実行時、CheckHardOnOffでSetDraを行い1698に記録長を確定させる 2016.7.22
    Public Overridable Sub SetDraWithCheckHardOnOff(ByVal cDraCond As clsDraCond, ByRef nMaxMemory As Integer)
        ' Runs the whole start-up sequence under one lock: HLT S, the clock as DTE and TME, a
        ' channel probe, a memory probe, SetDra_Sub, then VER. nMaxMemory is written only when
        ' some MRY probe is accepted; otherwise it keeps the caller's value.
        Dim nARY(m_nLCh_Def - 1) As Integer
        Try
            m_cThreadLock.Lock()
            '初期化 START時なのでHLTは必要
            m_cIF.SendCommand("HLT S")
            m_cIF.ReadAscii()
            '---------------1ch目に生きているアンプを探す-------------------------
            m_cIF.SendCommand("DTE " + DateTime.Now.ToString("yy;MM;dd"))
            m_cIF.ReadAscii()
            m_cIF.SendCommand("TME " + DateTime.Now.ToString("HH;mm;ss"))
            m_cIF.ReadAscii()
            ' Probes from the highest channel down with SET 1;ii; the first reply without ERR
            ' marks channels 1..ii as present. Example: with nNumOfCh 8, SET 1;8 and SET 1;7
            ' failing and SET 1;6 accepted, channels 7 and 8 get nHardOnOff and nOnOff 0 and
            ' channels 1..6 get nHardOnOff 1. When every probe fails, all channels end at 0.
            For ii As Integer = cDraCond.cInfoCond.nNumOfCh To 1 Step -1
                '1ch目に置換える
                m_cIF.SendCommand("SET " + 1.ToString + ";" + ii.ToString)
                m_cIF.ReadAscii()
                If m_cIF.sResponseArray(0).IndexOf("ERR") = -1 Then
                    '生きているアンプを見つけた 
                    For kk As Integer = 1 To ii
                        cDraCond.cDraChConds(kk).nHardOnOff = 1
                    Next
                    Exit For
                Else
                    cDraCond.cDraChConds(ii).nHardOnOff = 0
                    cDraCond.cDraChConds(ii).nOnOff = 0
                End If
            Next

            '----------Hardオン、オフ
            If cDraCond.cDraChConds.GetCount_OnOff() = 0 Then
                ' Only when no channel is switched on does the probe result become the on/off
                ' choice; otherwise the user's choice stands, minus the channels the probe
                ' switched off.
                For Each c As clsDraChCond In cDraCond.cDraChConds.GetValueList
                    c.nOnOff = c.nHardOnOff
                Next
            End If
            ' Refreshes nOnOffArray, so the TGL, UPP and LOW steps in SetDra_Sub see the probe
            ' result.
            cDraCond.cDraChConds.SetOnOffArray()

            '----MRY ?でデータ長を取得-------------------------------------
            nARY = {&H40000, &H66666, &H80000, &H100000, &H200000, &H400000} '262144, 419430, 524288, 1048576, 2097152, 4194304
            ' Tries the listed lengths from largest to smallest and keeps the first one accepted
            ' without ERR as nMaxMemory. If the configured nMemory exceeds it, nMemory is cut to
            ' it and nPreMemory reset to 0. Either way the loop stops at the first accepted
            ' length.
            For ii As Integer = nARY.Length - 1 To 0 Step -1
                m_cIF.SendCommand("MRY " + nARY(ii).ToString)
                m_cIF.ReadAscii()
                If m_cIF.sResponseArray(0).IndexOf("ERR") = -1 Then
                    nMaxMemory = nARY(ii)
                    If cDraCond.cCommonCond.nMemory <= nMaxMemory Then
                        '設定されていた記録長 < MRY ?コマンドが返した値　でOK
                        Exit For
                    Else
                        '設定されていた記録長 > MRY ?コマンドが返した値　 
                        cDraCond.cCommonCond.nMemory = nMaxMemory
                        cDraCond.cCommonCond.nPreMemory = 0
                        Exit For
                    End If
                End If
            Next

            ' The lock is already held, so the unlocked SetDra_Sub is called rather than SetDra.
            SetDra_Sub(cDraCond)

            AnyCommand("VER")
            ' VER's whole reply line goes to m_cConstDra, which converts it into the stored
            ' version text.
            cDraCond.cInfoCond.sVer = m_cConstDra.GetDraVersionString(m_sRet(0))

            RaiseEvent evtSetDraEnd(Me)
        Catch
            Throw
        Finally
            m_cThreadLock.UnLock()
        End Try
    End Sub

    '　データ設定（全チャネル対象）
    Public Overridable Sub SetDra(ByVal cDraCond As clsDraCond)
        ' Public wrapper: takes the lock, applies SetDra_Sub, and raises evtSetDraEnd only when
        ' that completes without an exception.
        Try
            m_cThreadLock.Lock()
            SetDra_Sub(cDraCond)
            RaiseEvent evtSetDraEnd(Me)
        Catch
            Throw
        Finally
            m_cThreadLock.UnLock()
        End Try
    End Sub

    'データ設定実体関数 SETDRA1698
    Protected Overridable Sub SetDra_Sub(ByVal cDraCond As clsDraCond)
        ' The caller must hold m_cThreadLock. Nothing is sent when no channel is switched on. TGL,
        ' UPP and LOW pick their channels from nOnOffArray as it stands on entry, because the
        ' array is refreshed only afterwards by SetOnOffArray.
        Dim cCommonCond As clsDraCommonCond = cDraCond.cCommonCond
        Dim cChConds As clsDraChCondCollection = cDraCond.cDraChConds
        If cChConds.GetCount_OnOff() > 0 Then    '取り込みONchが1つでもある場合
            SetChAndBV_ForSetDra(cChConds)              'B.V
            SetChAndLPF_ForSetDra(cChConds)             'LPF
            SetChAndAVE_ForSetDra(cChConds)             'AVE
            SetChAndTGL_ForSetDra(cChConds)              'TGL
            SetChAndRNG_ForSetDra(cChConds)              'RNG
            SetChAndSEN_ForSetDra(cChConds)              'SEN
            SetChAndUPP_ForSetDra(cChConds)              'UPP
            SetChAndLOW_ForSetDra(cChConds)              'LOW
            '取り込みONchを配列にセット
            cChConds.SetOnOffArray()
            '測定ONchを設定
            SetChAndAny(cChConds.nOnOffArray, 1, String.Empty)

            'CLKと記録長設定　1698側で記録長が変更される
            AnyCommand(m_cConstDra.GetClkCommand(cCommonCond.sngSampleClockMilliSec), cChConds.nOnOffArray)       'CLK
            ' CLK, MRY and MRY - each go to the measuring channels selected just above, and
            ' SetRet_End throws on the first channel that does not answer END.
            SetRet_End()
            AnyCommand("MRY " + cCommonCond.nMemory.ToString(), cChConds.nOnOffArray)                         'MRY+
            SetRet_End()
            AnyCommand("MRY -" + cCommonCond.nPreMemory.ToString(), cChConds.nOnOffArray)                     'MRY-
            SetRet_End()
        End If
    End Sub

    '　UPP,LOW設定
    Public Sub SetDraUpperLower(ByVal cChConds As clsDraChCondCollection)
        ' Re-sends only the alarm levels, with the same on-entry use of nOnOffArray as SetDra_Sub;
        ' the measuring channels are reselected at the end.
        Try
            m_cThreadLock.Lock()
            SetChAndUPP_ForSetDra(cChConds)              'UPP
            SetChAndLOW_ForSetDra(cChConds)              'LOW
            cChConds.SetOnOffArray()
            SetChAndAny(cChConds.nOnOffArray, 1, String.Empty)        '測定ONに設定
        Catch
            Throw
        Finally
            m_cThreadLock.UnLock()
        End Try
    End Sub

    '　計測開始・停止時のCLK設定
    Public Sub SetDraClk_SendOnly(ByVal cDraCond As clsDraCond)
        Dim cCommonCond As clsDraCommonCond = cDraCond.cCommonCond
        Dim cChConds As clsDraChCondCollection = cDraCond.cDraChConds
        Try
            m_cThreadLock.Lock()
            ' Sends the CLK command without selecting channels and reads no reply.
            m_cIF.SendCommand(m_cConstDra.GetClkCommand(cCommonCond.sngSampleClockMilliSec))
        Catch
            Throw
        Finally
            m_cThreadLock.UnLock()
        End Try
    End Sub

    Public Function GetTTM() As Date
        ' DateTime.MaxValue is only a starting value: any failure rethrows, so it is never
        ' returned.
        Dim dTTM As Date = DateTime.MaxValue
        Try
            m_cThreadLock.Lock()
            dTTM = GetTTM_Sub()
        Catch
            Throw
        Finally
            m_cThreadLock.UnLock()
        End Try
        Return dTTM
    End Function

    Public Function GetTTM(ByVal nDraMemoryFileNo As Integer) As Date
        Dim dTTM As Date = DateTime.MaxValue
        Try
            m_cThreadLock.Lock()
            ' FLN with the given number is sent before the time query; its reply is read but not
            ' checked.
            m_cIF.SendCommand("FLN " + nDraMemoryFileNo.ToString())
            m_cIF.ReadAscii()
            dTTM = GetTTM_Sub()
        Catch
            Throw
        Finally
            m_cThreadLock.UnLock()
        End Try
        Return dTTM

    End Function

    Private Function GetTTM_Sub() As Date
        ' After apostrophes are stripped, the whole TTM 0 reply line must match yy/MM/dd HH:mm:ss
        ' exactly, or ParseExact throws FormatException.
        AnyCommand("TTM 0")
        m_sRet(0) = m_sRet(0).Replace("'", "") '2010/12/08 日付パースエラー(VS2008のバグ?)
        ' "20" turns the reply's two-digit year into four digits. The invariant culture as
        ' provider keeps / and : as they are.
        Return Date.ParseExact("20" + m_sRet(0), "yyyy/MM/dd HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture)
    End Function

    Public Function GetFLN() As Integer
        Try
            m_cThreadLock.Lock()
            ' The Return inside Try still passes through Finally, so the lock is released after
            ' the value is read.
            Return GetFLN_Sub()
        Catch
            Throw
        Finally
            m_cThreadLock.UnLock()
        End Try
    End Function

    Private Function GetFLN_Sub() As Integer
        ' Takes no lock; callers hold it. The reply must be a plain integer or Integer.Parse
        ' throws.
        m_cIF.SendCommand("FLN ?")
        m_cIF.ReadAscii()
        m_sRet(0) = m_cIF.sResponseArray(0).Trim()
        Return Integer.Parse(m_sRet(0))
    End Function

    Public Function GetMeasMemory_DataMemoryDiviedTrigger(nF_FileNo As Integer, nL_FileNo As Integer) As Integer
        Try
            m_cThreadLock.Lock()
            Return GetMeasMemory_DataMemoryDiviedTrigger_Sub(nF_FileNo, nL_FileNo)
        Catch
            Throw
        Finally
            m_cThreadLock.UnLock()
        End Try
    End Function
    Private Function GetMeasMemory_DataMemoryDiviedTrigger_Sub(nF_FileNo As Integer, nL_FileNo As Integer) As Integer
        ' Sends FLN S for each file number from nF_FileNo to nL_FileNo and sums the integer
        ' replies. Example: files 3 to 5 answering 100, 200 and 50 give 350. If nF_FileNo is above
        ' nL_FileNo, nothing is sent and the result is 0.
        Dim nMeasMemory As Integer
        For ii As Integer = nF_FileNo To nL_FileNo 'FD1 -> FD15
            m_cIF.SendCommand("FLN S" & ii.ToString())
            m_cIF.ReadAscii()
            m_sRet(0) = m_cIF.sResponseArray(0).Trim()
            nMeasMemory += Integer.Parse(m_sRet(0))
        Next
        Return nMeasMemory
    End Function

    Public Sub GetMeasMemory_DataMemoryDiviedTrigger_WithEvent(ByRef nFileNo_Now As Integer, _
                                                               ByRef nFileNo_Befor As Integer, _
                                                               ByRef nMeasMemory As Integer)
        Try
            m_cThreadLock.Lock()
            'データメモリFD番号取得
            nFileNo_Now = GetFLN_Sub()
            ' When the file number has advanced, the counts of files Befor+1..Now are added for
            ' good. Example: Befor 2 and Now 4 add files 3 and 4, and Befor becomes 4.
            If nFileNo_Now > nFileNo_Befor Then     'ファイル番号がインクリメントされていれば
                nMeasMemory += GetMeasMemory_DataMemoryDiviedTrigger_Sub(nFileNo_Befor + 1, nFileNo_Now)
                RaiseEvent evtMeasMemory_DataMemoryDiviedTrigger(Me, nMeasMemory)
                nFileNo_Befor = nFileNo_Now
            Else
                Dim n As Int32 = nMeasMemory 'データメモリフルの処理でnMeasMemory を壊すか壊さないかを吸収するためn/nMeasMemory分で退避・復帰
                ' The handler sees the completed total plus channel 1's EOC value, but only the
                ' completed total survives the call, so the next poll starts again from the
                ' completed files alone.
                nMeasMemory += EOCCommand()
                RaiseEvent evtMeasMemory_DataMemoryDiviedTrigger(Me, nMeasMemory)
                nMeasMemory = n 'データメモリフルの処理でnMeasMemory を壊すか壊さないかを吸収するためn/nMeasMemory分で退避・復帰
            End If
        Catch
            Throw
        Finally
            m_cThreadLock.UnLock()
        End Try
    End Sub


    Protected Sub SetChAndBV(ByVal cChConds As clsDraChCondCollection)
        ' Builds a per-channel code nBvNum + 1, leaving 0 for channels not listed. Then, for each
        ' B.V option ii, sends that option's command to the channels whose code is ii + 1.
        ' Example: channel 1 with nBvNum 0 and channel 2 with nBvNum 2 give codes 1 and 3; option
        ' 0 selects channel 1 and option 2 selects channel 2. Options no channel uses send
        ' nothing.
        Dim nB_V() As Integer = New Integer(m_nLCh_Def - 1) {}          'Ch毎のBVタイプ格納
        For Each c As clsDraChCond In cChConds.GetValueList
            nB_V(c.nCh - 1) = c.nBvNum + 1
        Next
        Dim ii As Integer
        For ii = 0 To m_cConstDra.GetBvCount() - 1
            SetChAndAny(nB_V, ii + 1, "B.V " & m_cConstDra.GetBvParam(ii).ToString())
        Next
    End Sub
    Protected Sub SetChAndBV_ForSetDra(ByVal cChConds As clsDraChCondCollection)
        Dim nB_V() As Integer = New Integer(m_nLCh_Def - 1) {}          'Ch毎のBVタイプ格納
        For Each c As clsDraChCond In cChConds.GetValueList
            ' Same as SetChAndBV, but only channels switched on get a code; the rest stay 0 and
            ' are never selected.
            If c.nOnOff = 1 Then
                nB_V(c.nCh - 1) = c.nBvNum + 1
            End If
        Next
        Dim ii As Integer
        For ii = 0 To m_cConstDra.GetBvCount() - 1
            SetChAndAny(nB_V, ii + 1, "B.V " & m_cConstDra.GetBvParam(ii).ToString())
        Next
    End Sub

    Protected Sub SetChAndLPF(ByVal cChConds As clsDraChCondCollection)
        ' Same coding as SetChAndBV for LPF, with one pass per option that m_cConstDra reports.
        Dim nLPF() As Integer = New Integer(m_nLCh_Def - 1) {}          'Ch毎のLPFタイプ格納
        For Each c As clsDraChCond In cChConds.GetValueList
            nLPF(c.nCh - 1) = c.nLpfNum + 1
        Next
        Dim ii As Integer
        For ii = 0 To m_cConstDra.GetLpfCount() - 1
            SetChAndAny(nLPF, ii + 1, "LPF " & m_cConstDra.GetLpfParam(ii).ToString())
        Next
    End Sub
    Protected Sub SetChAndLPF_ForSetDra(ByVal cChConds As clsDraChCondCollection)
        Dim nLPF() As Integer = New Integer(m_nLCh_Def - 1) {}          'Ch毎のLPFタイプ格納
        For Each c As clsDraChCond In cChConds.GetValueList
            If c.nOnOff = 1 Then
                nLPF(c.nCh - 1) = c.nLpfNum + 1
            End If
        Next
        Dim ii As Integer
        For ii = 0 To m_cConstDra.GetLpfCount() - 1
            SetChAndAny(nLPF, ii + 1, "LPF " & m_cConstDra.GetLpfParam(ii).ToString())
        Next
    End Sub


    Protected Sub SetChAndAVE(ByVal cChConds As clsDraChCondCollection)
        ' Same coding for AVE, but the pass count is fixed at eleven options, 0 to 10, rather than
        ' taken from m_cConstDra.
        Dim nAVE() As Integer = New Integer(m_nLCh_Def - 1) {}
        For Each c As clsDraChCond In cChConds.GetValueList
            nAVE(c.nCh - 1) = c.nAveNum + 1                           'Ch毎のAVEタイプ格納
        Next
        Dim ii As Integer
        For ii = 0 To 10
            SetChAndAny(nAVE, ii + 1, "AVE " & m_cConstDra.GetAveParam(ii).ToString())
        Next
    End Sub
    Protected Sub SetChAndAVE_ForSetDra(ByVal cChConds As clsDraChCondCollection)
        Dim nAVE() As Integer = New Integer(m_nLCh_Def - 1) {}
        For Each c As clsDraChCond In cChConds.GetValueList
            If c.nOnOff = 1 Then
                nAVE(c.nCh - 1) = c.nAveNum + 1                           'Ch毎のAVEタイプ格納
            End If
        Next
        Dim ii As Integer
        For ii = 0 To 10
            SetChAndAny(nAVE, ii + 1, "AVE " & m_cConstDra.GetAveParam(ii).ToString())
        Next
    End Sub

    ''' <summary>
    ''' Level n is stored as n+1 when not negative and as n when negative, so that 0 stays free
    ''' for channels that take no value.
    ''' </summary>
    Private Shared Function ToLevelSlot(ByVal nLevel As Integer) As Integer
        Return If(nLevel >= 0, nLevel + 1, nLevel)
    End Function
    Protected Sub SetChAndTGL_ForSetDra(ByVal cConds As clsDraChCondCollection)
        Dim nARY() As Integer = New Integer(m_nLCh_Def - 1) {}
        '----------------------通常----------------------
        SetChAndAny(cConds.nOnOffArray, 1, String.Empty)        '測定ONに設定
        ' Every measuring channel first gets TGL 0, so a channel that receives no level in the
        ' passes below keeps that value. The reply is split over the measuring channels but not
        ' checked.
        AnyCommand("TGL 0", cConds.nOnOffArray)                 '測定ONchを判定

        '取り込みON, D.T,トリガレベル(通常)を格納
        For Each c As clsDraChCond In cConds.GetValueList
            ' The three passes take nDTrgTypeNum 0, 1 and 2 and send the level bare, with suffix U
            ' and with suffix L respectively.
            If ((c.nOnOff = 1) AndAlso (c.nDTrgOnOff = 1)) AndAlso (c.nDTrgTypeNum = 0) Then
                ' A level outside -32768..32767 never matches a pass and so is never sent.
                nARY(c.nCh - 1) = ToLevelSlot(c.nDTrgLevelDra)
            End If
        Next

        '実際のデータ設定処理
        Dim ii As Integer
        ' Levels are stored by ToLevelSlot, so the first loop matches ii+1, the second ii, and
        ' both send ii. Each of the 65536 values costs one call, but only
        ' values held by some channel send anything.
        For ii = 0 To 32767
            SetChAndAny(nARY, ii + 1, "TGL " & ii.ToString())
        Next
        For ii = -32768 To -1
            SetChAndAny(nARY, ii, "TGL " & ii.ToString())
        Next

        '----------------------アンド----------------------
        nARY = New Integer(m_nLCh_Def - 1) {}
        '取り込みON, D.T,トリガレベル(アンド)を格納
        For Each c As clsDraChCond In cConds.GetValueList
            ' A fresh zero array keeps the normal-type levels out of the U pass.
            If ((c.nOnOff = 1) AndAlso (c.nDTrgOnOff = 1)) AndAlso (c.nDTrgTypeNum = 1) Then
                nARY(c.nCh - 1) = ToLevelSlot(c.nDTrgLevelDra)
            End If
        Next

        '実際のデータ設定処理
        For ii = 0 To 32767
            SetChAndAny(nARY, ii + 1, "TGL " & ii.ToString() & "U")
        Next
        For ii = -32768 To -1
            SetChAndAny(nARY, ii, "TGL " & ii.ToString() & "U")
        Next

        '----------------------オア----------------------
        nARY = New Integer(m_nLCh_Def - 1) {}
        '取り込みON, D.T,トリガレベル(オア)を格納
        For Each c As clsDraChCond In cConds.GetValueList
            If ((c.nOnOff = 1) AndAlso (c.nDTrgOnOff = 1)) AndAlso (c.nDTrgTypeNum = 2) Then
                nARY(c.nCh - 1) = ToLevelSlot(c.nDTrgLevelDra)
            End If
        Next

        '実際のデータ設定処理
        For ii = 0 To 32767
            SetChAndAny(nARY, ii + 1, "TGL " & ii.ToString() & "L")
        Next
        For ii = -32768 To -1
            SetChAndAny(nARY, ii, "TGL " & ii.ToString() & "L")
        Next
    End Sub

    Protected Sub SetChAndEXL_ForSetDra(ByVal cConds As clsDraChCondCollection, ByVal nConsecutiveTriggerLevelPersent As Integer)
        Dim nEXL() As Integer = New Integer(m_nLCh_Def - 1) {}

        '----------------------通常----------------------
        SetChAndAny(cConds.nOnOffArray, 1, String.Empty)        '測定ONに設定
        ' EXL 0 goes to the measuring channels selected above, and its whole reply lands unchecked
        ' in m_sRet(0). With a percentage of 0, this reset is all that is sent.
        AnyCommand("EXL 0")                                    '測定ONchを判定

        '取り込みON, D.T,トリガレベルを格納
        If Not nConsecutiveTriggerLevelPersent = 0 Then
            ' In VB the / operator always divides as floating point, so 50 gives 0.5 rather than
            ' 0.
            Dim sngPercent As Single = nConsecutiveTriggerLevelPersent / 100
            For Each c As clsDraChCond In cConds.GetValueList
                If ((c.nOnOff = 1) AndAlso (c.nDTrgOnOff = 1)) AndAlso (c.nDTrgTypeNum = 0) Then
                    ' Only normal-type channels take part in this pass; the U and L passes below
                    ' take types 1 and 2.
                    nEXL(c.nCh - 1) = ToLevelSlot(GetConsecutiveTriggerLevelDra(c, sngPercent))
                End If
            Next

            '実際のデータ設定処理
            Dim ii As Integer
            For ii = 0 To 32767
                ' SetChAndAny_ReturnOneEnd is used here, so the SET and EXL replies are read but
                ' not split or checked against END.
                SetChAndAny_ReturnOneEnd(nEXL, ii + 1, "EXL " & ii.ToString())
            Next
            For ii = -32768 To -1
                SetChAndAny_ReturnOneEnd(nEXL, ii, "EXL " & ii.ToString())
            Next

            '----------------------アンド----------------------
            nEXL = New Integer(m_nLCh_Def - 1) {}
            '取り込みON, D.T,トリガレベルを格納
            For Each c As clsDraChCond In cConds.GetValueList
                If ((c.nOnOff = 1) AndAlso (c.nDTrgOnOff = 1)) AndAlso (c.nDTrgTypeNum = 1) Then
                    nEXL(c.nCh - 1) = ToLevelSlot(GetConsecutiveTriggerLevelDra(c, sngPercent))
                End If
            Next

            '実際のデータ設定処理
            For ii = 0 To 32767
                SetChAndAny_ReturnOneEnd(nEXL, ii + 1, "EXL " & ii.ToString() & "U")
            Next
            For ii = -32768 To -1
                SetChAndAny_ReturnOneEnd(nEXL, ii, "EXL " & ii.ToString() & "U")
            Next

            '----------------------オア----------------------
            nEXL = New Integer(m_nLCh_Def - 1) {}
            '取り込みON, D.T,トリガレベルを格納
            For Each c As clsDraChCond In cConds.GetValueList
                If ((c.nOnOff = 1) AndAlso (c.nDTrgOnOff = 1)) AndAlso (c.nDTrgTypeNum = 2) Then
                    nEXL(c.nCh - 1) = ToLevelSlot(GetConsecutiveTriggerLevelDra(c, sngPercent))
                End If
            Next

            '実際のデータ設定処理
            For ii = 0 To 32767
                SetChAndAny_ReturnOneEnd(nEXL, ii + 1, "EXL " & ii.ToString() & "L")
            Next
            For ii = -32768 To -1
                SetChAndAny_ReturnOneEnd(nEXL, ii, "EXL " & ii.ToString() & "L")
            Next
        End If

    End Sub

    Private Function GetConsecutiveTriggerLevelDra(ByVal cCond As clsDraChCond, ByVal sngConsecutiveTriggerLevelCoeff As Single) As Integer
        Dim sngConsecutiveTriggerLevelDisp As Single
        ' Scales the display trigger level by the fraction, then converts it through
        ' clsDraTrgLevelSet using the channel's type, A, B and B.V number. Example: sngDTrgLevel
        ' 200 at 0.5 passes 100 to the conversion.
        Dim cDraTrgLevelSet As New clsDraTrgLevelSet
        '連続トリガパーセント割出し分
        sngConsecutiveTriggerLevelDisp = cCond.sngDTrgLevel * sngConsecutiveTriggerLevelCoeff
        Return cDraTrgLevelSet.GetDraTrgLevelSet(sngConsecutiveTriggerLevelDisp, _
                                                 cCond.nDTrgTypeNum, _
                                                 cCond.sngCoeffA, _
                                                 cCond.sngCoeffB, _
                                                 cCond.nBvNum)
    End Function

    Protected Sub SetChAndRNG(ByVal cChConds As clsDraChCondCollection)
        ' Same coding as SetChAndBV, with a fixed seven range options, 0 to 6.
        Dim nRNG() As Integer = New Integer(m_nLCh_Def - 1) {}
        For Each c As clsDraChCond In cChConds.GetValueList
            nRNG(c.nCh - 1) = c.nRangeNum + 1                           'Ch毎のRNGタイプ格納
        Next
        Dim ii As Integer
        For ii = 0 To 6
            SetChAndAny(nRNG, ii + 1, "RNG " & m_cConstDra.GetRangeParam(ii).ToString())
        Next
    End Sub
    Protected Sub SetChAndRNG_ForSetDra(ByVal cConds As clsDraChCondCollection)
        Dim nRNG() As Integer = New Integer(m_nLCh_Def - 1) {}
        For Each c As clsDraChCond In cConds.GetValueList
            If c.nOnOff = 1 Then
                nRNG(c.nCh - 1) = c.nRangeNum + 1                           'Ch毎のRNGタイプ格納
            End If
        Next
        Dim ii As Integer
        For ii = 0 To 6
            SetChAndAny(nRNG, ii + 1, "RNG " & m_cConstDra.GetRangeParam(ii).ToString())
        Next
    End Sub
    Protected Sub SetChAndRNG_ForSetCal(ByVal cConds As clsDraChCondCollection)
        ' Selects channels by nCalOnOff instead of nOnOff.
        Dim nRNG() As Integer = New Integer(m_nLCh_Def - 1) {}
        For Each c As clsDraChCond In cConds.GetValueList
            If c.nCalOnOff = 1 Then
                nRNG(c.nCh - 1) = c.nRangeNum + 1                           'Ch毎のRNGタイプ格納
            End If
        Next
        Dim ii As Integer
        For ii = 0 To 6
            SetChAndAny(nRNG, ii + 1, "RNG " & m_cConstDra.GetRangeParam(ii).ToString())
        Next
    End Sub

    Protected Sub SetChAndSEN(ByVal cChConds As clsDraChCondCollection)
        ' GetSenParam's code is stored as it is, and the passes run over codes 300 to 1300 only,
        ' so channels left at 0, and codes outside that span, never get a SEN command.
        Dim nSEN() As Integer = New Integer(m_nLCh_Def - 1) {}
        For Each c As clsDraChCond In cChConds.GetValueList
            nSEN(c.nCh - 1) = m_cConstDra.GetSenParam(c.sngSense)      'Ch毎自然数感度タイプを格納
        Next
        Dim ii As Integer
        For ii = 300 To 1300
            SetChAndAny(nSEN, ii, m_cConstDra.GetSenCommand(ii))
        Next
    End Sub
    ''' <summary>
    ''' Overridable; the base version sends SEN only to switched-on channels.
    ''' </summary>
    Protected Overridable Sub SetChAndSEN_ForSetDra(ByVal cConds As clsDraChCondCollection)
        Dim nSEN() As Integer = New Integer(m_nLCh_Def - 1) {}
        For Each c As clsDraChCond In cConds.GetValueList
            If c.nOnOff = 1 Then
                nSEN(c.nCh - 1) = m_cConstDra.GetSenParam(c.sngSense)      'Ch毎自然数感度タイプを格納
            End If
        Next
        Dim ii As Integer
        For ii = 300 To 1300
            SetChAndAny(nSEN, ii, m_cConstDra.GetSenCommand(ii))
        Next
    End Sub

    Protected Sub SetChAndUPP_ForSetDra(ByVal cConds As clsDraChCondCollection)
        Dim nARY() As Integer = New Integer(m_nLCh_Def - 1) {}
        SetChAndAny(cConds.nOnOffArray, 1, String.Empty)        '測定ONに設定
        ' UPP 32767 first goes to every measuring channel, so a channel with upper off keeps that
        ' value. The reply is split but not checked.
        AnyCommand("UPP 32767", cConds.nOnOffArray)                 '測定ONchを判定

        '取り込みON, アッパーONのch,アッパーレベルを格納
        For Each c As clsDraChCond In cConds.GetValueList
            If ((c.nOnOff = 1) AndAlso (c.nUpperOnOff = 1)) Then
                nARY(c.nCh - 1) = ToLevelSlot(c.nUpperLevelDra)
            End If
        Next

        '実際のデータ設定処理
        Dim ii As Integer
        For ii = 0 To 32767
            SetChAndAny(nARY, ii + 1, "UPP " & ii.ToString())
        Next
        For ii = -32768 To -1
            SetChAndAny(nARY, ii, "UPP " & ii.ToString())
        Next
    End Sub

    Protected Sub SetUPP(ByVal cChCond As clsDraChCond)
        ' Selects just this channel with RES and SET, resets it with UPP 32767 and then sends its
        ' level. Replies are not checked and no lock is taken, so the caller must hold the lock
        ' and reselect channels afterwards.
        m_cIF.SendCommand("RES")
        m_cIF.ReadAscii()
        m_cIF.SendCommand("SET " + cChCond.nCh.ToString() + ";" + cChCond.nCh.ToString())
        m_cIF.ReadAscii()

        m_cIF.SendCommand("UPP " + 32767.ToString())
        m_cIF.ReadAscii()

        m_cIF.SendCommand("UPP " + cChCond.nUpperLevelDra.ToString())
        m_cIF.ReadAscii()
    End Sub

    Protected Sub SetChAndLOW_ForSetDra(ByVal cConds As clsDraChCondCollection)
        Dim nARY() As Integer = New Integer(m_nLCh_Def - 1) {}
        SetChAndAny(cConds.nOnOffArray, 1, String.Empty)        '測定ONに設定
        ' Sends LOW -32768 to every measuring channel first, mirroring the UPP 32767 reset above.
        AnyCommand("LOW -32768", cConds.nOnOffArray)                 '測定ONchを判定

        '取り込みON, ロワーONのch,ロワーレベルを格納
        For Each c As clsDraChCond In cConds.GetValueList
            If ((c.nOnOff = 1) AndAlso (c.nLowerOnOff = 1)) Then
                nARY(c.nCh - 1) = ToLevelSlot(c.nLowerLevelDra)
            End If
        Next

        '実際のデータ設定処理
        Dim ii As Integer
        For ii = 0 To 32767
            SetChAndAny(nARY, ii + 1, "LOW " & ii.ToString())
        Next
        For ii = -32768 To -1
            SetChAndAny(nARY, ii, "LOW " & ii.ToString())
        Next
    End Sub

    Protected Sub SetLOW(ByVal cChCond As clsDraChCond)
        ' Single-channel counterpart of SetChAndLOW_ForSetDra, with the same reset-then-set order
        ' and the same caller duties as SetUPP.
        m_cIF.SendCommand("RES")
        m_cIF.ReadAscii()
        m_cIF.SendCommand("SET " + cChCond.nCh.ToString() + ";" + cChCond.nCh.ToString())
        m_cIF.ReadAscii()

        m_cIF.SendCommand("LOW " + (-32768).ToString())
        m_cIF.ReadAscii()

        m_cIF.SendCommand("LOW " + cChCond.nLowerLevelDra.ToString())
        m_cIF.ReadAscii()
    End Sub

    Protected Sub SetChAndCAL(ByVal cChConds As clsDraChCondCollection)
        ' Positive and zero CAL values are stored plus one and negative ones as they are, so 0
        ' marks a channel without a value. Example: nCalDra 0 becomes 1 and is sent at ii 0; -300
        ' stays -300 and is sent at ii -300. Values beyond ±10000 are never sent.
        Dim nCAL() As Integer = New Integer(m_nLCh_Def - 1) {}
        'プラス方向キャル
        For Each c As clsDraChCond In cChConds.GetValueList
            If c.nCalDra >= 0 Then
                nCAL(c.nCh - 1) = c.nCalDra + 1       'Ch毎のCALタイプ格納
            End If
        Next
        Dim ii As Integer
        For ii = 0 To 10000
            SetChAndAny(nCAL, ii + 1, "CAL " & ii.ToString())
        Next

        'マイナス方向キャル
        nCAL = New Integer(m_nLCh_Def - 1) {}     'リセット
        For Each c As clsDraChCond In cChConds.GetValueList
            If c.nCalDra < 0 Then
                nCAL(c.nCh - 1) = c.nCalDra       'Ch毎のCALタイプ格納
            End If
        Next
        For ii = -10000 To -1
            SetChAndAny(nCAL, ii, "CAL " & ii.ToString())
        Next
    End Sub
    Protected Sub SetChAndCAL_Positive(ByVal cChConds As clsDraChCondCollection)
        ' Values are stored without the plus-one offset and the pass starts at 1, so nCalDra 0 is
        ' never sent here. Only channels with nCalOnOff 1 and nCalDra of 0 or more take part.
        Dim nCAL() As Integer = New Integer(m_nLCh_Def - 1) {}
        'プラス方向キャル
        For Each c As clsDraChCond In cChConds.GetValueList
            If (c.nCalOnOff = 1) AndAlso ((c.nCalDra >= 0)) Then
                nCAL(c.nCh - 1) = c.nCalDra
            End If
        Next
        Dim ii As Integer
        For ii = 1 To 10000
            SetChAndAny(nCAL, ii, "CAL " & ii.ToString())
        Next
    End Sub
    Protected Sub SetChAndCAL_Negative(ByVal cChConds As clsDraChCondCollection)
        Dim nCAL() As Integer = New Integer(m_nLCh_Def - 1) {}
        'マイナス方向キャル
        For Each c As clsDraChCond In cChConds.GetValueList
            If (c.nCalOnOff = 1) AndAlso ((c.nCalDra >= 0)) Then
                ' Takes the same non-negative nCalDra as the positive case and sends its negation.
                ' Example: 250 becomes -250 and is sent as CAL -250; 0 is never sent.
                nCAL(c.nCh - 1) = 0 - c.nCalDra       'Ch毎のCALタイプ格納
            End If
        Next
        Dim ii As Integer
        For ii = -10000 To -1
            SetChAndAny(nCAL, ii, "CAL " & ii.ToString())
        Next
    End Sub
    Protected Sub SetChAndCAL_Zero(ByVal cChConds As clsDraChCondCollection)
        ' Channels flagged 1 in nCalOnOffArray get CAL 0.
        SetChAndAny(cChConds.nCalOnOffArray, 1, "CAL 0")           'ゼロ定数
    End Sub
    Protected Sub SetChAndCAL_Off(ByVal cChConds As clsDraChCondCollection)
        SetChAndAny(cChConds.nOnOffArray, 1, "MON")                '計測スタンバイ(測定OFF)
    End Sub

    ''' <summary>
    ''' Central channel-addressed send. Channels whose value equals nJudge are grouped into runs of
    ''' neighbours. The first run triggers one RES, each run is selected with SET first;last and
    ''' every channel in it must answer END, and then sCommand is sent once to all selected channels
    ''' and checked the same way. Example with four channels {1,1,0,1} and nJudge 1: RES, SET 1;2,
    ''' SET 4;4, then the command, with its reply split over channels 1, 2 and 4.
    ''' </summary>
    Protected Sub SetChAndAny(ByVal nOnOff() As Integer, ByVal nJudge As Integer, ByVal sCommand As String)
        Dim nON As Integer = -1           'ONの最初のインデックス
        Dim nOFF As Integer                 'OFFのインデックス(chで言うon-1)
        Dim nF_Ch As Integer = m_nFCh_Def - 1
        Dim nL_Ch As Integer = m_nLCh_Def - 1
        Dim ii As Integer
        Dim n_RES As Integer = 0              'RESを１度実行したかの判定用
        ' Marks the selected channels, so the command's reply fields map back to them through the
        ' AnyCommand overload that takes a flag array.
        Dim nSET(nL_Ch) As Integer            'SETを実行するchならば1(0初期化)

        Try
            'nOnOff(ch数まで)について走査  i:0オリジン
            For ii = nF_Ch To nL_Ch

                'SETにする必要がある場合
                If nOnOff(ii) = nJudge Then
                    'SETにする必要がある場合で、nON = -1 の時
                    If nON = -1 Then
                        nON = ii       'ONのインデックスを格納
                    End If

                    'SETする必要が無い場合
                ElseIf nON <> -1 Then     'ONのインデックスを設定した後
                    'OFF(SET不要ch)となったとき
                    nOFF = ii - 1      '押しのけられたインデックスを格納

                    ' RES is sent once, before the first SET, not before each run.
                    If n_RES = 0 Then
                        m_cIF.SendCommand("RES")
                        m_cIF.ReadAscii()
                        n_RES = 1
                    End If

                    'SET実行
                    AnyCommand("SET " & (nON + 1).ToString() & ";" & (nOFF + 1).ToString(), nON + 1, nOFF + 1)
                    SetRet_End(nON + 1, nOFF + 1)     'END判定
                    For jj As Integer = nON To nOFF                  'nSET()に設定
                        nSET(jj) = 1
                    Next
                    nON = -1                'リセット
                End If
            Next
            ' After a completed For loop, ii is one past nL_Ch, so ii - 1 closes a run that
            ' reaches the last channel.
            If nON <> -1 Then
                nOFF = ii - 1                        '最後のON群をOFFとする
                If n_RES = 0 Then
                    m_cIF.SendCommand("RES")
                    m_cIF.ReadAscii()
                    n_RES = 1
                End If
                AnyCommand("SET " & (nON + 1).ToString() & ";" & (nOFF + 1).ToString(), nON + 1, nOFF + 1)
                SetRet_End(nON + 1, nOFF + 1)
                For jj As Integer = nON To nOFF                  'nSET()に設定
                    nSET(jj) = 1
                Next
            End If
            'コマンド実行
            If n_RES = 1 Then
                ' When no channel matches, nothing at all is sent, not even RES, so the instrument
                ' keeps its earlier selection. With an empty sCommand, the call stops after the
                ' selection.
                If sCommand <> String.Empty Then
                    AnyCommand(sCommand, nSET)
                    SetRet_End()
                End If
            End If
        Catch
            Throw
        End Try
    End Sub

    '                       コマンドを１行づつ送信  
    Protected Sub SetChAndAny_ReturnOneEnd(ByVal nOnOff() As Integer, ByVal nJudge As Integer, ByVal sCommand As String)
        ' Same grouping and single RES as SetChAndAny, but each SET and the final command get one
        ' reply read and discarded, with no split and no END check.
        Dim nON As Integer = -1
        Dim nOFF As Integer
        Dim nF_Ch As Integer = m_nFCh_Def - 1
        Dim nL_Ch As Integer = m_nLCh_Def - 1
        Dim ii As Integer
        Dim n_RES As Integer = 0

        Try
            For ii = nF_Ch To nL_Ch
                If nOnOff(ii) = nJudge Then
                    If nON = -1 Then
                        nON = ii
                    End If
                ElseIf nON <> -1 Then
                    nOFF = ii - 1
                    If n_RES = 0 Then
                        m_cIF.SendCommand("RES")
                        m_cIF.ReadAscii()
                        n_RES = 1
                    End If
                    m_cIF.SendCommand("SET " & (nON + 1).ToString() & ";" & (nOFF + 1).ToString())
                    m_cIF.ReadAscii()
                    nON = -1
                End If
            Next
            If nON <> -1 Then
                nOFF = ii - 1
                If n_RES = 0 Then
                    m_cIF.SendCommand("RES")
                    m_cIF.ReadAscii()
                    n_RES = 1
                End If

                m_cIF.SendCommand("SET " & (nON + 1).ToString() & ";" & (nOFF + 1).ToString())
                m_cIF.ReadAscii()

            End If
            If n_RES = 1 Then
                If sCommand <> String.Empty Then
                    m_cIF.SendCommand(sCommand)
                    m_cIF.ReadAscii()
                End If
            End If
        Catch
            Throw
        End Try
    End Sub

    '--Binary
    Public Sub GetBDT(ByVal nStartAddress As Integer, _
                      ByVal nLength As Integer)
        Try
            m_cThreadLock.Lock()
            ' Sets the read window with MRY length;start, then BDT reads the binary reply into
            ' m_cIF.bytResponse. Unlike GetData and QDTCommand_WithEvent, this method does not
            ' size that buffer; the caller sets it through bytResponse.
            m_cIF.SendCommand("MRY " & nLength.ToString() & ";" & nStartAddress.ToString())
            m_cIF.ReadAscii()
            'キャプチャ毎レスポンス配列(Ascii前提  
            m_cIF.SendCommand("BDT " & nLength.ToString())
            m_cIF.ReadBinary()
        Catch
            Throw
        Finally
            m_cThreadLock.UnLock()
        End Try
    End Sub
    '-------------------------------------------------------------------------------
    '　データ取り込み(MRYの記録点数指定で取り込み)   1chのデータを送ってcommonに持たせて返す
    '-------------------------------------------------------------------------------
    Public Sub GetData(ByVal cDraCond As clsDraCond)
        Dim cCommonCond As clsDraCommonCond = cDraCond.cCommonCond
        Dim cChConds As clsDraChCondCollection = cDraCond.cDraChConds
        Dim shortDataArray() As Short
        Dim blnCanceled As Boolean = False        'データ取得のキャンセル 2010/03/26


        ' Refreshes nOnOffArray before it decides which channels are read.
        cChConds.SetOnOffArray()
        ' The buffers are sized for nMeasMemory points, two bytes each. shortDataArray is reused
        ' for every channel, so an evtGetDataEnd handler must copy any data it keeps.
        m_cIF.bytResponse = New Byte(cCommonCond.nMeasMemory * 2 - 1) {}    '1ch分最大記録点数バッファ作成
        shortDataArray = New Short(cCommonCond.nMeasMemory - 1) {}         ' 変換用配列
        Try
            '1chずつ選択取り込み　取り込み数nCh分SET,BDT出さないとダメなアンプがある 
            m_cThreadLock.Lock()
            ' Covers channels 1..nNumOfCh, and for each switched-on one sends RES, SET ii;ii, MRY
            ' points;0 and then BDT. A handler can set blnCanceled to True to stop after the
            ' current channel.
            For ii As Integer = 1 To cDraCond.cInfoCond.nNumOfCh          '検出ch数すべてサーチ
                If cChConds.nOnOffArray(ii - 1) = 1 Then                  '取り込みONなら
                    'ch選択
                    m_cIF.SendCommand("RES")
                    m_cIF.ReadAscii()
                    m_cIF.SendCommand("SET " & ii.ToString() & ";" & ii.ToString())
                    m_cIF.ReadAscii()
                    m_cIF.SendCommand("MRY " & cCommonCond.nMeasMemory.ToString() & ";" & "0")
                    m_cIF.ReadAscii()
                    'キャプチャ毎レスポンス配列(Ascii前提  
                    m_cIF.SendCommand("BDT " & cCommonCond.nMeasMemory.ToString())
                    m_cIF.ReadBinary()

                    'データ変換して返す
                    SetPhysicData(cChConds(ii), m_cIF.bytResponse, shortDataArray)
                    RaiseEvent evtGetDataEnd(Me, ii, shortDataArray, blnCanceled)  '2010/03/26
                End If
                If blnCanceled Then Exit For                                  '2010/03/26
            Next
            ' Afterwards the measuring channels are reselected and CLK, MRY and MRY - are re-sent
            ' from the conditions, replacing the MRY points;0 window used for the reads. This also
            ' runs after a cancel.
            SetChAndAny(cChConds.nOnOffArray, 1, String.Empty)        '0設定
            AnyCommand(m_cConstDra.GetClkCommand(cCommonCond.sngSampleClockMilliSec), cChConds.nOnOffArray)       'CLK
            SetRet_End()
            AnyCommand("MRY " & cCommonCond.nMemory.ToString(), cChConds.nOnOffArray)                         'MRY+
            SetRet_End()
            AnyCommand("MRY -" & cCommonCond.nPreMemory.ToString(), cChConds.nOnOffArray)                     'MRY-
            SetRet_End()

        Catch
            Throw
        Finally
            m_cThreadLock.UnLock()
        End Try
    End Sub

    '******************* データ変換して返す
    Private Sub SetPhysicData(ByVal c As clsDraChCond, ByRef bytS() As Byte, ByRef shortD() As Short)
        Dim bytTemp(1) As Byte

        ' Each pair is big-endian: the two bytes are swapped into bytTemp, and BitConverter then
        ' reads them in the machine's byte order, which on a little-endian machine yields the
        ' big-endian value. Example: bytes 01 02 give bytTemp 02 01 and the value 258. bytS must
        ' hold at least twice shortD.Length bytes.
        For ii As Integer = 0 To shortD.Length - 1
            bytTemp(0) = bytS(ii * 2 + 1)
            bytTemp(1) = bytS(ii * 2)
            shortD(ii) = BitConverter.ToInt16(bytTemp, 0)
        Next

    End Sub

    Protected Sub ByteSwap(ByRef bytS() As Byte, ByRef bytD() As Byte)       'ｿｰｽとデスチのバイト数は等しいこと前提

        ' Walks bytD in steps of two; bytD needs an even length and bytS at least as many bytes,
        ' or the ii + 1 index runs past the end.
        For ii As Integer = 0 To bytD.Length - 1 Step 2
            bytD(ii) = bytS(ii + 1)
            bytD(ii + 1) = bytS(ii)
        Next
    End Sub
    Protected Sub SwapByteArray(ByRef byt() As Byte)
        Dim bytTemp As Byte

        ' Swaps each byte pair in place; for example {A,B,C,D} becomes {B,A,D,C}. An odd length
        ' makes byt(ii + 1) throw on the last byte.
        For ii As Integer = 0 To byt.Length - 1 Step 2
            bytTemp = byt(ii + 1)
            byt(ii + 1) = byt(ii)
            byt(ii) = bytTemp
        Next
    End Sub


    Public Overridable Sub MDTCommand_WithEvent(ByVal cDraCond As clsDraCond)
        Dim shortARM() As Short
        Dim shortMDT() As Short

        'Mutex
        Try
            ' Same Lock_Once pattern as EOCCommand_WithEvent: when the lock is not obtained,
            ' nothing is sent. ARM is read before MDT, and both replies must parse as Short, one
            ' value per field, before the event passes both arrays.
            If m_cThreadLock.Lock_Once = True Then
                m_cIF.SendCommand("ARM")
                m_cIF.ReadAscii()
                'レスポンス配列
                shortARM = Array.ConvertAll(Of String, Short)(m_cIF.sResponseArray(0).Split(","c), AddressOf Short.Parse)

                m_cIF.SendCommand("MDT")
                m_cIF.ReadAscii()
                'レスポンス配列(Ascii前提 終端が#から始まらなければOK)
                shortMDT = Array.ConvertAll(Of String, Short)(m_cIF.sResponseArray(0).Split(","c), AddressOf Short.Parse)

                RaiseEvent evtRetInt16_MDT(Me, shortMDT, shortARM)
                m_cThreadLock.UnLock()
            End If
        Catch
            m_cThreadLock.UnLock()
            Throw
        End Try
    End Sub

    Private Sub CheckAlarmCancel(ByVal cDraCond As clsDraCond, ByRef shortMDT() As Short, ByRef shortARM() As Short)
        ' shortMDT and shortARM are indexed by position in cDraValidChConds, not by channel
        ' number, so they must hold one entry per valid channel in that order.
        Dim nCnt As Integer = 0
        Dim nChCnt As Integer = 0

        For Each c As clsDraChCond In cDraCond.cDraValidChConds.GetValueList                        'AR時は取り込みONか
            ' With upper on, ARM 2 or 3 and MDT at or below the upper level, SetUPP re-sends the
            ' upper level. The lower check mirrors this with ARM 1 or 3 and MDT at or above the
            ' lower level.
            If ((c.nUpperOnOff = 1) AndAlso (((shortARM(nChCnt) = 2) Or (shortARM(nChCnt) = 3)) AndAlso (shortMDT(nChCnt) <= c.nUpperLevelDra))) Then
                SetUPP(c)
                nCnt += 1

            End If
            If ((c.nLowerOnOff = 1) AndAlso (((shortARM(nChCnt) = 1) Or (shortARM(nChCnt) = 3)) AndAlso (shortMDT(nChCnt) >= c.nLowerLevelDra))) Then
                SetLOW(c)
                nCnt += 1
            End If
            nChCnt += 1
        Next
        ' SetUPP and SetLOW leave a single channel selected, so the measuring channels are
        ' reselected whenever either ran.
        If nCnt > 0 Then                         'UPP,LOWにてアラームキャンセルしていたら
            cDraCond.cDraChConds.SetOnOffArray()      'UPP、LOW設定後の取り込みONCH再設定
            SetChAndAny(cDraCond.cDraChConds.nOnOffArray, 1, String.Empty)        '測定ONに設定
        End If

    End Sub

    ''' <summary>
    ''' PreFDT, PostFDT and the FDT_ members below do nothing in this class unless a subclass
    ''' overrides them.
    ''' </summary>
    Public Overridable Sub PreFDT(ByVal cDraCond As clsDraCond, ByVal sPath As String, ByVal sExtn As String, ByVal sTempExtn As String)
        '1698の場合　FDT_DataStart前に呼ばれる
    End Sub
    Public Overridable Sub PostFDT()
        '1698の場合　FDT_DataEnd後に呼ばれる
    End Sub
    ''' <summary>
    ''' Empty text means no start error in the base class.
    ''' </summary>
    Public Overridable ReadOnly Property sError_FDT_DataStart() As String
        Get
            Return String.Empty
        End Get
    End Property
    '1698用　GPIBコマンドFDT無し
    Public Overridable Sub FDT_DataStart_HighSpeed()
    End Sub
    Public Overridable Sub FDT_DataStart()

    End Sub

    Public Overridable Sub FDT_DataStop()

    End Sub
    Public Overridable Sub CheckIF()

    End Sub
    Public Overridable Sub FDT_GetData()

    End Sub
    Public Overridable Sub FDT_MoniReset()

    End Sub
    ''' <summary>
    ''' The FDT_GetMoni functions have empty bodies, so here they return Integer's default, 0.
    ''' </summary>
    Public Overridable Function FDT_GetMoni(ByVal cChConds As clsDraChCondCollection, _
                                            ByRef iDataNo As Short, _
                                            ByRef iData() As Short) As Integer
    End Function
    'BinaryFile簡易判独自追加　2010/06/24
    '1698は1698自身のコマンドでないと取得できない/79は任意のコマンド可能 MDT?をQDTに変更　2010/06/24
    Public Overridable Function FDT_GetMoni(ByRef bytDirectDAT() As Byte) As Integer
    End Function
    'FD-08WB用   1698自身のコマンドでQDT取得
    Public Overridable Function FDT_GetMoni(ByRef nNumOfScan As Integer, ByRef bytDirectDAT() As Byte) As Integer
    End Function

    'FD-08WB QDT イベント発行 comの場合QDT_WithEvent（ByVal nBytes As Integer）ないとだめ
    Public Overridable Sub QDTCommand_WithEvent(ByVal nRecvByteSize As Integer)
        'Mutex
        Try
            ' Same Lock_Once pattern as EOCCommand_WithEvent. The reply buffer is resized to
            ' nRecvByteSize before ReadBinary and each byte pair is then swapped in place, so
            ' nRecvByteSize must be even. The handler receives the interface's own buffer, which
            ' the next call replaces through ReDim.
            If m_cThreadLock.Lock_Once = True Then
                ReDim m_cIF.bytResponse(nRecvByteSize - 1)
                m_cIF.SendCommand("QDT")
                m_cIF.ReadBinary()
                SwapByteArray(m_cIF.bytResponse)
                RaiseEvent evtRetByte_QDT(Me, m_cIF.bytResponse)
                m_cThreadLock.UnLock()
            End If
        Catch
            m_cThreadLock.UnLock()
            Throw
        End Try
    End Sub
    'SocketのIPアドレスやポートを再設定する
    Public Overridable Sub Z_IPPORT_SET_Command(ByVal sIP As String, ByVal nPort As Integer)
    End Sub

End Class
