' Reads and writes the DRA unit and graph window settings held by a clsSetCond object as an XML
' condition file, using element helpers inherited from CTMLXmlDoc. LoadXml clears the unit and
' graph collections and reads the top-level counts. It then builds one clsDraCond per unit
' (interface, info, common and per-channel settings) and one clsGraphTYCond per graph window,
' passing each group of fields to a LoadXml_* helper. SaveXml builds a new document in the same
' layout through the matching SaveXml_* helpers and reaches SaveXmlDocument only if every part was
' built without an exception. Both directions name elements by 1-based position, such as
' "DraNo2_ChNo3" with id "Ch_Condition", so the numbering SaveXml writes must be the numbering
' LoadXml reads back. m_XmlDocument is shared by all helpers and is set to Nothing at the end of
' every load and save.
Option Strict On

Imports System.Xml
Imports System.Windows.Forms
Imports PrineVio
Public Class clsSetCond_XmlDocument
    Inherits CTMLXmlDoc

    ''' <summary>
    ''' The settings object whose collections LoadXml overwrites and SaveXml reads. The constructor
    ''' stores the reference itself, so loaded values go straight into the caller's object.
    ''' </summary>
    Private m_cSetCond As clsSetCond
    ''' <summary>
    ''' Conversion table for the text values of channel settings, created once per instance. LoadXml
    ''' selects it for units whose info type is "DRA-162B" and passes it to LoadXml_DraChCond.
    ''' </summary>
    Private m_cConstDra162B As New MyDraLibrary.clsConstDra162B
    ''' <summary>
    ''' Conversion table that LoadXml selects for units whose info type is "DRA-101C".
    ''' </summary>
    Private m_cConstDra101 As New MyDraLibrary.clsConstDra101

    ''' <summary>
    ''' Stores the settings object and sets the base-class values used when a document is built: the
    ''' root element name, the id value and the namespace that the SaveXml_* helpers pass to
    ''' CreateElement for each group element.
    ''' </summary>
    Public Sub New(ByVal c As clsSetCond)
        m_cSetCond = c
        ' A document is created here, but LoadXml and SaveXml both set this field to Nothing when
        ' they finish, so the instance does not keep a document between calls.
        m_XmlDocument = New XmlDocument
        m_sRootText = "ConditionFile"
        m_sId = "00100"
        m_xmlns = "http://www.instruments.example/xmlns/soft/SetCondFile.html"
    End Sub

    '********************************************************************************
    '   Function : LoadXml
    '   Purpose  : Read設定
    '   Inputs   : 
    '   Outputs  : 
    '       Integer : 0:正常終了, -1:エラー終了
    '   Date     : 2011.07.29
    '********************************************************************************
    Friend Function LoadXml() As Integer
        Dim nRet As Integer = 0
        Dim sText As String
        Dim nNum As Integer
        Dim nNumOfGraphTY As Integer
        Dim cDraCond As MyDraLibrary.clsDraCond
        Dim i As Integer
        Dim j As Integer
        Dim cGraphTYCond As clsGraphTYCond
        Dim cIfConst As New MyIfCtrl.clsIfConst
        Dim cConstDra As MyDraLibrary.clsConstDra = Nothing

        ' The path is taken from the settings object at call time, so changing sXmlFileName before
        ' a call changes which file is read.
        SetDocumentPath(m_cSetCond.sXmlFileName)

        ' When the file cannot be loaded, m_cSetCond has not been touched yet. The collections are
        ' only cleared inside the Try below, so a missing or unreadable file leaves the previous
        ' settings in place and the result is -1.
        If Not LoadXmlDocument() Then
            m_XmlDocument = Nothing
            LoadXml = -1        ' error
            Exit Function
        End If

        ' Any exception a helper does not catch lands in the Catch and makes the result -1.
        ' Examples are Integer.Parse on a malformed NumOfDRA or NumOfGraphTY, or a failure in a
        ' collection call. Units and graph windows added before that point stay in the
        ' collections.
        Try
            With m_cSetCond
                ' Cleared first, so that after a successful load the collection holds only the
                ' units read from this file, under keys 1..nNum.
                .cDraConds.Clear()

                ' A missing or empty NumOfDRA leaves nNum at 0. The array below is then empty and
                ' both unit loops are skipped, so the load succeeds with no units.
                sText = GetElementInnerText(m_sRootText, "NumOfDRA")
                If Not String.IsNullOrEmpty(sText) Then
                    nNum = Integer.Parse(sText)
                End If
                ' VB array bounds are upper indices. nNum = 3 gives slots 0..2, filled at i - 1
                ' for i = 1..3. nNum = 0 gives an upper bound of -1, which is an empty array.
                Dim cDraInfoCond(nNum - 1) As MyDraLibrary.clsDraInfoCond
                ' This first pass reads only each unit's Info_Condition, into a throwaway object.
                ' The clsDraCond constructor below needs the type and channel count before the
                ' unit can exist.
                For i = 1 To nNum
                    ' Starts from an empty type and zero channels, so a unit whose Type or NumOfCh
                    ' is missing or fails to parse is constructed with those values.
                    cDraInfoCond(i - 1) = New MyDraLibrary.clsDraInfoCond(String.Empty, 0)
                    LoadXml_DraInfo("DraNo" & i.ToString, "Info_Condition", cDraInfoCond(i - 1))
                Next i

                For i = 1 To nNum
                    ' The loop index i is passed to the constructor and is also used as the unit's
                    ' key in cDraConds below, so a unit's number, its key and the "DraNo" prefix
                    ' of its elements all agree.
                    cDraCond = New MyDraLibrary.clsDraCond(cDraInfoCond(i - 1).sType, i, cDraInfoCond(i - 1).nNumOfCh)

                    '---------------------------------------------------------
                    '   i/f type
                    '---------------------------------------------------------
                    sText = GetElementInnerText(m_sRootText, "DraNo" & i.ToString & "_IF_Type")
                    ' Without an IF_Type element, nIfType keeps the value the constructor gave it.
                    ' The Select below then decides from that value which interface object, if
                    ' any, is built.
                    If Not String.IsNullOrEmpty(sText) Then
                        cDraCond.nIfType = cIfConst.GetIfTypeNumber(sText)
                    End If

                    '---------------------------------------------------------
                    '   i/f condition
                    '---------------------------------------------------------
                    cDraCond.cIfCond = Nothing
                    ' Only type numbers 1 and 5 get an interface condition object. For any other
                    ' value cIfCond stays Nothing after the reset above. SaveXml casts cIfCond
                    ' using the same two numbers, so the two Select blocks must be changed
                    ' together.
                    Select Case cDraCond.nIfType
                        Case 1
                            ' The object kept on the unit is created first. The file values are
                            ' read into a separate instance, and CopyProperties moves them across.
                            ' A field that fails inside LoadXml_GPIB_NI is caught there, so the
                            ' copy still runs with whatever was read before the failure.
                            cDraCond.cIfCond = New MyIfCtrl.clsGpibNiCond
                            Dim cIfCond As New MyIfCtrl.clsGpibNiCond
                            LoadXml_GPIB_NI("DraNo" & i.ToString & "_IF_Condition", "GPIB_NI", cIfCond)
                            CType(cDraCond.cIfCond, MyIfCtrl.clsGpibNiCond).CopyProperties(cIfCond)
                        Case 5
                            ' Same pattern as the GPIB case: read into a local clsSocketCond, then
                            ' copy onto the object held by the unit.
                            cDraCond.cIfCond = New MyIfCtrl.clsSocketCond
                            Dim cIfCond As New MyIfCtrl.clsSocketCond
                            LoadXml_SOCKET("DraNo" & i.ToString & "_IF_Condition", "SOCKET", cIfCond)
                            CType(cDraCond.cIfCond, MyIfCtrl.clsSocketCond).CopyProperties(cIfCond)
                    End Select

                    '---------------------------------------------------------
                    '   draにより異なるモジュールの設定 / common / info
                    '---------------------------------------------------------
                    LoadXml_DraInfo("DraNo" & i.ToString, "Info_Condition", cDraCond.cInfoCond)
                    ' Info_Condition was read a second time on the line above, now into the unit's
                    ' own cInfoCond, because the first pass only filled the throwaway array.
                    ' Common_Condition is read from the same "DraNoN" prefix with its own id.
                    LoadXml_DraCommon("DraNo" & i.ToString, "Common_Condition", cDraCond.cCommonCond)
                    ' The type string selects the conversion table for the channel values. The
                    ' comparison is exact and case-sensitive, so only the two literal strings
                    ' select a table.
                    Select Case cDraCond.cInfoCond.sType
                        Case "DRA-162B"
                            cConstDra = m_cConstDra162B
                        Case "DRA-101C"
                            cConstDra = m_cConstDra101
                    End Select

                    '---------------------------------------------------------
                    '   ch
                    '---------------------------------------------------------
                    For j = 1 To cDraCond.cInfoCond.nNumOfCh
                        ' Channels are numbered from 1 and fetched with ItemByKey(j). For unit 2,
                        ' channel 3 this reads the element "DraNo2_ChNo3" whose id attribute is
                        ' "Ch_Condition". The bound is the NumOfCh just read into cInfoCond, the
                        ' same count the unit was constructed with in the first pass.
                        LoadXml_DraChCond("DraNo" & i.ToString & "_ChNo" & j.ToString, "Ch_Condition", cDraCond.cDraChConds.ItemByKey(j), cConstDra)
                    Next

                    ' This and SetValidChConds run only after every channel of the unit has been
                    ' read, so they work from the loaded channel values rather than constructor
                    ' defaults.
                    cDraCond.cDraChConds.SetOnOffArrayAll()

                    ' The unit is added to the collection under key i only after its
                    ' channel-derived state has been set.
                    cDraCond.SetValidChConds()
                    .cDraConds.Add(i, cDraCond)
                Next i
                ' Called once, after every unit is in the collection, because it works on
                ' cDraConds as a whole rather than on a single unit.
                .cDraConds.SetDTrgLevelDra_CalDra_CoeffAForBv()

                '---------------------------------------------------------
                '   GraphTY.Ini --- Begin
                '---------------------------------------------------------
                .cGraphTYConds.Clear()
                ' Same convention as NumOfDRA: an absent or empty count means zero graph windows,
                ' and the loop below does nothing.
                sText = GetElementInnerText(m_sRootText, "NumOfGraphTY")
                If Not String.IsNullOrEmpty(sText) Then
                    nNumOfGraphTY = Integer.Parse(sText)
                End If
                ' Each graph window is numbered 1..nNumOfGraphTY in its element names, for example
                ' "GTYNo1_XAxisGraph". SaveXml renumbers windows by position in the same way, so
                ' the keys added here run without gaps.
                For i = 1 To nNumOfGraphTY
                    cGraphTYCond = New clsGraphTYCond

                    '---------------------------------------------------------
                    '   form size
                    '   この項目については、それほど重要ではないので無ければ読み込まない
                    '---------------------------------------------------------
                    sText = GetElementInnerText(m_sRootText, "GTYNo" & i.ToString & "_FormSize")
                    ' When the element is absent, the form size of the freshly constructed
                    ' clsGraphTYCond is kept.
                    If Not String.IsNullOrEmpty(sText) Then
                        cGraphTYCond.cFormSize.SetPropertyFromString(sText)
                    End If
                    '---------------------------------------------------------
                    '   x axis
                    '   graph
                    '---------------------------------------------------------
                    LoadXml_AxisCond("GTYNo" & i.ToString & "_XAxisGraph", "Axis_Condition", cGraphTYCond.cXAxisCond)
                    '---------------------------------------------------------
                    '   x axis
                    '   moni
                    '---------------------------------------------------------
                    LoadXml_AxisCond("GTYNo" & i.ToString & "_XAxisMoni", "Axis_Condition", cGraphTYCond.cXAxisMoniCond)

                    '---------------------------------------------------------
                    '   y axis
                    '---------------------------------------------------------
                    For j = 1 To cGraphTYCond.nNumOfGraphMax
                        ' Y axes use 1-based indices into cYAxisConds, one per slot up to
                        ' nNumOfGraphMax, whether or not the slot is switched on. Element names
                        ' run "GTYNoN_YAxisNo1", "GTYNoN_YAxisNo2" and so on.
                        LoadXml_AxisCond("GTYNo" & i.ToString & "_YAxisNo" & j.ToString, "Axis_Condition", cGraphTYCond.cYAxisConds(j))
                    Next j
                    ' Runs after every Y axis slot has been read, so it sees all the loaded axis
                    ' settings.
                    cGraphTYCond.SetYAxisValidConds()

                    .cGraphTYConds.Add(i, cGraphTYCond)
                    ' Clearing the local variable does not affect the object just added; the
                    ' collection holds its own reference.
                    cGraphTYCond = Nothing
                Next i
                '---------------------------------------------------------
                '   GraphTY.Ini --- End
                '---------------------------------------------------------

            End With

        Catch
            ' The Catch has no exception variable and reports nothing, so callers only see -1.
            nRet = -1
        End Try

        cConstDra = Nothing
        cIfConst = Nothing

        ' The document is released on both the success path and the failure path, because this
        ' runs after the Try block.
        m_XmlDocument = Nothing
        ' Returns 0 when nothing outside the helpers threw, otherwise -1. The helpers' results are
        ' not checked, so a field that fails inside a helper does not change this value.
        LoadXml = nRet
    End Function

    '********************************************************************************
    '   Function : LoadXml_SOCKET
    '   Purpose  : Read設定
    '   Inputs   : 
    '   Outputs  : 
    '       Integer : 0:正常終了, -1:エラー終了
    '   Date     : 2011.07.29
    '********************************************************************************
    Private Function LoadXml_SOCKET(ByVal sParent As String, _
                                    ByVal sId As String, _
                                    ByVal cCond As MyIfCtrl.clsSocketCond) As Integer
        ' Reads the socket settings from the element named sParent with id attribute sId into
        ' cCond. A field is assigned only when its text is usable, so a missing child keeps the
        ' value cCond already had.
        Dim nRet As Integer = 0
        Dim sText As String
        Dim cConst As New MyIfCtrl.clsSocketConst
        Try
            With cCond
                '---------------------------------------------------------
                '   socket common / interface 
                '---------------------------------------------------------
                sText = GetAttributeElementInnerText(sParent, sId, "IP_Address")
                ' An empty or missing IP_Address keeps the previous host address instead of
                ' clearing it.
                If Not String.IsNullOrEmpty(sText) Then
                    .sHostIP = sText
                End If

                sText = GetAttributeElementInnerText(sParent, sId, "Port_Number")
                ' The numeric fields are checked with IsInt32 instead of an emptiness check. Text
                ' that IsInt32 rejects is skipped and never reaches Integer.Parse, so it cannot
                ' end the method through the Catch.
                If IsInt32(sText) Then
                    .nPortNumber = Integer.Parse(sText)
                End If

                sText = GetAttributeElementInnerText(sParent, sId, "Delimiter")
                If Not String.IsNullOrEmpty(sText) Then
                    ' The delimiter is stored as the number clsSocketConst maps the text to.
                    ' SaveXml_SOCKET writes it back as text through GetDelimString.
                    .nDelim = cConst.GetDelimNumber(sText)
                End If

                sText = GetAttributeElementInnerText(sParent, sId, "Timeout_Sec")
                If IsInt32(sText) Then
                    .nTimeOutSec = Integer.Parse(sText)
                End If

            End With

        Catch
            ' An exception stops the remaining fields from being read; fields already assigned
            ' stay on cCond. LoadXml does not check this result.
            nRet = -1
        End Try

        cConst = Nothing

        LoadXml_SOCKET = nRet
    End Function

    '********************************************************************************
    '   Function : LoadXml_GPIB_NI
    '   Purpose  : Read設定
    '   Inputs   : 
    '   Outputs  : 
    '       Integer : 0:正常終了, -1:エラー終了
    '   Date     : 2011.07.29
    '********************************************************************************
    Private Function LoadXml_GPIB_NI(ByVal sParent As String, _
                                    ByVal sId As String, _
                                    ByVal cCond As MyIfCtrl.clsGpibNiCond) As Integer
        ' Reads the GPIB settings of one unit into cCond. Address and delimiter follow the same
        ' keep-if-missing rule as the socket reader; the timeout does not.
        Dim nRet As Integer = 0
        Dim sText As String
        Dim cConst As New MyIfCtrl.clsGpibNiConst
        Try
            With cCond
                '---------------------------------------------------------
                '   gpib / ni common / interface 
                '---------------------------------------------------------
                sText = GetAttributeElementInnerText(sParent, sId, "Address")
                ' Address is parsed only when IsInt32 accepts the text, so a non-numeric address
                ' leaves nAddress unchanged.
                If IsInt32(sText) Then
                    .nAddress = Integer.Parse(sText)
                End If

                sText = GetAttributeElementInnerText(sParent, sId, "Delimiter")
                If Not String.IsNullOrEmpty(sText) Then
                    .nDelim = cConst.GetDelimNumber(sText)
                End If

                sText = GetAttributeElementInnerText(sParent, sId, "Timeout")
                ' Unlike the other fields, the timeout has no presence check. Its text, empty or
                ' not, is passed to GetTimeOutNumber, and the result replaces nTimeOut.
                .nTimeOut = cConst.GetTimeOutNumber(sText)

            End With

        Catch
            nRet = -1
        End Try

        cConst = Nothing

        LoadXml_GPIB_NI = nRet
    End Function

    '********************************************************************************
    '   Function : LoadXml_DraInfo
    '   Purpose  : Read設定
    '   Inputs   : 
    '   Outputs  : 
    '       Integer : 0:正常終了, -1:エラー終了
    '   Date     : 2011.07.29
    '********************************************************************************
    Private Function LoadXml_DraInfo(ByVal sParent As String, _
                                    ByVal sId As String, _
                                    ByVal cCond As MyDraLibrary.clsDraInfoCond) As Integer
        ' Reads the type string and channel count of one unit. LoadXml calls it twice per unit:
        ' first into a temporary object before the unit exists, then into the unit's own
        ' cInfoCond.
        Dim nRet As Integer = 0
        Dim sText As String
        Try
            With cCond
                '---------------------------------------------------------
                '   Type
                '---------------------------------------------------------
                sText = GetAttributeElementInnerText(sParent, sId, "Type")
                ' Type is assigned with no emptiness check, so the helper's result overwrites
                ' sType even when the element is absent. In LoadXml this string then selects the
                ' channel conversion table.
                .sType = sText

                '---------------------------------------------------------
                '   NumOfCh
                '---------------------------------------------------------
                sText = GetAttributeElementInnerText(sParent, sId, "NumOfCh")
                If Not String.IsNullOrEmpty(sText) Then
                    ' A malformed NumOfCh throws here and is caught below. nNumOfCh keeps its
                    ' previous value, which is 0 for the temporary objects LoadXml creates.
                    .nNumOfCh = Integer.Parse(sText)
                End If

            End With

        Catch
            nRet = -1
        End Try

        LoadXml_DraInfo = nRet
    End Function

    '********************************************************************************
    '   Function : LoadXml_DraCommon
    '   Purpose  : Read設定
    '   Inputs   : 
    '   Outputs  : 
    '       Integer : 0:正常終了, -1:エラー終了
    '   Date     : 2011.07.29
    '********************************************************************************
    Private Function LoadXml_DraCommon(ByVal sParent As String, _
                                       ByVal sId As String, _
                                       ByVal cCond As MyDraLibrary.clsDraCommonCond) As Integer
        ' Reads the name, the sample clock and the three memory counts of one unit from the
        ' "DraNoN" element with id "Common_Condition".
        Dim nRet As Integer = 0
        Dim sText As String

        Try
            With cCond

                '---------------------------------------------------------
                '   name
                '---------------------------------------------------------
                sText = GetAttributeElementInnerText(sParent, sId, "Name")
                ' Name is copied without a check, like Type in LoadXml_DraInfo, so it is replaced
                ' even when the element is absent.
                .sName = sText

                '---------------------------------------------------------
                '   sample clock
                '---------------------------------------------------------
                sText = GetAttributeElementInnerText(sParent, sId, "SampleClock_MilliSec")
                If Not String.IsNullOrEmpty(sText) Then
                    ' Single.Parse uses the current culture. SaveXml_DraCommon writes with the
                    ' culture-dependent ToString, so a file round-trips when both run under the
                    ' same number format.
                    .sngSampleClockMilliSec = Single.Parse(sText)
                End If

                '---------------------------------------------------------
                '   NumOfMemory
                '   NumOfPreMemory
                '   NumOfFreeRunMemory
                '---------------------------------------------------------
                sText = GetAttributeElementInnerText(sParent, sId, "NumOfMemory")
                If Not String.IsNullOrEmpty(sText) Then
                    ' The three memory counts are read independently. A malformed one throws, and
                    ' through the Catch the counts after it are skipped.
                    .nMemory = Integer.Parse(sText)
                End If

                sText = GetAttributeElementInnerText(sParent, sId, "NumOfPreMemory")
                If Not String.IsNullOrEmpty(sText) Then
                    .nPreMemory = Integer.Parse(sText)
                End If

                sText = GetAttributeElementInnerText(sParent, sId, "NumOfFreeRunMemory")
                If Not String.IsNullOrEmpty(sText) Then
                    .nFreeRunMemory = Integer.Parse(sText)
                End If


            End With

        Catch
            nRet = -1
        End Try

        LoadXml_DraCommon = nRet
    End Function

    '********************************************************************************
    '   Function : LoadXml_DraChCond
    '   Purpose  : Read設定
    '   Inputs   : 
    '   Outputs  : 
    '       Integer : 0:正常終了, -1:エラー終了
    '   Date     : 2011.07.29
    '********************************************************************************
    Private Function LoadXml_DraChCond(ByVal sParent As String, _
                                       ByVal sId As String, _
                                       ByVal cCond As MyDraLibrary.clsDraChCond, _
                                       ByVal cConst As MyDraLibrary.clsConstDra) As Integer
        ' Reads every setting of one channel into cCond. Fields kept as codes in memory but as
        ' text in the file (on/off switches, BV, LPF, averaging, trigger type and range) go
        ' through cConst, the table LoadXml chose from the unit type. Plain numbers are parsed
        ' directly.
        Dim nRet As Integer = 0
        Dim sText As String

        Try
            With cCond
                '---------------------------------------------------------
                '   ch
                '---------------------------------------------------------
                sText = GetAttributeElementInnerText(sParent, sId, "Channel")
                If Not String.IsNullOrEmpty(sText) Then
                    ' The channel number is taken from the file, not from the loop index in
                    ' LoadXml, so the stored nCh follows whatever the file says.
                    .nCh = Integer.Parse(sText)
                End If

                '---------------------------------------------------------
                '   onoff
                '---------------------------------------------------------
                sText = GetAttributeElementInnerText(sParent, sId, "OnOff")
                If Not String.IsNullOrEmpty(sText) Then
                    ' GetOnOffNumber is used for all four on/off fields of a channel: OnOff,
                    ' DTrgOnOff, UpperOnOff and LowerOnOff.
                    .nOnOff = cConst.GetOnOffNumber(sText)
                End If

                '---------------------------------------------------------
                '   name
                '---------------------------------------------------------
                sText = GetAttributeElementInnerText(sParent, sId, "Name")
                ' Name and Unit are assigned without an emptiness check. Every other field here
                ' keeps its value when its element is missing.
                .sName = sText

                '---------------------------------------------------------
                '   bv
                '---------------------------------------------------------
                sText = GetAttributeElementInnerText(sParent, sId, "BV")
                If Not String.IsNullOrEmpty(sText) Then
                    ' The BV text is turned into a number by the unit-type table, and
                    ' SaveXml_DraChCond turns it back into text with GetBvString.
                    .nBvNum = cConst.GetBvNumber(sText)
                End If

                '---------------------------------------------------------
                '   conv A
                '---------------------------------------------------------
                sText = GetAttributeElementInnerText(sParent, sId, "CoeffA")
                If Not String.IsNullOrEmpty(sText) Then
                    ' CoeffA and CoeffB are stored as read, with no scaling here. Like the other
                    ' Single fields, they are parsed in the current culture.
                    .sngCoeffA = Single.Parse(sText)
                End If

                '---------------------------------------------------------
                '   conv B
                '---------------------------------------------------------
                sText = GetAttributeElementInnerText(sParent, sId, "CoeffB")
                If Not String.IsNullOrEmpty(sText) Then
                    .sngCoeffB = Single.Parse(sText)
                End If

                '---------------------------------------------------------
                '   dpoint
                '---------------------------------------------------------
                sText = GetAttributeElementInnerText(sParent, sId, "DPoint")
                If Not String.IsNullOrEmpty(sText) Then
                    .nDPoint = Integer.Parse(sText)
                End If

                '---------------------------------------------------------
                '   Unit
                '---------------------------------------------------------
                sText = GetAttributeElementInnerText(sParent, sId, "Unit")
                .sUnit = sText

                '---------------------------------------------------------
                '   lpf
                '---------------------------------------------------------
                sText = GetAttributeElementInnerText(sParent, sId, "LPF")
                If Not String.IsNullOrEmpty(sText) Then
                    .nLpfNum = cConst.GetLpfNumber(sText)
                End If

                '---------------------------------------------------------
                '   average
                '---------------------------------------------------------
                sText = GetAttributeElementInnerText(sParent, sId, "Averaging")
                If Not String.IsNullOrEmpty(sText) Then
                    .nAveNum = cConst.GetAveNumber(sText)
                End If

                '---------------------------------------------------------
                '   d trg onoff
                '---------------------------------------------------------
                sText = GetAttributeElementInnerText(sParent, sId, "DTrgOnOff")
                If Not String.IsNullOrEmpty(sText) Then
                    .nDTrgOnOff = cConst.GetOnOffNumber(sText)
                End If

                '---------------------------------------------------------
                '   d trg type
                '---------------------------------------------------------
                sText = GetAttributeElementInnerText(sParent, sId, "DTrgType")
                If Not String.IsNullOrEmpty(sText) Then
                    .nDTrgTypeNum = cConst.GetDTrgTypeNumber(sText)
                End If

                '---------------------------------------------------------
                '   d trg level
                '---------------------------------------------------------
                sText = GetAttributeElementInnerText(sParent, sId, "DTrgLevel")
                If Not String.IsNullOrEmpty(sText) Then
                    ' The trigger level, sense, cal and upper and lower levels are all Single
                    ' values parsed the same way as the coefficients.
                    .sngDTrgLevel = Single.Parse(sText)
                End If

                '---------------------------------------------------------
                '   range
                '---------------------------------------------------------
                sText = GetAttributeElementInnerText(sParent, sId, "Range")
                If Not String.IsNullOrEmpty(sText) Then
                    .nRangeNum = cConst.GetRangeNumber(sText)
                End If

                '---------------------------------------------------------
                '   sens
                '---------------------------------------------------------
                sText = GetAttributeElementInnerText(sParent, sId, "Sense")
                If Not String.IsNullOrEmpty(sText) Then
                    .sngSense = Single.Parse(sText)
                End If

                '---------------------------------------------------------
                '   cal
                '---------------------------------------------------------
                sText = GetAttributeElementInnerText(sParent, sId, "Cal")
                If Not String.IsNullOrEmpty(sText) Then
                    .sngCal = Single.Parse(sText)
                End If

                '---------------------------------------------------------
                '   upper onoff
                '---------------------------------------------------------
                sText = GetAttributeElementInnerText(sParent, sId, "UpperOnOff")
                If Not String.IsNullOrEmpty(sText) Then
                    .nUpperOnOff = cConst.GetOnOffNumber(sText)
                End If

                '---------------------------------------------------------
                '   upper level
                '---------------------------------------------------------
                sText = GetAttributeElementInnerText(sParent, sId, "UpperLevel")
                If Not String.IsNullOrEmpty(sText) Then
                    .sngUpperLevel = Single.Parse(sText)
                End If

                '---------------------------------------------------------
                '   lower onoff
                '---------------------------------------------------------
                sText = GetAttributeElementInnerText(sParent, sId, "LowerOnOff")
                If Not String.IsNullOrEmpty(sText) Then
                    .nLowerOnOff = cConst.GetOnOffNumber(sText)
                End If

                '---------------------------------------------------------
                '   lower level
                '---------------------------------------------------------
                sText = GetAttributeElementInnerText(sParent, sId, "LowerLevel")
                If Not String.IsNullOrEmpty(sText) Then
                    .sngLowerLevel = Single.Parse(sText)
                End If

            End With

        Catch
            ' The Catch ends reading at the first bad field. Fields before it keep the new values,
            ' and fields after it keep their previous values.
            nRet = -1
        End Try

        LoadXml_DraChCond = nRet
    End Function

    '********************************************************************************
    '   Function : LoadXml_AxisCond
    '   Purpose  : Read設定
    '   Inputs   : 
    '   Outputs  : 
    '       Integer : 0:正常終了, -1:エラー終了
    '   Date     : 2011.07.29
    '********************************************************************************
    Private Function LoadXml_AxisCond(ByVal sParent As String, _
                                      ByVal sId As String, _
                                      ByVal cCond As clsAxisCond) As Integer
        ' Reads one axis block of a graph window: the display switch, channel, grid switch,
        ' auto-scale switch, scale limits and divisions. The same reader serves both X axes and
        ' every Y axis slot; only the element name LoadXml passes tells them apart.
        Dim nRet As Integer = 0
        Dim sText As String
        ' Axis on/off text is converted through clsConst, not through the unit-type tables used
        ' for channel settings.
        Dim cConst As New clsConst

        Try
            With cCond
                '---------------------------------------------------------
                '   y axis onoff
                '---------------------------------------------------------
                sText = GetAttributeElementInnerText(sParent, sId, "OnOff")
                If Not String.IsNullOrEmpty(sText) Then
                    .nOnOff = cConst.GetOnOffNumber(sText)
                End If

                '---------------------------------------------------------
                '   y axis ch
                '---------------------------------------------------------
                sText = GetAttributeElementInnerText(sParent, sId, "Ch")
                If Not String.IsNullOrEmpty(sText) Then
                    .nCh = Integer.Parse(sText)
                End If

                '---------------------------------------------------------
                '   y axis grid onoff
                '---------------------------------------------------------
                sText = GetAttributeElementInnerText(sParent, sId, "GridOnOff")
                If Not String.IsNullOrEmpty(sText) Then
                    .nGridOnOff = cConst.GetOnOffNumber(sText)
                End If

                '---------------------------------------------------------
                '   y axis auto onoff
                '---------------------------------------------------------
                sText = GetAttributeElementInnerText(sParent, sId, "ScaleAutoOnOff")
                If Not String.IsNullOrEmpty(sText) Then
                    .nScaleAutoOnOff = cConst.GetOnOffNumber(sText)
                End If

                '---------------------------------------------------------
                '   y axis max
                '---------------------------------------------------------
                sText = GetAttributeElementInnerText(sParent, sId, "ScaleMax")
                If Not String.IsNullOrEmpty(sText) Then
                    ' ScaleMax and ScaleMin are parsed independently, and a failure in one skips
                    ' every field after it.
                    .sngScaleMax = Single.Parse(sText)
                End If

                '---------------------------------------------------------
                '   y axis min
                '---------------------------------------------------------
                sText = GetAttributeElementInnerText(sParent, sId, "ScaleMin")
                If Not String.IsNullOrEmpty(sText) Then
                    .sngScaleMin = Single.Parse(sText)
                End If

                '---------------------------------------------------------
                '   y axis div
                '---------------------------------------------------------
                sText = GetAttributeElementInnerText(sParent, sId, "ScaleDiv")
                If Not String.IsNullOrEmpty(sText) Then
                    .nScaleDiv = Integer.Parse(sText)
                End If
            End With

        Catch
            ' As in the other readers, the result is -1 on an exception, and LoadXml ignores it.
            nRet = -1
        End Try

        cConst = Nothing

        LoadXml_AxisCond = nRet
    End Function

    '********************************************************************************
    '   Function : SaveXml
    '   Purpose  : Save設定
    '   Inputs   : 
    '   Outputs  : 
    '       Integer : 0:正常終了, -1:エラー終了
    '   Date     : 2011.07.29
    '********************************************************************************
    Friend Function SaveXml() As Integer
        ' Builds a new document from m_cSetCond and writes it. Returns 0 on success and -1 when
        ' any step not guarded by a helper throws.
        Dim nRet As Integer = 0
        ' The path is taken from the settings object at call time, as in LoadXml.
        SetDocumentPath(m_cSetCond.sXmlFileName)
        Dim cDraCond As MyDraLibrary.clsDraCond
        Dim cIfConst As New MyIfCtrl.clsIfConst
        Try
            ' All elements are built in memory first. SaveXmlDocument at the end is reached only
            ' if nothing above it threw, so a failed build never reaches the write.
            CreateXmlDocument()
            With m_cSetCond
                ' The unit count is written before the units, because LoadXml reads it first to
                ' size its arrays and loops.
                AddRegisterElement("NumOfDRA", m_cSetCond.cDraConds.Count.ToString)
                ' Units are fetched by keys 1..Count, matching how LoadXml adds them. The key i
                ' also becomes the unit number in every element name, such as "DraNo1_IF_Type".
                For i As Integer = 1 To m_cSetCond.cDraConds.Count
                    cDraCond = .cDraConds.ItemByKey(i)

                    '---------------------------------------------------------
                    '   i/f type
                    '---------------------------------------------------------
                    AddRegisterElement("DraNo" & i.ToString & "_IF_Type", cIfConst.GetIfTypeString(cDraCond.nIfType))

                    '---------------------------------------------------------
                    '   i/f condition
                    '---------------------------------------------------------
                    Select Case .cDraConds.ItemByKey(i).nIfType
                        ' Uses the same type numbers as LoadXml. Any other number writes only the
                        ' IF_Type element and no IF_Condition block, mirroring LoadXml, which
                        ' builds no interface object for those numbers.
                        Case 1
                            SaveXml_GPIB_NI("DraNo" & i.ToString & "_IF_Condition", "GPIB_NI", DirectCast(cDraCond.cIfCond, MyIfCtrl.clsGpibNiCond))
                        Case 5
                            ' SaveXml_SOCKET catches its own exceptions and returns 0, while
                            ' SaveXml_GPIB_NI has no Try. A failure in the GPIB block therefore
                            ' aborts the whole save; one in the socket block does not.
                            SaveXml_SOCKET("DraNo" & i.ToString & "_IF_Condition", "SOCKET", DirectCast(cDraCond.cIfCond, MyIfCtrl.clsSocketCond))
                    End Select

                    '---------------------------------------------------------
                    '   draにより異なるモジュールの設定 / common / info
                    '---------------------------------------------------------
                    SaveXml_DraInfo("DraNo" & i.ToString, "Info_Condition", cDraCond.cInfoCond)
                    ' The Info block holds the NumOfCh that LoadXml uses to decide how many
                    ' channel elements to read back for this unit.
                    SaveXml_DraCommon("DraNo" & i.ToString, "Common_Condition", cDraCond.cCommonCond)

                    '---------------------------------------------------------
                    '   ch
                    '---------------------------------------------------------
                    For j As Integer = 1 To cDraCond.cInfoCond.nNumOfCh
                        ' Writes exactly nNumOfCh channel blocks, the same bound LoadXml uses when
                        ' reading them back.
                        SaveXml_DraChCond("DraNo" & i.ToString & "_ChNo" & j.ToString, "Ch_Condition", cDraCond.cDraChConds.ItemByKey(j))
                    Next
                Next

                '---------------------------------------------------------
                '   GraphTY.Ini --- Begin
                '---------------------------------------------------------
                AddRegisterElement("NumOfGraphTY", m_cSetCond.cGraphTYConds.Count.ToString)
                ' Graph windows are numbered by their position in GetValueList, not by their
                ' collection keys. The file therefore uses "GTYNo1".."GTYNoN" without gaps, which
                ' is the range LoadXml reads.
                Dim nIndex As Integer = 0
                For Each cGraphTY As clsGraphTYCond In m_cSetCond.cGraphTYConds.GetValueList
                    nIndex += 1
                    ' The form size is written for every window, even though LoadXml treats it as
                    ' optional when reading.
                    AddRegisterElement("GTYNo" & nIndex.ToString & "_FormSize", cGraphTY.cFormSize.GetStringFromProperty)
                    '---------------------------------------------------------
                    '   x axis
                    '   graph
                    '---------------------------------------------------------
                    SaveXml_AxisCond("GTYNo" & nIndex.ToString & "_XAxisGraph", "Axis_Condition", cGraphTY.cXAxisCond)
                    '---------------------------------------------------------
                    '   x axis
                    '   moni
                    '---------------------------------------------------------
                    SaveXml_AxisCond("GTYNo" & nIndex.ToString & "_XAxisMoni", "Axis_Condition", cGraphTY.cXAxisMoniCond)
                    '---------------------------------------------------------
                    '   y axis
                    '---------------------------------------------------------
                    For i As Integer = 1 To cGraphTY.nNumOfGraphMax
                        ' Writes one Axis_Condition block per Y slot up to nNumOfGraphMax, the
                        ' same bound LoadXml loops over.
                        SaveXml_AxisCond("GTYNo" & nIndex.ToString & "_YAxisNo" & i.ToString, "Axis_Condition", cGraphTY.cYAxisConds(i))
                    Next
                Next
            End With

            ' Reached only when every element was built without an exception.
            SaveXmlDocument()

        Catch ex As Exception
            ' The exception is discarded, so callers only see -1.
            nRet = -1
        End Try

        cIfConst = Nothing

        ' The document reference is cleared after saving or failing, as LoadXml does after
        ' loading.
        m_XmlDocument = Nothing
        SaveXml = nRet
    End Function

    '********************************************************************************
    '   Function : SaveXml_SOCKET
    '   Purpose  : Save設定
    '   Inputs   : 
    '   Outputs  : 
    '   Date     : 2011.07.29
    '********************************************************************************
    Private Function SaveXml_SOCKET(ByVal sParent As String, _
                                    ByVal sId As String, _
                                    ByVal cCond As MyIfCtrl.clsSocketCond) As Integer
        ' Writes the socket settings of one unit as children of the element named sParent with id
        ' attribute sId. When GetElementbyAttributeID finds no such element, one is created under
        ' the root.
        Dim cConst As New MyIfCtrl.clsSocketConst
        Dim xelRoot As XmlElement = m_XmlDocument.DocumentElement

        Try
            Dim xelInfo As XmlElement
            xelInfo = GetElementbyAttributeID(sParent, sId)
            If xelInfo Is Nothing Then
                ' New group elements are placed in the m_xmlns namespace and given the id
                ' attribute that the loaders use, together with the element name, to find them.
                xelInfo = m_XmlDocument.CreateElement(sParent, m_xmlns)
                xelRoot.AppendChild(xelInfo)
                CreateXMLAttribute(xelInfo, "id", sId)
            End If

            With cCond
                '---------------------------------------------------------
                '   socket common / interface 
                '---------------------------------------------------------
                Dim sChild As String

                sChild = "IP_Address"
                ' Each child is created only when IsChildNodesInnerText reports false for that
                ' name. A child already present under the group element is therefore left in
                ' place, not added a second time.
                If Not IsChildNodesInnerText(xelInfo, sChild) Then
                    CreateXMLElement(xelInfo, sChild, .sHostIP)
                End If

                sChild = "Port_Number"
                If Not IsChildNodesInnerText(xelInfo, sChild) Then
                    CreateXMLElement(xelInfo, sChild, .nPortNumber.ToString)
                End If

                sChild = "Delimiter"
                If Not IsChildNodesInnerText(xelInfo, sChild) Then
                    ' The numeric delimiter is written as text through GetDelimString, the reverse
                    ' of GetDelimNumber in LoadXml_SOCKET.
                    CreateXMLElement(xelInfo, sChild, cConst.GetDelimString(.nDelim))
                End If

                sChild = "Timeout_Sec"
                If Not IsChildNodesInnerText(xelInfo, sChild) Then
                    CreateXMLElement(xelInfo, sChild, .nTimeOutSec.ToString)
                End If

            End With

        Catch ex As Exception

        End Try

        ' The Catch above is empty and the result is fixed at 0. SaveXml does not look at this
        ' value.
        cConst = Nothing
        SaveXml_SOCKET = 0
    End Function

    '********************************************************************************
    '   Function : SaveXml_GPIB_NI
    '   Purpose  : Save設定
    '   Inputs   : 
    '   Outputs  : 
    '   Date     : 2011.07.29
    '********************************************************************************
    Private Function SaveXml_GPIB_NI(ByVal sParent As String, _
                                     ByVal sId As String, _
                                     ByVal cCond As MyIfCtrl.clsGpibNiCond) As Integer
        ' Writes the GPIB settings of one unit, using the same find-or-create group element as
        ' SaveXml_SOCKET but with no Try, so any exception here reaches the Catch in SaveXml.
        Dim cConst As New MyIfCtrl.clsGpibNiConst
        Dim xelRoot As XmlElement = m_XmlDocument.DocumentElement

        Dim xelInfo As XmlElement
        xelInfo = GetElementbyAttributeID(sParent, sId)
        If xelInfo Is Nothing Then
            xelInfo = m_XmlDocument.CreateElement(sParent, m_xmlns)
            xelRoot.AppendChild(xelInfo)
            CreateXMLAttribute(xelInfo, "id", sId)
        End If

        With cCond
            '---------------------------------------------------------
            '   gpib / ni common / interface 
            '---------------------------------------------------------
            Dim sChild As String

            sChild = "Address"
            If Not IsChildNodesInnerText(xelInfo, sChild) Then
                CreateXMLElement(xelInfo, sChild, .nAddress.ToString)
            End If

            sChild = "Delimiter"
            If Not IsChildNodesInnerText(xelInfo, sChild) Then
                CreateXMLElement(xelInfo, sChild, cConst.GetDelimString(.nDelim))
            End If

            sChild = "Timeout"
            If Not IsChildNodesInnerText(xelInfo, sChild) Then
                ' The timeout is written as text through GetTimeOutString. LoadXml_GPIB_NI
                ' converts it back with GetTimeOutNumber.
                CreateXMLElement(xelInfo, sChild, cConst.GetTimeOutString(.nTimeOut))
            End If

        End With
        cConst = Nothing

        SaveXml_GPIB_NI = 0
    End Function

    '********************************************************************************
    '   Function : SaveXml_DraInfo
    '   Purpose  : Save設定
    '   Inputs   : 
    '   Outputs  : 
    '   Date     : 2011.07.29
    '********************************************************************************
    Private Function SaveXml_DraInfo(ByVal sParent As String, _
                                     ByVal sId As String, _
                                     ByVal cCond As MyDraLibrary.clsDraInfoCond) As Integer
        ' Writes Type and NumOfCh into the "DraNoN" element with id "Info_Condition". These are
        ' the two values LoadXml reads before it constructs each unit.
        Dim xelRoot As XmlElement = m_XmlDocument.DocumentElement

        Dim xelInfo As XmlElement
        xelInfo = GetElementbyAttributeID(sParent, sId)
        If xelInfo Is Nothing Then
            xelInfo = m_XmlDocument.CreateElement(sParent, m_xmlns)
            xelRoot.AppendChild(xelInfo)
            CreateXMLAttribute(xelInfo, "id", sId)
        End If

        With cCond
            Dim sChild As String

            sChild = "Type"
            If Not IsChildNodesInnerText(xelInfo, sChild) Then
                CreateXMLElement(xelInfo, sChild, .sType)
            End If

            sChild = "NumOfCh"
            If Not IsChildNodesInnerText(xelInfo, sChild) Then
                CreateXMLElement(xelInfo, sChild, .nNumOfCh.ToString)
            End If
        End With

        SaveXml_DraInfo = 0
    End Function

    '********************************************************************************
    '   Function : SaveXml_DraCommon
    '   Purpose  : Save設定
    '   Inputs   : 
    '   Outputs  : 
    '   Date     : 2011.07.29
    '********************************************************************************
    Private Function SaveXml_DraCommon(ByVal sParent As String, _
                                       ByVal sId As String, _
                                       ByVal cCond As MyDraLibrary.clsDraCommonCond) As Integer
        ' Writes the name, the sample clock and the three memory counts of one unit. Numbers are
        ' written with ToString in the current culture, and LoadXml_DraCommon parses them back the
        ' same way.
        Dim xelRoot As XmlElement = m_XmlDocument.DocumentElement

        Dim xelInfo As XmlElement
        xelInfo = GetElementbyAttributeID(sParent, sId)
        If xelInfo Is Nothing Then
            xelInfo = m_XmlDocument.CreateElement(sParent, m_xmlns)
            xelRoot.AppendChild(xelInfo)
            CreateXMLAttribute(xelInfo, "id", sId)
        End If

        With cCond
            Dim sChild As String
            '---------------------------------------------------------
            '   name
            '---------------------------------------------------------
            sChild = "Name"
            If Not IsChildNodesInnerText(xelInfo, sChild) Then
                CreateXMLElement(xelInfo, sChild, .sName)
            End If

            '---------------------------------------------------------
            '   sample clock
            '---------------------------------------------------------
            sChild = "SampleClock_MilliSec"
            If Not IsChildNodesInnerText(xelInfo, sChild) Then
                CreateXMLElement(xelInfo, sChild, .sngSampleClockMilliSec.ToString)
            End If

            '---------------------------------------------------------
            '   NumOfMemory
            '   NumOfPreMemory
            '   NumOfFreeRunMemory
            '---------------------------------------------------------
            sChild = "NumOfMemory"
            If Not IsChildNodesInnerText(xelInfo, sChild) Then
                CreateXMLElement(xelInfo, sChild, .nMemory.ToString)
            End If

            sChild = "NumOfPreMemory"
            If Not IsChildNodesInnerText(xelInfo, sChild) Then
                CreateXMLElement(xelInfo, sChild, .nPreMemory.ToString)
            End If

            sChild = "NumOfFreeRunMemory"
            If Not IsChildNodesInnerText(xelInfo, sChild) Then
                CreateXMLElement(xelInfo, sChild, .nFreeRunMemory.ToString)
            End If

        End With

        SaveXml_DraCommon = 0
    End Function

    '********************************************************************************
    '   Function : SaveXml_DraChCond
    '   Purpose  : Save設定
    '   Inputs   : 
    '   Outputs  : 
    '   Date     : 2011.07.29
    '********************************************************************************
    Private Function SaveXml_DraChCond(ByVal sParent As String, _
                                       ByVal sId As String, _
                                       ByVal cCond As MyDraLibrary.clsDraChCond) As Integer
        ' Coded fields are turned into text by a plain clsConstDra instance here, while LoadXml
        ' converts them back with the table chosen by the unit type.
        Dim cConst As New MyDraLibrary.clsConstDra
        Dim xelRoot As XmlElement = m_XmlDocument.DocumentElement

        Dim xelInfo As XmlElement
        ' For unit 1, channel 2 this targets "DraNo1_ChNo2" with id "Ch_Condition", the same name
        ' and id LoadXml_DraChCond reads from.
        xelInfo = GetElementbyAttributeID(sParent, sId)
        If xelInfo Is Nothing Then
            xelInfo = m_XmlDocument.CreateElement(sParent, m_xmlns)
            xelRoot.AppendChild(xelInfo)
            CreateXMLAttribute(xelInfo, "id", sId)
        End If

        With cCond
            Dim sChild As String
            '---------------------------------------------------------
            '   ch
            '---------------------------------------------------------
            sChild = "Channel"
            If Not IsChildNodesInnerText(xelInfo, sChild) Then
                CreateXMLElement(xelInfo, sChild, .nCh.ToString)
            End If

            '---------------------------------------------------------
            '   onoff
            '---------------------------------------------------------
            sChild = "OnOff"
            If Not IsChildNodesInnerText(xelInfo, sChild) Then
                ' The four on/off fields are written through GetOnOffString, matching the four
                ' GetOnOffNumber calls made when loading.
                CreateXMLElement(xelInfo, sChild, cConst.GetOnOffString(.nOnOff))
            End If

            '---------------------------------------------------------
            '   name
            '---------------------------------------------------------
            sChild = "Name"
            If Not IsChildNodesInnerText(xelInfo, sChild) Then
                CreateXMLElement(xelInfo, sChild, .sName)
            End If

            '---------------------------------------------------------
            '   bv
            '---------------------------------------------------------
            sChild = "BV"
            If Not IsChildNodesInnerText(xelInfo, sChild) Then
                CreateXMLElement(xelInfo, sChild, cConst.GetBvString(.nBvNum))
            End If

            '---------------------------------------------------------
            '   conv A
            '---------------------------------------------------------
            sChild = "CoeffA"
            If Not IsChildNodesInnerText(xelInfo, sChild) Then
                CreateXMLElement(xelInfo, sChild, .sngCoeffA.ToString)
            End If

            '---------------------------------------------------------
            '   conv B
            '---------------------------------------------------------
            sChild = "CoeffB"
            If Not IsChildNodesInnerText(xelInfo, sChild) Then
                CreateXMLElement(xelInfo, sChild, .sngCoeffB.ToString)
            End If

            '---------------------------------------------------------
            '   dpoint
            '---------------------------------------------------------
            sChild = "DPoint"
            If Not IsChildNodesInnerText(xelInfo, sChild) Then
                CreateXMLElement(xelInfo, sChild, .nDPoint.ToString)
            End If

            '---------------------------------------------------------
            '   Unit
            '---------------------------------------------------------
            sChild = "Unit"
            If Not IsChildNodesInnerText(xelInfo, sChild) Then
                CreateXMLElement(xelInfo, sChild, .sUnit)
            End If

            '---------------------------------------------------------
            '   lpf
            '---------------------------------------------------------
            sChild = "LPF"
            If Not IsChildNodesInnerText(xelInfo, sChild) Then
                CreateXMLElement(xelInfo, sChild, cConst.GetLpfString(.nLpfNum))
            End If

            '---------------------------------------------------------
            '   average
            '---------------------------------------------------------
            sChild = "Averaging"
            If Not IsChildNodesInnerText(xelInfo, sChild) Then
                CreateXMLElement(xelInfo, sChild, cConst.GetAveString(.nAveNum))
            End If

            '---------------------------------------------------------
            '   d trg onoff
            '---------------------------------------------------------
            sChild = "DTrgOnOff"
            If Not IsChildNodesInnerText(xelInfo, sChild) Then
                CreateXMLElement(xelInfo, sChild, cConst.GetOnOffString(.nDTrgOnOff))
            End If

            '---------------------------------------------------------
            '   d trg type
            '---------------------------------------------------------
            sChild = "DTrgType"
            If Not IsChildNodesInnerText(xelInfo, sChild) Then
                CreateXMLElement(xelInfo, sChild, cConst.GetDTrgTypeString(.nDTrgTypeNum))
            End If

            '---------------------------------------------------------
            '   d trg level
            '---------------------------------------------------------
            sChild = "DTrgLevel"
            If Not IsChildNodesInnerText(xelInfo, sChild) Then
                CreateXMLElement(xelInfo, sChild, .sngDTrgLevel.ToString)
            End If

            '---------------------------------------------------------
            '   range
            '---------------------------------------------------------
            sChild = "Range"
            If Not IsChildNodesInnerText(xelInfo, sChild) Then
                CreateXMLElement(xelInfo, sChild, cConst.GetRangeString(.nRangeNum))
            End If

            '---------------------------------------------------------
            '   sens
            '---------------------------------------------------------
            sChild = "Sense"
            If Not IsChildNodesInnerText(xelInfo, sChild) Then
                CreateXMLElement(xelInfo, sChild, .sngSense.ToString)
            End If

            '---------------------------------------------------------
            '   cal
            '---------------------------------------------------------
            sChild = "Cal"
            If Not IsChildNodesInnerText(xelInfo, sChild) Then
                CreateXMLElement(xelInfo, sChild, .sngCal.ToString)
            End If

            '---------------------------------------------------------
            '   upper onoff
            '---------------------------------------------------------
            sChild = "UpperOnOff"
            If Not IsChildNodesInnerText(xelInfo, sChild) Then
                CreateXMLElement(xelInfo, sChild, cConst.GetOnOffString(.nUpperOnOff))
            End If

            '---------------------------------------------------------
            '   upper level
            '---------------------------------------------------------
            sChild = "UpperLevel"
            If Not IsChildNodesInnerText(xelInfo, sChild) Then
                CreateXMLElement(xelInfo, sChild, .sngUpperLevel.ToString)
            End If

            '---------------------------------------------------------
            '   lower onoff
            '---------------------------------------------------------
            sChild = "LowerOnOff"
            If Not IsChildNodesInnerText(xelInfo, sChild) Then
                CreateXMLElement(xelInfo, sChild, cConst.GetOnOffString(.nLowerOnOff))
            End If

            '---------------------------------------------------------
            '   lower level
            '---------------------------------------------------------
            sChild = "LowerLevel"
            If Not IsChildNodesInnerText(xelInfo, sChild) Then
                CreateXMLElement(xelInfo, sChild, .sngLowerLevel.ToString)
            End If

        End With

        cConst = Nothing

        ' Returns 0 whenever it finishes; SaveXml does not check the value.
        SaveXml_DraChCond = 0
    End Function

    '********************************************************************************
    '   Function : SaveXml_AxisCond
    '   Purpose  : Save設定
    '   Inputs   : 
    '   Outputs  : 
    '   Date     : 2011.07.29
    '********************************************************************************
    Private Function SaveXml_AxisCond(ByVal sParent As String, _
                                      ByVal sId As String, _
                                      ByVal cCond As clsAxisCond) As Integer
        ' Writes one axis block. It is used for the two X axes and each Y slot of a graph window,
        ' with the element name chosen by SaveXml, for example "GTYNo2_YAxisNo1".
        Dim cConst As New clsConst
        Dim xelRoot As XmlElement = m_XmlDocument.DocumentElement

        Dim xelInfo As XmlElement
        xelInfo = GetElementbyAttributeID(sParent, sId)
        If xelInfo Is Nothing Then
            xelInfo = m_XmlDocument.CreateElement(sParent, m_xmlns)
            xelRoot.AppendChild(xelInfo)
            CreateXMLAttribute(xelInfo, "id", sId)
        End If

        With cCond
            Dim sChild As String
            '---------------------------------------------------------
            '   y axis onoff
            '---------------------------------------------------------
            sChild = "OnOff"
            If Not IsChildNodesInnerText(xelInfo, sChild) Then
                ' On/off values go through clsConst, the same table LoadXml_AxisCond uses to read
                ' them back.
                CreateXMLElement(xelInfo, sChild, cConst.GetOnOffString(.nOnOff))
            End If

            '---------------------------------------------------------
            '   y axis ch
            '---------------------------------------------------------
            sChild = "Ch"
            If Not IsChildNodesInnerText(xelInfo, sChild) Then
                CreateXMLElement(xelInfo, sChild, .nCh.ToString)
            End If

            '---------------------------------------------------------
            '   y axis grid onoff
            '---------------------------------------------------------
            sChild = "GridOnOff"
            If Not IsChildNodesInnerText(xelInfo, sChild) Then
                CreateXMLElement(xelInfo, sChild, cConst.GetOnOffString(.nGridOnOff))
            End If

            '---------------------------------------------------------
            '   y axis auto onoff
            '---------------------------------------------------------
            sChild = "ScaleAutoOnOff"
            If Not IsChildNodesInnerText(xelInfo, sChild) Then
                CreateXMLElement(xelInfo, sChild, cConst.GetOnOffString(.nScaleAutoOnOff))
            End If

            '---------------------------------------------------------
            '   y axis max
            '---------------------------------------------------------
            sChild = "ScaleMax"
            If Not IsChildNodesInnerText(xelInfo, sChild) Then
                CreateXMLElement(xelInfo, sChild, .sngScaleMax.ToString)
            End If

            '---------------------------------------------------------
            '   y axis min
            '---------------------------------------------------------
            sChild = "ScaleMin"
            If Not IsChildNodesInnerText(xelInfo, sChild) Then
                CreateXMLElement(xelInfo, sChild, .sngScaleMin.ToString)
            End If

            '---------------------------------------------------------
            '   y axis div
            '---------------------------------------------------------
            sChild = "ScaleDiv"
            If Not IsChildNodesInnerText(xelInfo, sChild) Then
                CreateXMLElement(xelInfo, sChild, .nScaleDiv.ToString)
            End If

        End With

        cConst = Nothing

        ' Returns 0 whenever it finishes; an exception from this method reaches the Catch in
        ' SaveXml.
        SaveXml_AxisCond = 0
    End Function
End Class
