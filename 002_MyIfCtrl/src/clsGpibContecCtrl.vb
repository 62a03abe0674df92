Imports System
Imports System.Threading
Imports MyIfCtrl.clsIfCtrl


''' <summary>
''' Drives a GPIB instrument through the apigpib1.dll functions. The call order is: set cCond,
''' SetCond, Openning, then SendCommand and ReadAscii, and finally Close to release the bus.
''' </summary>
Public Class clsGpibContecCtrl : Inherits clsIfCtrl

    ''' <summary>
    ''' Assigned once, in the constructor, so the object exists before any property setter or bus
    ''' method of the instance can run. The other members here never reassign it.
    ''' </summary>
    Dim m_cConst As clsGpibContecConst
    ''' <summary>
    ''' Typed view of the same object held in m_cCond. Only the cCond setter's cast assigns it, and
    ''' SetCond reads nAddress, nTimeoutSec and nDelim through it. It must therefore be non-Nothing
    ''' before SetCond runs, or the first read throws NullReferenceException.
    ''' </summary>
    Dim m_cGpibCond As clsGpibContecCond
    ''' <summary>
    ''' Holds the board mode read with GpBoardsts item 10. GpibInit, GpibExit and Openning each read
    ''' it again rather than trust an earlier value. A mode of 0 enables the IFC/REN block in
    ''' GpibInit and the UNL/UNT block in GpibExit, and a mode of 1 makes Openning throw.
    ''' </summary>
    Dim m_nMode As Integer
    ''' <summary>
    ''' Filled from GpBoardsts item 8 during GpibInit, whose return code is not checked. It is the
    ''' first address in SendCommand's list and the second in ReadAscii's. Before Openning has run
    ''' it is still 0, and both methods send it anyway.
    ''' </summary>
    Dim m_nMyAddr As Integer
    ''' <summary>
    ''' SetCond copies this from cCond.nAddress with no range check, so the number reaches the
    ''' library exactly as configured. SendCommand places it after m_nMyAddr and ReadAscii places it
    ''' before.
    ''' </summary>
    Dim m_nYrAddr As Integer
    ''' <summary>
    ''' Command list for bus calls: element 0 holds the number of entries that follow. This class
    ''' only ever fills the first three.
    ''' </summary>
    Dim m_nCmd(30) As Integer
    ''' <summary>
    ''' Delimiter code handed to GpDelim. GpibInit sets it to 0 on every call, so it never follows
    ''' the nDelim chosen in cCond.
    ''' </summary>
    Dim m_nDelim As Integer
    ''' <summary>
    ''' EOI flag passed to GpDelim together with m_nDelim. GpibInit sets it to 1 just before that
    ''' call, on every initialisation.
    ''' </summary>
    Dim m_nEoi As Integer
    ''' <summary>
    ''' In milliseconds. SetCond fills it, and initialisation hands it to GpTimeout.
    ''' </summary>
    Dim m_nTimeout As Integer
    ''' <summary>
    ''' Read from the board with GpBoardsts item 12 during GpibInit. That read's return code is
    ''' overwritten by the next statement and never checked, so the field holds whatever the call
    ''' leaves in it.
    ''' </summary>
    Dim m_nDmamode As Integer
    ''' <summary>
    ''' Read with GpBoardsts item 13 in GpibInit, with the same unchecked pattern as m_nDmamode.
    ''' </summary>
    Dim m_nDmaPos As Integer
    ''' <summary>
    ''' Holds only the latest library return code; each call overwrites it.
    ''' </summary>
    Dim m_nRet As Integer
    ''' <summary>
    ''' Receives the message text from GpibInit. The exception thrown by Openning does not include
    ''' it.
    ''' </summary>
    Dim m_sErrText As String


    'API declare************************************************************************************
    Public Const GMEM_FIXED As Short = &H0
    ''' <summary>
    ''' GMEM_ZEROINIT is the Win32 GlobalAlloc flag that zero-fills the block. GMEM_FIXED is 0, so
    ''' Or-ing the two gives &amp;H40: a fixed, zero-filled block for the GlobalAlloc declare
    ''' further down.
    ''' </summary>
    Public Const GMEM_ZEROINIT As Short = &H40
    ''' <summary>
    ''' HELP_CONTEXT, HELP_QUIT and HELP_CONTENTS are Win32 WinHelp command codes for its wCommand
    ''' argument. They are declared Short while the WinHelp declare takes Integer, and Short widens
    ''' to Integer implicitly, so they can be passed without a conversion.
    ''' </summary>
    Public Const HELP_CONTEXT As Short = &H1
    Public Const HELP_QUIT As Short = &H2
    Public Const HELP_CONTENTS As Short = &H3
    Public Const HLP_SAMPLES_MASTER As Short = &H113
    Public Const HLP_SAMPLES_SLAVE As Short = &H114
    Public Const HLP_SAMPLES_MLTMETER As Short = &H1CF
    Public Const HLP_SAMPLES_DVS As Short = &H116
    Public Const HLP_SAMPLES_OSCILLO As Short = &H117
    Public Const HLP_SAMPLES_MLTLINE As Short = &H17F
    Public Const HLP_SAMPLES_PARALLEL As Short = &H17D
    Public Const HLP_SAMPLES_POLLING As Short = &H17E

    '機能別(98がGpInp,GpOutをサポート)**************************************************
    Private Declare Function GpIni Lib "apigpib1.dll" () As Integer
    ''' <summary>
    ''' Ifctime is passed by value. GpibInit calls this with 1, and only while the board mode read
    ''' just before is 0.
    ''' </summary>
    Private Declare Function GpIfc Lib "apigpib1.dll" (ByVal Ifctime As Integer) As Integer
    ''' <summary>
    ''' Takes no arguments. GpibInit calls it straight after GpIfc has passed its CheckRet test, so
    ''' REN is never asserted when the IFC step failed.
    ''' </summary>
    Private Declare Function GpRen Lib "apigpib1.dll" () As Integer
    ''' <summary>
    ''' GpibExit calls this after sending UNL and UNT, and only in mode 0. Its return code goes into
    ''' m_nRet and is then overwritten by GpExit.
    ''' </summary>
    Private Declare Function GpResetren Lib "apigpib1.dll" () As Integer
    ''' <summary>
    ''' A Declare with no charset passes String as ANSI. Srlen is ByVal here, so the caller alone
    ''' decides the length sent.
    ''' </summary>
    Private Declare Function GpTalk Lib "apigpib1.dll" (ByRef Cmd As Integer, ByVal Srlen As Integer, ByVal Srbuf As String) As Integer
    ''' <summary>
    ''' The Binary forms bind the same entry point as the string form but take the first element of
    ''' a Byte array by reference, so no ANSI conversion takes place.
    ''' </summary>
    Private Declare Function GpTalkBinary Lib "apigpib1.dll" Alias "GpTalk" (ByRef Cmd As Integer, ByVal Srlen As Integer, ByRef Srbuf As Byte) As Integer
    ''' <summary>
    ''' Srlen is ByRef: the capacity goes in and the received count comes back. The string buffer is
    ''' also written in place, and ReadAscii relies on both.
    ''' </summary>
    Private Declare Function GpListen Lib "apigpib1.dll" (ByRef Cmd As Integer, ByRef Srlen As Integer, ByVal Srbuf As String) As Integer
    ''' <summary>
    ''' Byte form of GpListen. Srlen is again the in/out length. The caller passes the first element
    ''' of a Byte array large enough for that length, so the data lands in the array as raw bytes
    ''' with no ANSI conversion.
    ''' </summary>
    Private Declare Function GpListenBinary Lib "apigpib1.dll" Alias "GpListen" (ByRef Cmd As Integer, ByRef Srlen As Integer, ByRef Srbuf As Byte) As Integer
    ''' <summary>
    ''' Cmd takes a count-led address list the same way as GpTalk, by reference to its first
    ''' element. The status value comes back through the ByRef Pstb.
    ''' </summary>
    Private Declare Function GpPoll Lib "apigpib1.dll" (ByRef Cmd As Integer, ByRef Pstb As Integer) As Integer
    Private Declare Function GpSrq Lib "apigpib1.dll" (ByVal Eoi As Integer) As Integer
    Private Declare Function GpStb Lib "apigpib1.dll" (ByVal Stb As Integer) As Integer
    ''' <summary>
    ''' GpibInit calls this once per initialisation, with m_nDelim 0 and m_nEoi 1, and passes the
    ''' result through CheckRet.
    ''' </summary>
    Private Declare Function GpDelim Lib "apigpib1.dll" (ByVal Delim As Integer, ByVal Eoi As Integer) As Integer
    ''' <summary>
    ''' Timeout is in milliseconds, as SetCond computes it. GpibInit passes m_nTimeout, so the board
    ''' receives 0 when SetCond has not run.
    ''' </summary>
    Private Declare Function GpTimeout Lib "apigpib1.dll" (ByVal Timeout As Integer) As Integer
    ''' <summary>
    ''' Both arguments are ByRef, so the caller supplies two Integer variables that receive values,
    ''' while the function result stays the return code.
    ''' </summary>
    Private Declare Function GpChkstb Lib "apigpib1.dll" (ByRef Stb As Integer, ByRef Eoi As Integer) As Integer
    Private Declare Function GpReadreg Lib "apigpib1.dll" (ByVal Reg As Integer, ByRef Preg As Integer) As Integer
    Private Declare Function GpDma Lib "apigpib1.dll" (ByVal Dmamode As Integer, ByVal Dmach As Integer) As Integer
    ''' <summary>
    ''' GpibInit calls GpExit before GpIni, and GpibExit calls it as its last step. Neither caller
    ''' checks its return code.
    ''' </summary>
    Private Declare Function GpExit Lib "apigpib1.dll" () As Integer
    ''' <summary>
    ''' Cmd is the same count-led Integer list as m_nCmd, passed by reference to element 0 so the
    ''' library can read the entries that follow. GpibExit uses this to send UNL and UNT.
    ''' </summary>
    Private Declare Function GpComand Lib "apigpib1.dll" (ByRef Cmd As Integer) As Integer
    Private Declare Function GpStstop Lib "apigpib1.dll" (ByVal Stp As Integer) As Integer
    Private Declare Function GpDmastop Lib "apigpib1.dll" () As Integer
    Private Declare Function GpPpollmode Lib "apigpib1.dll" (ByVal Pmode As Integer) As Integer
    Private Declare Function GpStppoll Lib "apigpib1.dll" (ByRef Cmd As Integer, ByVal Stppu As Integer) As Integer
    Private Declare Function GpExppoll Lib "apigpib1.dll" (ByRef Pprdata As Integer) As Integer
    Private Declare Function GpStwait Lib "apigpib1.dll" (ByVal Buscode As Integer) As Integer
    Private Declare Function GpWaittime Lib "apigpib1.dll" (ByVal Timeout As Integer) As Integer
    Private Declare Function GpReadbus Lib "apigpib1.dll" (ByRef Bussta As Integer) As Integer
    ''' <summary>
    ''' Fname is a ByVal String and therefore goes out as an ANSI file name. GpSfile and GpRfile
    ''' share this signature, with Srlen passed by value as in GpTalk.
    ''' </summary>
    Private Declare Function GpSfile Lib "apigpib1.dll" (ByRef Cmd As Integer, ByVal Srlen As Integer, ByVal Fname As String) As Integer
    Private Declare Function GpRfile Lib "apigpib1.dll" (ByRef Cmd As Integer, ByVal Srlen As Integer, ByVal Fname As String) As Integer
    Private Declare Function GpSdc Lib "apigpib1.dll" (ByVal Adr As Integer) As Integer
    Private Declare Function GpDcl Lib "apigpib1.dll" () As Integer
    Private Declare Function GpGet Lib "apigpib1.dll" (ByVal Adr As Integer) As Integer
    Private Declare Function GpGtl Lib "apigpib1.dll" (ByVal Adr As Integer) As Integer
    Private Declare Function GpLlo Lib "apigpib1.dll" () As Integer
    Private Declare Function GpTct Lib "apigpib1.dll" (ByVal Adr As Integer) As Integer
    Private Declare Function GpCrst Lib "apigpib1.dll" (ByVal Adr As Integer) As Integer
    Private Declare Function GpCopc Lib "apigpib1.dll" (ByVal Adr As Integer) As Integer
    Private Declare Function GpCwai Lib "apigpib1.dll" (ByVal Adr As Integer) As Integer
    Private Declare Function GpCcls Lib "apigpib1.dll" (ByVal Adr As Integer) As Integer
    Private Declare Function GpCtrg Lib "apigpib1.dll" (ByVal Adr As Integer) As Integer
    Private Declare Function GpCpre Lib "apigpib1.dll" (ByVal Adr As Integer, ByVal Stb As Integer) As Integer
    Private Declare Function GpCese Lib "apigpib1.dll" (ByVal Adr As Integer, ByVal Stb As Integer) As Integer
    Private Declare Function GpCsre Lib "apigpib1.dll" (ByVal Adr As Integer, ByVal Stb As Integer) As Integer
    ''' <summary>
    ''' Each query function takes a device address by value, then the same in/out Srlen and writable
    ''' string buffer as GpListen. A caller must therefore pre-size the string, as ReadAscii does
    ''' with 10000 spaces, set Srlen to that capacity, and trim the string to the Srlen returned.
    ''' </summary>
    Private Declare Function GpQidn Lib "apigpib1.dll" (ByVal Adr As Integer, ByRef Srlen As Integer, ByVal Srbuf As String) As Integer
    Private Declare Function GpQopt Lib "apigpib1.dll" (ByVal Adr As Integer, ByRef Srlen As Integer, ByVal Srbuf As String) As Integer
    Private Declare Function GpQpud Lib "apigpib1.dll" (ByVal Adr As Integer, ByRef Srlen As Integer, ByVal Srbuf As String) As Integer
    Private Declare Function GpQrdt Lib "apigpib1.dll" (ByVal Adr As Integer, ByRef Srlen As Integer, ByVal Srbuf As String) As Integer
    Private Declare Function GpQcal Lib "apigpib1.dll" (ByVal Adr As Integer, ByRef Srlen As Integer, ByVal Srbuf As String) As Integer
    Private Declare Function GpQlrn Lib "apigpib1.dll" (ByVal Adr As Integer, ByRef Srlen As Integer, ByVal Srbuf As String) As Integer
    Private Declare Function GpQtst Lib "apigpib1.dll" (ByVal Adr As Integer, ByRef Srlen As Integer, ByVal Srbuf As String) As Integer
    Private Declare Function GpQopc Lib "apigpib1.dll" (ByVal Adr As Integer, ByRef Srlen As Integer, ByVal Srbuf As String) As Integer
    Private Declare Function GpQemc Lib "apigpib1.dll" (ByVal Adr As Integer, ByRef Srlen As Integer, ByVal Srbuf As String) As Integer
    Private Declare Function GpQgmc Lib "apigpib1.dll" (ByVal Adr As Integer, ByRef Srlen As Integer, ByVal Srbuf As String) As Integer
    Private Declare Function GpQlmc Lib "apigpib1.dll" (ByVal Adr As Integer, ByRef Srlen As Integer, ByVal Srbuf As String) As Integer
    Private Declare Function GpQist Lib "apigpib1.dll" (ByVal Adr As Integer, ByRef Srlen As Integer, ByVal Srbuf As String) As Integer
    Private Declare Function GpQpre Lib "apigpib1.dll" (ByVal Adr As Integer, ByRef Srlen As Integer, ByVal Srbuf As String) As Integer
    Private Declare Function GpQese Lib "apigpib1.dll" (ByVal Adr As Integer, ByRef Srlen As Integer, ByVal Srbuf As String) As Integer
    Private Declare Function GpQesr Lib "apigpib1.dll" (ByVal Adr As Integer, ByRef Srlen As Integer, ByVal Srbuf As String) As Integer
    Private Declare Function GpQpsc Lib "apigpib1.dll" (ByVal Adr As Integer, ByRef Srlen As Integer, ByVal Srbuf As String) As Integer
    Private Declare Function GpQsre Lib "apigpib1.dll" (ByVal Adr As Integer, ByRef Srlen As Integer, ByVal Srbuf As String) As Integer
    Private Declare Function GpQstb Lib "apigpib1.dll" (ByVal Adr As Integer, ByRef Srlen As Integer, ByVal Srbuf As String) As Integer
    Private Declare Function GpQddt Lib "apigpib1.dll" (ByVal Adr As Integer, ByRef Srlen As Integer, ByVal Srbuf As String) As Integer
    Private Declare Function GpTaLaBit Lib "apigpib1.dll" (ByVal GpTaLaSts As Integer) As Integer
    ''' <summary>
    ''' Reg selects which board status item to read, and the value comes back through Preg.
    ''' </summary>
    Private Declare Function GpBoardsts Lib "apigpib1.dll" (ByVal Reg As Integer, ByRef Preg As Integer) As Integer
    ''' <summary>
    ''' The event registration functions take the window handle as a 32-bit Integer and the message
    ''' number as a Short. GpSrqEventEx and the GpSetEvent forms below share that parameter shape.
    ''' </summary>
    Private Declare Function GpSrqEvent Lib "apigpib1.dll" (ByVal hwnd As Integer, ByVal wMsg As Short, ByVal SrqOn As Integer) As Integer
    Private Declare Function GpSrqEventEx Lib "apigpib1.dll" (ByVal hwnd As Integer, ByVal wMsg As Short, ByVal SrqOn As Integer) As Integer
    Private Declare Function GpSrqOn Lib "apigpib1.dll" () As Integer
    Private Declare Function GpDevFind Lib "apigpib1.dll" (ByRef Fstb As Integer) As Integer
    ''' <summary>
    ''' Port numbers are Short. The input functions return a Byte, Short or Integer, and each output
    ''' function takes and returns a value of that same type.
    ''' </summary>
    Private Declare Function GpInpB Lib "apigpib1.dll" (ByVal Port As Short) As Byte
    Private Declare Function GpInpW Lib "apigpib1.dll" (ByVal Port As Short) As Short
    Private Declare Function GpInpD Lib "apigpib1.dll" (ByVal Port As Short) As Integer
    Private Declare Function GpOutB Lib "apigpib1.dll" (ByVal Port As Short, ByVal Dat As Byte) As Byte
    Private Declare Function GpOutW Lib "apigpib1.dll" (ByVal Port As Short, ByVal Dat As Short) As Short
    Private Declare Function GpOutD Lib "apigpib1.dll" (ByVal Port As Short, ByVal Dat As Integer) As Integer
    Private Declare Function GpSetEvent Lib "apigpib1.dll" (ByVal EventOn As Integer) As Integer
    Private Declare Function GpSetEventSrq Lib "apigpib1.dll" (ByVal hwnd As Integer, ByVal wMsg As Short, ByVal SrqOn As Integer) As Integer
    Private Declare Function GpSetEventDet Lib "apigpib1.dll" (ByVal hwnd As Integer, ByVal wMsg As Short, ByVal DetOn As Integer) As Integer
    Private Declare Function GpSetEventDec Lib "apigpib1.dll" (ByVal hwnd As Integer, ByVal wMsg As Short, ByVal DecOn As Integer) As Integer
    Private Declare Function GpSetEventIfc Lib "apigpib1.dll" (ByVal hwnd As Integer, ByVal wMsg As Short, ByVal IfcOn As Integer) As Integer
    Private Declare Function GpEnableNextEvent Lib "apigpib1.dll" () As Integer
    '(*C/VB関連追加分)********************************************************************
    Private Declare Function GpSrqEx Lib "apigpib1.dll" (ByVal Stb As Integer, ByVal Eoi As Integer, ByVal SrqSend As Integer) As Integer
    Private Declare Function GpUpperCode Lib "apigpib1.dll" (ByVal UpperCode As Integer) As Integer
    ''' <summary>
    ''' All three strings go out as ANSI by value, and Suffix is a plain Integer.
    ''' </summary>
    Private Declare Function GpCnvSettings Lib "apigpib1.dll" (ByVal Header As String, ByVal Footer As String, ByVal Sep As String, ByVal Suffix As Integer) As Integer
    Private Declare Function GpCnvSettingsToStr Lib "apigpib1.dll" (ByVal Plus As Integer, ByVal Digit As Integer, ByVal Cutdown As Integer) As Integer
    ''' <summary>
    ''' The string is passed in as ANSI, and the result comes back through the ByRef Double,
    ''' separate from the function's own Integer result.
    ''' </summary>
    Private Declare Function GpCnvStrToDbl Lib "apigpib1.dll" (ByVal Str_Renamed As String, ByRef DblData As Double) As Integer
    ''' <summary>
    ''' Array forms take the first element ByRef, so passing arr(0) hands over the start of the
    ''' array and the rest follows in memory. ArraySize is also ByRef and may be changed by the
    ''' call.
    ''' </summary>
    Private Declare Function GpCnvStrToDblArray Lib "apigpib1.dll" (ByVal Str_Renamed As String, ByRef DblData As Double, ByRef ArraySize As Integer) As Integer
    Private Declare Function GpCnvStrToFlt Lib "apigpib1.dll" (ByVal Str_Renamed As String, ByRef FltData As Single) As Integer
    Private Declare Function GpCnvStrToFltArray Lib "apigpib1.dll" (ByVal Str_Renamed As String, ByRef FltData As Single, ByRef ArraySize As Integer) As Integer
    ''' <summary>
    ''' In the number-to-string forms the string is the target buffer and StrSize is ByRef, the same
    ''' in/out length pattern as GpListen. The string must be allocated to the needed size before
    ''' the call and trimmed afterwards.
    ''' </summary>
    Private Declare Function GpCnvDblToStr Lib "apigpib1.dll" (ByVal Str_Renamed As String, ByRef StrSize As Integer, ByVal DblData As Double) As Integer
    Private Declare Function GpCnvDblArrayToStr Lib "apigpib1.dll" (ByVal Str_Renamed As String, ByRef StrSize As Integer, ByRef DblData As Double, ByVal ArraySize As Integer) As Integer
    Private Declare Function GpCnvFltToStr Lib "apigpib1.dll" (ByVal Str_Renamed As String, ByRef StrSize As Integer, ByVal FltData As Single) As Integer
    Private Declare Function GpCnvFltArrayToStr Lib "apigpib1.dll" (ByVal Str_Renamed As String, ByRef StrSize As Integer, ByRef FltData As Single, ByVal ArraySize As Integer) As Integer
    ''' <summary>
    ''' Same shape as GpPoll, with a third ByRef Integer, Psrq, that receives an additional value.
    ''' </summary>
    Private Declare Function GpPollEx Lib "apigpib1.dll" (ByRef Cmd As Integer, ByRef Pstb As Integer, ByRef Psrq As Integer) As Integer
    Private Declare Function GpSlowMode Lib "apigpib1.dll" (ByVal SlowMode As Integer) As Integer
    Private Declare Function GpCnvCvSettings Lib "apigpib1.dll" (ByRef Settings As Integer) As Integer
    ''' <summary>
    ''' These take raw bytes as a ByRef Byte, so a caller passes the first element of a byte array
    ''' holding 2, 4 or 8 bytes per value. The typed result comes back through the second ByRef
    ''' argument.
    ''' </summary>
    Private Declare Function GpCnvCvi Lib "apigpib1.dll" (ByRef TwoByteData As Byte, ByRef IntData As Short) As Integer
    Private Declare Function GpCnvCviArray Lib "apigpib1.dll" (ByRef TwoByteData As Byte, ByRef IntDataArray As Short, ByVal ArraySize As Integer) As Integer
    Private Declare Function GpCnvCvs Lib "apigpib1.dll" (ByRef FourByteData As Byte, ByRef FloatData As Single) As Integer
    Private Declare Function GpCnvCvsArray Lib "apigpib1.dll" (ByRef FourByteData As Byte, ByRef FloatDataArray As Single, ByVal ArraySize As Integer) As Integer
    Private Declare Function GpCnvCvd Lib "apigpib1.dll" (ByRef EightByteData As Byte, ByRef DoubleData As Double) As Integer
    Private Declare Function GpCnvCvdArray Lib "apigpib1.dll" (ByRef EightByteData As Byte, ByRef DoubleDataArray As Double, ByVal ArraySize As Integer) As Integer
    '(*ASYNC関数追加分)********************************************************************
    Private Declare Function GpTalkEx Lib "apigpib1.dll" (ByRef Cmd As Integer, ByRef Srlen As Integer, ByVal Srbuf As String) As Integer
    Private Declare Function GpTalkExBinary Lib "apigpib1.dll" Alias "GpTalkEx" (ByRef Cmd As Integer, ByRef Srlen As Integer, ByRef Srbuf As Byte) As Integer
    Private Declare Function GpListenEx Lib "apigpib1.dll" (ByRef Cmd As Integer, ByRef Srlen As Integer, ByVal Srbuf As String) As Integer
    Private Declare Function GpListenExBinary Lib "apigpib1.dll" Alias "GpListenEx" (ByRef Cmd As Integer, ByRef Srlen As Integer, ByRef Srbuf As Byte) As Integer
    Private Declare Function GpTalkAsync Lib "apigpib1.dll" (ByRef Cmd As Integer, ByRef Srlen As Integer, ByVal Srbuf As String) As Integer
    Private Declare Function GpTalkAsyncBinary Lib "apigpib1.dll" Alias "GpTalkAsync" (ByRef Cmd As Integer, ByRef Srlen As Integer, ByRef Srbuf As Byte) As Integer
    Private Declare Function GpListenAsync Lib "apigpib1.dll" (ByRef Cmd As Integer, ByRef Srlen As Integer, ByVal Srbuf As String) As Integer
    ''' <summary>
    ''' This VB form passes the buffer as a plain Integer by value rather than as a string or a byte
    ''' reference. Any Integer-sized value, such as a GlobalAlloc result, fits that parameter.
    ''' </summary>
    Private Declare Function GpListenAsyncVB Lib "apigpib1.dll" Alias "GpListenAsync" (ByRef Cmd As Integer, ByRef Srlen As Integer, ByVal Srbuf As Integer) As Integer
    Private Declare Function GpListenAsyncBinary Lib "apigpib1.dll" Alias "GpListenAsync" (ByRef Cmd As Integer, ByRef Srlen As Integer, ByRef Srbuf As Byte) As Integer
    Private Declare Function GpCommandAsync Lib "apigpib1.dll" (ByRef Cmd As Integer) As Integer
    ''' <summary>
    ''' WaitFlag goes in by value, and ErrCode comes back ByRef alongside the function result.
    ''' </summary>
    Private Declare Function GpCheckAsync Lib "apigpib1.dll" (ByVal WaitFlag As Integer, ByRef ErrCode As Integer) As Integer
    Private Declare Function GpStopAsync Lib "apigpib1.dll" () As Integer
    '(*新関数追加分)********************************************************************
    Private Declare Function GpDevFindEx Lib "apigpib1.dll" (ByVal Pad As Short, ByVal Sad As Short, ByRef Result As Short) As Integer
    ''' <summary>
    ''' Like GpBoardsts with a leading SetFlag argument. Preg is ByRef, as in the plain form.
    ''' </summary>
    Private Declare Function GpBoardstsEx Lib "apigpib1.dll" (ByVal SetFlag As Integer, ByVal Reg As Integer, ByRef Preg As Integer) As Integer
    ''' <summary>
    ''' GpCommand is a second name for the GpComand entry point.
    ''' </summary>
    Private Declare Function GpCommand Lib "apigpib1.dll" Alias "GpComand" (ByRef Cmd As Integer) As Integer
    Private Declare Function GpSmoothMode Lib "apigpib1.dll" (ByVal Mode As Integer) As Integer

    ''' <summary>
    ''' A Declare binds only at its first call, so a DLL named in these groups has to be present
    ''' only when one of its functions is actually called.
    ''' </summary>
    Private Declare Function GpIni2 Lib "apigpib2.dll" () As Integer
    ''' <summary>
    ''' The apigpib2.dll group repeats the apigpib1.dll names with a 2 appended. Where no Alias is
    ''' given, the VB name itself, such as GpIfc2, is the export looked up in that library.
    ''' </summary>
    Private Declare Function GpIfc2 Lib "apigpib2.dll" (ByVal Ifctime As Integer) As Integer
    Private Declare Function GpRen2 Lib "apigpib2.dll" () As Integer
    Private Declare Function GpResetren2 Lib "apigpib2.dll" () As Integer
    Private Declare Function GpTalk2 Lib "apigpib2.dll" (ByRef Cmd As Integer, ByVal Srlen As Integer, ByVal Srbuf As String) As Integer
    ''' <summary>
    ''' Here the Alias is the suffixed export name GpTalk2. The binary form therefore reaches the
    ''' same entry point as GpTalk2 but passes a Byte reference instead of an ANSI string.
    ''' </summary>
    Private Declare Function GpTalkBinary2 Lib "apigpib2.dll" Alias "GpTalk2" (ByRef Cmd As Integer, ByVal Srlen As Integer, ByRef Srbuf As Byte) As Integer
    Private Declare Function GpListen2 Lib "apigpib2.dll" (ByRef Cmd As Integer, ByRef Srlen As Integer, ByVal Srbuf As String) As Integer
    Private Declare Function GpListenBinary2 Lib "apigpib2.dll" Alias "GpListen2" (ByRef Cmd As Integer, ByRef Srlen As Integer, ByRef Srbuf As Byte) As Integer
    Private Declare Function GpPoll2 Lib "apigpib2.dll" (ByRef Cmd As Integer, ByRef Pstb As Integer) As Integer
    Private Declare Function GpSrq2 Lib "apigpib2.dll" (ByVal Eoi As Integer) As Integer
    Private Declare Function GpStb2 Lib "apigpib2.dll" (ByVal Stb As Integer) As Integer
    Private Declare Function GpDelim2 Lib "apigpib2.dll" (ByVal Delim As Integer, ByVal Eoi As Integer) As Integer
    Private Declare Function GpTimeout2 Lib "apigpib2.dll" (ByVal Timeout As Integer) As Integer
    Private Declare Function GpChkstb2 Lib "apigpib2.dll" (ByRef Stb As Integer, ByRef Eoi As Integer) As Integer
    Private Declare Function GpReadreg2 Lib "apigpib2.dll" (ByVal Reg As Integer, ByRef Preg As Integer) As Integer
    Private Declare Function GpDma2 Lib "apigpib2.dll" (ByVal Dmamode As Integer, ByVal Dmach As Integer) As Integer
    Private Declare Function GpExit2 Lib "apigpib2.dll" () As Integer
    ''' <summary>
    ''' GpComand2 is bound under this spelling. GpCommand2, further down, is a second VB name
    ''' aliased to the same export.
    ''' </summary>
    Private Declare Function GpComand2 Lib "apigpib2.dll" (ByRef Cmd As Integer) As Integer
    Private Declare Function GpStstop2 Lib "apigpib2.dll" (ByVal Stp As Integer) As Integer
    Private Declare Function GpDmastop2 Lib "apigpib2.dll" () As Integer
    Private Declare Function GpPpollmode2 Lib "apigpib2.dll" (ByVal Pmode As Integer) As Integer
    Private Declare Function GpStppoll2 Lib "apigpib2.dll" (ByRef Cmd As Integer, ByVal Stppu As Integer) As Integer
    Private Declare Function GpExppoll2 Lib "apigpib2.dll" (ByRef Pprdata As Integer) As Integer
    Private Declare Function GpStwait2 Lib "apigpib2.dll" (ByVal Buscode As Integer) As Integer
    Private Declare Function GpWaittime2 Lib "apigpib2.dll" (ByVal Timeout As Integer) As Integer
    Private Declare Function GpReadbus2 Lib "apigpib2.dll" (ByRef Bussta As Integer) As Integer
    Private Declare Function GpSfile2 Lib "apigpib2.dll" (ByRef Cmd As Integer, ByVal Srlen As Integer, ByVal Fname As String) As Integer
    Private Declare Function GpRfile2 Lib "apigpib2.dll" (ByRef Cmd As Integer, ByVal Srlen As Integer, ByVal Fname As String) As Integer
    Private Declare Function GpSdc2 Lib "apigpib2.dll" (ByVal Adr As Integer) As Integer
    Private Declare Function GpDcl2 Lib "apigpib2.dll" () As Integer
    Private Declare Function GpGet2 Lib "apigpib2.dll" (ByVal Adr As Integer) As Integer
    Private Declare Function GpGtl2 Lib "apigpib2.dll" (ByVal Adr As Integer) As Integer
    Private Declare Function GpLlo2 Lib "apigpib2.dll" () As Integer
    Private Declare Function GpTct2 Lib "apigpib2.dll" (ByVal Adr As Integer) As Integer
    Private Declare Function GpCrst2 Lib "apigpib2.dll" (ByVal Adr As Integer) As Integer
    Private Declare Function GpCopc2 Lib "apigpib2.dll" (ByVal Adr As Integer) As Integer
    Private Declare Function GpCwai2 Lib "apigpib2.dll" (ByVal Adr As Integer) As Integer
    Private Declare Function GpCcls2 Lib "apigpib2.dll" (ByVal Adr As Integer) As Integer
    Private Declare Function GpCtrg2 Lib "apigpib2.dll" (ByVal Adr As Integer) As Integer
    Private Declare Function GpCpre2 Lib "apigpib2.dll" (ByVal Adr As Integer, ByVal Stb As Integer) As Integer
    Private Declare Function GpCese2 Lib "apigpib2.dll" (ByVal Adr As Integer, ByVal Stb As Integer) As Integer
    Private Declare Function GpCsre2 Lib "apigpib2.dll" (ByVal Adr As Integer, ByVal Stb As Integer) As Integer
    ''' <summary>
    ''' The query declarations keep the address, in/out Srlen and writable string-buffer pattern of
    ''' the apigpib1.dll group. The same pre-sizing of the string applies.
    ''' </summary>
    Private Declare Function GpQidn2 Lib "apigpib2.dll" (ByVal Adr As Integer, ByRef Srlen As Integer, ByVal Srbuf As String) As Integer
    Private Declare Function GpQopt2 Lib "apigpib2.dll" (ByVal Adr As Integer, ByRef Srlen As Integer, ByVal Srbuf As String) As Integer
    Private Declare Function GpQpud2 Lib "apigpib2.dll" (ByVal Adr As Integer, ByRef Srlen As Integer, ByVal Srbuf As String) As Integer
    Private Declare Function GpQrdt2 Lib "apigpib2.dll" (ByVal Adr As Integer, ByRef Srlen As Integer, ByVal Srbuf As String) As Integer
    Private Declare Function GpQcal2 Lib "apigpib2.dll" (ByVal Adr As Integer, ByRef Srlen As Integer, ByVal Srbuf As String) As Integer
    Private Declare Function GpQlrn2 Lib "apigpib2.dll" (ByVal Adr As Integer, ByRef Srlen As Integer, ByVal Srbuf As String) As Integer
    Private Declare Function GpQtst2 Lib "apigpib2.dll" (ByVal Adr As Integer, ByRef Srlen As Integer, ByVal Srbuf As String) As Integer
    Private Declare Function GpQopc2 Lib "apigpib2.dll" (ByVal Adr As Integer, ByRef Srlen As Integer, ByVal Srbuf As String) As Integer
    Private Declare Function GpQemc2 Lib "apigpib2.dll" (ByVal Adr As Integer, ByRef Srlen As Integer, ByVal Srbuf As String) As Integer
    Private Declare Function GpQgmc2 Lib "apigpib2.dll" (ByVal Adr As Integer, ByRef Srlen As Integer, ByVal Srbuf As String) As Integer
    Private Declare Function GpQlmc2 Lib "apigpib2.dll" (ByVal Adr As Integer, ByRef Srlen As Integer, ByVal Srbuf As String) As Integer
    Private Declare Function GpQist2 Lib "apigpib2.dll" (ByVal Adr As Integer, ByRef Srlen As Integer, ByVal Srbuf As String) As Integer
    Private Declare Function GpQpre2 Lib "apigpib2.dll" (ByVal Adr As Integer, ByRef Srlen As Integer, ByVal Srbuf As String) As Integer
    Private Declare Function GpQese2 Lib "apigpib2.dll" (ByVal Adr As Integer, ByRef Srlen As Integer, ByVal Srbuf As String) As Integer
    Private Declare Function GpQesr2 Lib "apigpib2.dll" (ByVal Adr As Integer, ByRef Srlen As Integer, ByVal Srbuf As String) As Integer
    Private Declare Function GpQpsc2 Lib "apigpib2.dll" (ByVal Adr As Integer, ByRef Srlen As Integer, ByVal Srbuf As String) As Integer
    Private Declare Function GpQsre2 Lib "apigpib2.dll" (ByVal Adr As Integer, ByRef Srlen As Integer, ByVal Srbuf As String) As Integer
    Private Declare Function GpQstb2 Lib "apigpib2.dll" (ByVal Adr As Integer, ByRef Srlen As Integer, ByVal Srbuf As String) As Integer
    Private Declare Function GpQddt2 Lib "apigpib2.dll" (ByVal Adr As Integer, ByRef Srlen As Integer, ByVal Srbuf As String) As Integer
    Private Declare Function GpTaLaBit2 Lib "apigpib2.dll" (ByVal GpTaLaSts As Integer) As Integer
    Private Declare Function GpBoardsts2 Lib "apigpib2.dll" (ByVal Reg As Integer, ByRef Preg As Integer) As Integer
    Private Declare Function GpSrqEvent2 Lib "apigpib2.dll" (ByVal hwnd As Integer, ByVal wMsg As Short, ByVal SrqOn As Integer) As Integer
    Private Declare Function GpSrqEventEx2 Lib "apigpib2.dll" (ByVal hwnd As Integer, ByVal wMsg As Short, ByVal SrqOn As Integer) As Integer
    Private Declare Function GpSrqOn2 Lib "apigpib2.dll" () As Integer
    Private Declare Function GpDevFind2 Lib "apigpib2.dll" (ByRef Fstb As Integer) As Integer
    Private Declare Function GpInpB2 Lib "apigpib2.dll" (ByVal Port As Short) As Byte
    Private Declare Function GpInpW2 Lib "apigpib2.dll" (ByVal Port As Short) As Short
    Private Declare Function GpInpD2 Lib "apigpib2.dll" (ByVal Port As Short) As Integer
    Private Declare Function GpOutB2 Lib "apigpib2.dll" (ByVal Port As Short, ByVal Dat As Byte) As Byte
    Private Declare Function GpOutW2 Lib "apigpib2.dll" (ByVal Port As Short, ByVal Dat As Short) As Short
    Private Declare Function GpOutD2 Lib "apigpib2.dll" (ByVal Port As Short, ByVal Dat As Integer) As Integer
    Private Declare Function GpSetEvent2 Lib "apigpib2.dll" (ByVal EventOn As Integer) As Integer
    Private Declare Function GpSetEventSrq2 Lib "apigpib2.dll" (ByVal hwnd As Integer, ByVal wMsg As Short, ByVal SrqOn As Integer) As Integer
    Private Declare Function GpSetEventDet2 Lib "apigpib2.dll" (ByVal hwnd As Integer, ByVal wMsg As Short, ByVal DetOn As Integer) As Integer
    Private Declare Function GpSetEventDec2 Lib "apigpib2.dll" (ByVal hwnd As Integer, ByVal wMsg As Short, ByVal DecOn As Integer) As Integer
    Private Declare Function GpSetEventIfc2 Lib "apigpib2.dll" (ByVal hwnd As Integer, ByVal wMsg As Short, ByVal IfcOn As Integer) As Integer
    Private Declare Function GpEnableNextEvent2 Lib "apigpib2.dll" () As Integer
    '(*C/VB関連追加分)********************************************************************
    Private Declare Function GpSrqEx2 Lib "apigpib2.dll" (ByVal Stb As Integer, ByVal Eoi As Integer, ByVal SrqSend As Integer) As Integer
    Private Declare Function GpUpperCode2 Lib "apigpib2.dll" (ByVal UpperCode As Integer) As Integer
    Private Declare Function GpCnvSettings2 Lib "apigpib2.dll" (ByVal Header As String, ByVal Footer As String, ByVal Sep As String, ByVal Suffix As Integer) As Integer
    Private Declare Function GpCnvSettingsToStr2 Lib "apigpib2.dll" (ByVal Plus As Integer, ByVal Digit As Integer, ByVal Cutdown As Integer) As Integer
    Private Declare Function GpCnvStrToDbl2 Lib "apigpib2.dll" (ByVal Str_Renamed As String, ByRef DblData As Double) As Integer
    Private Declare Function GpCnvStrToDblArray2 Lib "apigpib2.dll" (ByVal Str_Renamed As String, ByRef DblData As Double, ByRef ArraySize As Integer) As Integer
    Private Declare Function GpCnvStrToFlt2 Lib "apigpib2.dll" (ByVal Str_Renamed As String, ByRef FltData As Single) As Integer
    Private Declare Function GpCnvStrToFltArray2 Lib "apigpib2.dll" (ByVal Str_Renamed As String, ByRef FltData As Single, ByRef ArraySize As Integer) As Integer
    Private Declare Function GpCnvDblToStr2 Lib "apigpib2.dll" (ByVal Str_Renamed As String, ByRef StrSize As Integer, ByVal DblData As Double) As Integer
    Private Declare Function GpCnvDblArrayToStr2 Lib "apigpib2.dll" (ByVal Str_Renamed As String, ByRef StrSize As Integer, ByRef DblData As Double, ByVal ArraySize As Integer) As Integer
    Private Declare Function GpCnvFltToStr2 Lib "apigpib2.dll" (ByVal Str_Renamed As String, ByRef StrSize As Integer, ByVal FltData As Single) As Integer
    Private Declare Function GpCnvFltArrayToStr2 Lib "apigpib2.dll" (ByVal Str_Renamed As String, ByRef StrSize As Integer, ByRef FltData As Single, ByVal ArraySize As Integer) As Integer
    Private Declare Function GpPollEx2 Lib "apigpib2.dll" (ByRef Cmd As Integer, ByRef Pstb As Integer, ByRef Psrq As Integer) As Integer
    Private Declare Function GpSlowMode2 Lib "apigpib2.dll" (ByVal SlowMode As Integer) As Integer
    Private Declare Function GpCnvCvSettings2 Lib "apigpib2.dll" (ByRef Settings As Integer) As Integer
    Private Declare Function GpCnvCvi2 Lib "apigpib2.dll" (ByRef TwoByteData As Byte, ByRef IntData As Short) As Integer
    Private Declare Function GpCnvCviArray2 Lib "apigpib2.dll" (ByRef TwoByteData As Byte, ByRef IntDataArray As Short, ByVal ArraySize As Integer) As Integer
    Private Declare Function GpCnvCvs2 Lib "apigpib2.dll" (ByRef FourByteData As Byte, ByRef FloatData As Single) As Integer
    Private Declare Function GpCnvCvsArray2 Lib "apigpib2.dll" (ByRef FourByteData As Byte, ByRef FloatDataArray As Single, ByVal ArraySize As Integer) As Integer
    Private Declare Function GpCnvCvd2 Lib "apigpib2.dll" (ByRef EightByteData As Byte, ByRef DoubleData As Double) As Integer
    Private Declare Function GpCnvCvdArray2 Lib "apigpib2.dll" (ByRef EightByteData As Byte, ByRef DoubleDataArray As Double, ByVal ArraySize As Integer) As Integer
    '(*ASYNC関数追加分)********************************************************************
    Private Declare Function GpTalkEx2 Lib "apigpib2.dll" (ByRef Cmd As Integer, ByRef Srlen As Integer, ByVal Srbuf As String) As Integer
    Private Declare Function GpTalkExBinary2 Lib "apigpib2.dll" Alias "GpTalkEx2" (ByRef Cmd As Integer, ByRef Srlen As Integer, ByRef Srbuf As Byte) As Integer
    Private Declare Function GpListenEx2 Lib "apigpib2.dll" (ByRef Cmd As Integer, ByRef Srlen As Integer, ByVal Srbuf As String) As Integer
    Private Declare Function GpListenExBinary2 Lib "apigpib2.dll" Alias "GpListenEx2" (ByRef Cmd As Integer, ByRef Srlen As Integer, ByRef Srbuf As Byte) As Integer
    Private Declare Function GpTalkAsync2 Lib "apigpib2.dll" (ByRef Cmd As Integer, ByRef Srlen As Integer, ByVal Srbuf As String) As Integer
    Private Declare Function GpTalkAsyncBinary2 Lib "apigpib2.dll" Alias "GpTalkAsync" (ByRef Cmd As Integer, ByRef Srlen As Integer, ByRef Srbuf As Byte) As Integer
    Private Declare Function GpListenAsync2 Lib "apigpib2.dll" (ByRef Cmd As Integer, ByRef Srlen As Integer, ByVal Srbuf As String) As Integer
    Private Declare Function GpListenAsyncVB2 Lib "apigpib2.dll" Alias "GpListenAsync" (ByRef Cmd As Integer, ByRef Srlen As Integer, ByVal Srbuf As Integer) As Integer
    Private Declare Function GpListenAsyncBinary2 Lib "apigpib2.dll" Alias "GpListenAsync" (ByRef Cmd As Integer, ByRef Srlen As Integer, ByRef Srbuf As Byte) As Integer
    Private Declare Function GpCommandAsync2 Lib "apigpib2.dll" (ByRef Cmd As Integer) As Integer
    Private Declare Function GpCheckAsync2 Lib "apigpib2.dll" (ByVal WaitFlag As Integer, ByRef ErrCode As Integer) As Integer
    Private Declare Function GpStopAsync2 Lib "apigpib2.dll" () As Integer
    '(*新関数追加分)********************************************************************
    Private Declare Function GpDevFindEx2 Lib "apigpib2.dll" (ByVal Pad As Short, ByVal Sad As Short, ByRef Result As Short) As Integer
    Private Declare Function GpBoardstsEx2 Lib "apigpib2.dll" (ByVal SetFlag As Integer, ByVal Reg As Integer, ByRef Preg As Integer) As Integer
    ''' <summary>
    ''' Second VB name for the GpComand2 export, matching the GpCommand alias in the first group.
    ''' </summary>
    Private Declare Function GpCommand2 Lib "apigpib2.dll" Alias "GpComand2" (ByRef Cmd As Integer) As Integer
    Private Declare Function GpSmoothMode2 Lib "apigpib2.dll" (ByVal Mode As Integer) As Integer

    ''' <summary>
    ''' The apigpib3.dll group follows the same naming with a 3 suffix. Each Declare is bound on its
    ''' own at first call, so this group can sit in the class whether or not that library is
    ''' installed.
    ''' </summary>
    Private Declare Function GpIni3 Lib "apigpib3.dll" () As Integer
    Private Declare Function GpIfc3 Lib "apigpib3.dll" (ByVal Ifctime As Integer) As Integer
    Private Declare Function GpRen3 Lib "apigpib3.dll" () As Integer
    Private Declare Function GpResetren3 Lib "apigpib3.dll" () As Integer
    Private Declare Function GpTalk3 Lib "apigpib3.dll" (ByRef Cmd As Integer, ByVal Srlen As Integer, ByVal Srbuf As String) As Integer
    Private Declare Function GpTalkBinary3 Lib "apigpib3.dll" Alias "GpTalk3" (ByRef Cmd As Integer, ByVal Srlen As Integer, ByRef Srbuf As Byte) As Integer
    Private Declare Function GpListen3 Lib "apigpib3.dll" (ByRef Cmd As Integer, ByRef Srlen As Integer, ByVal Srbuf As String) As Integer
    Private Declare Function GpListenBinary3 Lib "apigpib3.dll" Alias "GpListen3" (ByRef Cmd As Integer, ByRef Srlen As Integer, ByRef Srbuf As Byte) As Integer
    Private Declare Function GpPoll3 Lib "apigpib3.dll" (ByRef Cmd As Integer, ByRef Pstb As Integer) As Integer
    Private Declare Function GpSrq3 Lib "apigpib3.dll" (ByVal Eoi As Integer) As Integer
    Private Declare Function GpStb3 Lib "apigpib3.dll" (ByVal Stb As Integer) As Integer
    Private Declare Function GpDelim3 Lib "apigpib3.dll" (ByVal Delim As Integer, ByVal Eoi As Integer) As Integer
    Private Declare Function GpTimeout3 Lib "apigpib3.dll" (ByVal Timeout As Integer) As Integer
    Private Declare Function GpChkstb3 Lib "apigpib3.dll" (ByRef Stb As Integer, ByRef Eoi As Integer) As Integer
    Private Declare Function GpReadreg3 Lib "apigpib3.dll" (ByVal Reg As Integer, ByRef Preg As Integer) As Integer
    Private Declare Function GpDma3 Lib "apigpib3.dll" (ByVal Dmamode As Integer, ByVal Dmach As Integer) As Integer
    Private Declare Function GpExit3 Lib "apigpib3.dll" () As Integer
    Private Declare Function GpComand3 Lib "apigpib3.dll" (ByRef Cmd As Integer) As Integer
    Private Declare Function GpStstop3 Lib "apigpib3.dll" (ByVal Stp As Integer) As Integer
    Private Declare Function GpDmastop3 Lib "apigpib3.dll" () As Integer
    Private Declare Function GpPpollmode3 Lib "apigpib3.dll" (ByVal Pmode As Integer) As Integer
    Private Declare Function GpStppoll3 Lib "apigpib3.dll" (ByRef Cmd As Integer, ByVal Stppu As Integer) As Integer
    Private Declare Function GpExppoll3 Lib "apigpib3.dll" (ByRef Pprdata As Integer) As Integer
    Private Declare Function GpStwait3 Lib "apigpib3.dll" (ByVal Buscode As Integer) As Integer
    Private Declare Function GpWaittime3 Lib "apigpib3.dll" (ByVal Timeout As Integer) As Integer
    Private Declare Function GpReadbus3 Lib "apigpib3.dll" (ByRef Bussta As Integer) As Integer
    Private Declare Function GpSfile3 Lib "apigpib3.dll" (ByRef Cmd As Integer, ByVal Srlen As Integer, ByVal Fname As String) As Integer
    Private Declare Function GpRfile3 Lib "apigpib3.dll" (ByRef Cmd As Integer, ByVal Srlen As Integer, ByVal Fname As String) As Integer
    Private Declare Function GpSdc3 Lib "apigpib3.dll" (ByVal Adr As Integer) As Integer
    Private Declare Function GpDcl3 Lib "apigpib3.dll" () As Integer
    Private Declare Function GpGet3 Lib "apigpib3.dll" (ByVal Adr As Integer) As Integer
    Private Declare Function GpGtl3 Lib "apigpib3.dll" (ByVal Adr As Integer) As Integer
    Private Declare Function GpLlo3 Lib "apigpib3.dll" () As Integer
    Private Declare Function GpTct3 Lib "apigpib3.dll" (ByVal Adr As Integer) As Integer
    Private Declare Function GpCrst3 Lib "apigpib3.dll" (ByVal Adr As Integer) As Integer
    Private Declare Function GpCopc3 Lib "apigpib3.dll" (ByVal Adr As Integer) As Integer
    Private Declare Function GpCwai3 Lib "apigpib3.dll" (ByVal Adr As Integer) As Integer
    Private Declare Function GpCcls3 Lib "apigpib3.dll" (ByVal Adr As Integer) As Integer
    Private Declare Function GpCtrg3 Lib "apigpib3.dll" (ByVal Adr As Integer) As Integer
    Private Declare Function GpCpre3 Lib "apigpib3.dll" (ByVal Adr As Integer, ByVal Stb As Integer) As Integer
    Private Declare Function GpCese3 Lib "apigpib3.dll" (ByVal Adr As Integer, ByVal Stb As Integer) As Integer
    Private Declare Function GpCsre3 Lib "apigpib3.dll" (ByVal Adr As Integer, ByVal Stb As Integer) As Integer
    Private Declare Function GpQidn3 Lib "apigpib3.dll" (ByVal Adr As Integer, ByRef Srlen As Integer, ByVal Srbuf As String) As Integer
    Private Declare Function GpQopt3 Lib "apigpib3.dll" (ByVal Adr As Integer, ByRef Srlen As Integer, ByVal Srbuf As String) As Integer
    Private Declare Function GpQpud3 Lib "apigpib3.dll" (ByVal Adr As Integer, ByRef Srlen As Integer, ByVal Srbuf As String) As Integer
    Private Declare Function GpQrdt3 Lib "apigpib3.dll" (ByVal Adr As Integer, ByRef Srlen As Integer, ByVal Srbuf As String) As Integer
    Private Declare Function GpQcal3 Lib "apigpib3.dll" (ByVal Adr As Integer, ByRef Srlen As Integer, ByVal Srbuf As String) As Integer
    Private Declare Function GpQlrn3 Lib "apigpib3.dll" (ByVal Adr As Integer, ByRef Srlen As Integer, ByVal Srbuf As String) As Integer
    Private Declare Function GpQtst3 Lib "apigpib3.dll" (ByVal Adr As Integer, ByRef Srlen As Integer, ByVal Srbuf As String) As Integer
    Private Declare Function GpQopc3 Lib "apigpib3.dll" (ByVal Adr As Integer, ByRef Srlen As Integer, ByVal Srbuf As String) As Integer
    Private Declare Function GpQemc3 Lib "apigpib3.dll" (ByVal Adr As Integer, ByRef Srlen As Integer, ByVal Srbuf As String) As Integer
    Private Declare Function GpQgmc3 Lib "apigpib3.dll" (ByVal Adr As Integer, ByRef Srlen As Integer, ByVal Srbuf As String) As Integer
    Private Declare Function GpQlmc3 Lib "apigpib3.dll" (ByVal Adr As Integer, ByRef Srlen As Integer, ByVal Srbuf As String) As Integer
    Private Declare Function GpQist3 Lib "apigpib3.dll" (ByVal Adr As Integer, ByRef Srlen As Integer, ByVal Srbuf As String) As Integer
    Private Declare Function GpQpre3 Lib "apigpib3.dll" (ByVal Adr As Integer, ByRef Srlen As Integer, ByVal Srbuf As String) As Integer
    Private Declare Function GpQese3 Lib "apigpib3.dll" (ByVal Adr As Integer, ByRef Srlen As Integer, ByVal Srbuf As String) As Integer
    Private Declare Function GpQesr3 Lib "apigpib3.dll" (ByVal Adr As Integer, ByRef Srlen As Integer, ByVal Srbuf As String) As Integer
    Private Declare Function GpQpsc3 Lib "apigpib3.dll" (ByVal Adr As Integer, ByRef Srlen As Integer, ByVal Srbuf As String) As Integer
    Private Declare Function GpQsre3 Lib "apigpib3.dll" (ByVal Adr As Integer, ByRef Srlen As Integer, ByVal Srbuf As String) As Integer
    Private Declare Function GpQstb3 Lib "apigpib3.dll" (ByVal Adr As Integer, ByRef Srlen As Integer, ByVal Srbuf As String) As Integer
    Private Declare Function GpQddt3 Lib "apigpib3.dll" (ByVal Adr As Integer, ByRef Srlen As Integer, ByVal Srbuf As String) As Integer
    Private Declare Function GpTaLaBit3 Lib "apigpib3.dll" (ByVal GpTaLaSts As Integer) As Integer
    Private Declare Function GpBoardsts3 Lib "apigpib3.dll" (ByVal Reg As Integer, ByRef Preg As Integer) As Integer
    Private Declare Function GpSrqEvent3 Lib "apigpib3.dll" (ByVal hwnd As Integer, ByVal wMsg As Short, ByVal SrqOn As Integer) As Integer
    Private Declare Function GpSrqEventEx3 Lib "apigpib3.dll" (ByVal hwnd As Integer, ByVal wMsg As Short, ByVal SrqOn As Integer) As Integer
    Private Declare Function GpSrqOn3 Lib "apigpib3.dll" () As Integer
    Private Declare Function GpDevFind3 Lib "apigpib3.dll" (ByRef Fstb As Integer) As Integer
    Private Declare Function GpInpB3 Lib "apigpib1.dll" (ByVal Port As Short) As Byte
    Private Declare Function GpInpW3 Lib "apigpib1.dll" (ByVal Port As Short) As Short
    Private Declare Function GpInpD3 Lib "apigpib1.dll" (ByVal Port As Short) As Integer
    Private Declare Function GpOutB3 Lib "apigpib3.dll" (ByVal Port As Short, ByVal Dat As Byte) As Byte
    Private Declare Function GpOutW3 Lib "apigpib3.dll" (ByVal Port As Short, ByVal Dat As Short) As Short
    Private Declare Function GpOutD3 Lib "apigpib3.dll" (ByVal Port As Short, ByVal Dat As Integer) As Integer
    Private Declare Function GpSetEvent3 Lib "apigpib3.dll" (ByVal EventOn As Integer) As Integer
    Private Declare Function GpSetEventSrq3 Lib "apigpib3.dll" (ByVal hwnd As Integer, ByVal wMsg As Short, ByVal SrqOn As Integer) As Integer
    Private Declare Function GpSetEventDet3 Lib "apigpib3.dll" (ByVal hwnd As Integer, ByVal wMsg As Short, ByVal DetOn As Integer) As Integer
    Private Declare Function GpSetEventDec3 Lib "apigpib3.dll" (ByVal hwnd As Integer, ByVal wMsg As Short, ByVal DecOn As Integer) As Integer
    Private Declare Function GpSetEventIfc3 Lib "apigpib3.dll" (ByVal hwnd As Integer, ByVal wMsg As Short, ByVal IfcOn As Integer) As Integer
    Private Declare Function GpEnableNextEvent3 Lib "apigpib3.dll" () As Integer
    '(*C/VB関連追加分)********************************************************************
    Private Declare Function GpSrqEx3 Lib "apigpib3.dll" (ByVal Stb As Integer, ByVal Eoi As Integer, ByVal SrqSend As Integer) As Integer
    Private Declare Function GpUpperCode3 Lib "apigpib3.dll" (ByVal UpperCode As Integer) As Integer
    Private Declare Function GpCnvSettings3 Lib "apigpib3.dll" (ByVal Header As String, ByVal Footer As String, ByVal Sep As String, ByVal Suffix As Integer) As Integer
    Private Declare Function GpCnvSettingsToStr3 Lib "apigpib3.dll" (ByVal Plus As Integer, ByVal Digit As Integer, ByVal Cutdown As Integer) As Integer
    Private Declare Function GpCnvStrToDbl3 Lib "apigpib3.dll" (ByVal Str_Renamed As String, ByRef DblData As Double) As Integer
    Private Declare Function GpCnvStrToDblArray3 Lib "apigpib3.dll" (ByVal Str_Renamed As String, ByRef DblData As Double, ByRef ArraySize As Integer) As Integer
    Private Declare Function GpCnvStrToFlt3 Lib "apigpib3.dll" (ByVal Str_Renamed As String, ByRef FltData As Single) As Integer
    Private Declare Function GpCnvStrToFltArray3 Lib "apigpib3.dll" (ByVal Str_Renamed As String, ByRef FltData As Single, ByRef ArraySize As Integer) As Integer
    Private Declare Function GpCnvDblToStr3 Lib "apigpib3.dll" (ByVal Str_Renamed As String, ByRef StrSize As Integer, ByVal DblData As Double) As Integer
    Private Declare Function GpCnvDblArrayToStr3 Lib "apigpib3.dll" (ByVal Str_Renamed As String, ByRef StrSize As Integer, ByRef DblData As Double, ByVal ArraySize As Integer) As Integer
    Private Declare Function GpCnvFltToStr3 Lib "apigpib3.dll" (ByVal Str_Renamed As String, ByRef StrSize As Integer, ByVal FltData As Single) As Integer
    Private Declare Function GpCnvFltArrayToStr3 Lib "apigpib3.dll" (ByVal Str_Renamed As String, ByRef StrSize As Integer, ByRef FltData As Single, ByVal ArraySize As Integer) As Integer
    Private Declare Function GpPollEx3 Lib "apigpib3.dll" (ByRef Cmd As Integer, ByRef Pstb As Integer, ByRef Psrq As Integer) As Integer
    Private Declare Function GpSlowMode3 Lib "apigpib3.dll" (ByVal SlowMode As Integer) As Integer
    Private Declare Function GpCnvCvSettings3 Lib "apigpib3.dll" (ByRef Settings As Integer) As Integer
    Private Declare Function GpCnvCvi3 Lib "apigpib3.dll" (ByRef TwoByteData As Byte, ByRef IntData As Short) As Integer
    Private Declare Function GpCnvCviArray3 Lib "apigpib3.dll" (ByRef TwoByteData As Byte, ByRef IntDataArray As Short, ByVal ArraySize As Integer) As Integer
    Private Declare Function GpCnvCvs3 Lib "apigpib3.dll" (ByRef FourByteData As Byte, ByRef FloatData As Single) As Integer
    Private Declare Function GpCnvCvsArray3 Lib "apigpib3.dll" (ByRef FourByteData As Byte, ByRef FloatDataArray As Single, ByVal ArraySize As Integer) As Integer
    Private Declare Function GpCnvCvd3 Lib "apigpib3.dll" (ByRef EightByteData As Byte, ByRef DoubleData As Double) As Integer
    Private Declare Function GpCnvCvdArray3 Lib "apigpib3.dll" (ByRef EightByteData As Byte, ByRef DoubleDataArray As Double, ByVal ArraySize As Integer) As Integer
    '(*ASYNC関数追加分)********************************************************************
    Private Declare Function GpTalkEx3 Lib "apigpib3.dll" (ByRef Cmd As Integer, ByRef Srlen As Integer, ByVal Srbuf As String) As Integer
    Private Declare Function GpTalkExBinary3 Lib "apigpib3.dll" Alias "GpTalkEx3" (ByRef Cmd As Integer, ByRef Srlen As Integer, ByRef Srbuf As Byte) As Integer
    Private Declare Function GpListenEx3 Lib "apigpib3.dll" (ByRef Cmd As Integer, ByRef Srlen As Integer, ByVal Srbuf As String) As Integer
    Private Declare Function GpListenExBinary3 Lib "apigpib3.dll" Alias "GpListenEx3" (ByRef Cmd As Integer, ByRef Srlen As Integer, ByRef Srbuf As Byte) As Integer
    Private Declare Function GpTalkAsync3 Lib "apigpib3.dll" (ByRef Cmd As Integer, ByRef Srlen As Integer, ByVal Srbuf As String) As Integer
    Private Declare Function GpTalkAsyncBinary3 Lib "apigpib3.dll" Alias "GpTalkAsync" (ByRef Cmd As Integer, ByRef Srlen As Integer, ByRef Srbuf As Byte) As Integer
    Private Declare Function GpListenAsync3 Lib "apigpib3.dll" (ByRef Cmd As Integer, ByRef Srlen As Integer, ByVal Srbuf As String) As Integer
    Private Declare Function GpListenAsyncVB3 Lib "apigpib3.dll" Alias "GpListenAsync" (ByRef Cmd As Integer, ByRef Srlen As Integer, ByVal Srbuf As Integer) As Integer
    Private Declare Function GpListenAsyncBinary3 Lib "apigpib3.dll" Alias "GpListenAsync" (ByRef Cmd As Integer, ByRef Srlen As Integer, ByRef Srbuf As Byte) As Integer
    Private Declare Function GpCommandAsync3 Lib "apigpib3.dll" (ByRef Cmd As Integer) As Integer
    Private Declare Function GpCheckAsync3 Lib "apigpib3.dll" (ByVal WaitFlag As Integer, ByRef ErrCode As Integer) As Integer
    Private Declare Function GpStopAsync3 Lib "apigpib3.dll" () As Integer
    '(*新関数追加分)********************************************************************
    Private Declare Function GpDevFindEx3 Lib "apigpib3.dll" (ByVal Pad As Short, ByVal Sad As Short, ByRef Result As Short) As Integer
    Private Declare Function GpBoardstsEx3 Lib "apigpib3.dll" (ByVal SetFlag As Integer, ByVal Reg As Integer, ByRef Preg As Integer) As Integer
    ''' <summary>
    ''' The Alias points at GpComand3, so GpCommand3 and GpComand3 call one export.
    ''' </summary>
    Private Declare Function GpCommand3 Lib "apigpib3.dll" Alias "GpComand3" (ByRef Cmd As Integer) As Integer
    Private Declare Function GpSmoothMode3 Lib "apigpib3.dll" (ByVal Mode As Integer) As Integer

    ''' <summary>
    ''' The apigpib4.dll group uses a 4 suffix and repeats the parameter lists of the first group. A
    ''' call written for apigpib1.dll takes the same argument types here.
    ''' </summary>
    Private Declare Function GpIni4 Lib "apigpib4.dll" () As Integer
    Private Declare Function GpIfc4 Lib "apigpib4.dll" (ByVal Ifctime As Integer) As Integer
    Private Declare Function GpRen4 Lib "apigpib4.dll" () As Integer
    Private Declare Function GpResetren4 Lib "apigpib4.dll" () As Integer
    Private Declare Function GpTalk4 Lib "apigpib4.dll" (ByRef Cmd As Integer, ByVal Srlen As Integer, ByVal Srbuf As String) As Integer
    Private Declare Function GpTalkBinary4 Lib "apigpib4.dll" Alias "GpTalk4" (ByRef Cmd As Integer, ByVal Srlen As Integer, ByRef Srbuf As Byte) As Integer
    Private Declare Function GpListen4 Lib "apigpib4.dll" (ByRef Cmd As Integer, ByRef Srlen As Integer, ByVal Srbuf As String) As Integer
    Private Declare Function GpListenBinary4 Lib "apigpib4.dll" Alias "GpListen4" (ByRef Cmd As Integer, ByRef Srlen As Integer, ByRef Srbuf As Byte) As Integer
    Private Declare Function GpPoll4 Lib "apigpib4.dll" (ByRef Cmd As Integer, ByRef Pstb As Integer) As Integer
    Private Declare Function GpSrq4 Lib "apigpib4.dll" (ByVal Eoi As Integer) As Integer
    Private Declare Function GpStb4 Lib "apigpib4.dll" (ByVal Stb As Integer) As Integer
    Private Declare Function GpDelim4 Lib "apigpib4.dll" (ByVal Delim As Integer, ByVal Eoi As Integer) As Integer
    Private Declare Function GpTimeout4 Lib "apigpib4.dll" (ByVal Timeout As Integer) As Integer
    Private Declare Function GpChkstb4 Lib "apigpib4.dll" (ByRef Stb As Integer, ByRef Eoi As Integer) As Integer
    Private Declare Function GpReadreg4 Lib "apigpib4.dll" (ByVal Reg As Integer, ByRef Preg As Integer) As Integer
    Private Declare Function GpDma4 Lib "apigpib4.dll" (ByVal Dmamode As Integer, ByVal Dmach As Integer) As Integer
    Private Declare Function GpExit4 Lib "apigpib4.dll" () As Integer
    Private Declare Function GpComand4 Lib "apigpib4.dll" (ByRef Cmd As Integer) As Integer
    Private Declare Function GpStstop4 Lib "apigpib4.dll" (ByVal Stp As Integer) As Integer
    Private Declare Function GpDmastop4 Lib "apigpib4.dll" () As Integer
    Private Declare Function GpPpollmode4 Lib "apigpib4.dll" (ByVal Pmode As Integer) As Integer
    Private Declare Function GpStppoll4 Lib "apigpib4.dll" (ByRef Cmd As Integer, ByVal Stppu As Integer) As Integer
    Private Declare Function GpExppoll4 Lib "apigpib4.dll" (ByRef Pprdata As Integer) As Integer
    Private Declare Function GpStwait4 Lib "apigpib4.dll" (ByVal Buscode As Integer) As Integer
    Private Declare Function GpWaittime4 Lib "apigpib4.dll" (ByVal Timeout As Integer) As Integer
    Private Declare Function GpReadbus4 Lib "apigpib4.dll" (ByRef Bussta As Integer) As Integer
    Private Declare Function GpSfile4 Lib "apigpib4.dll" (ByRef Cmd As Integer, ByVal Srlen As Integer, ByVal Fname As String) As Integer
    Private Declare Function GpRfile4 Lib "apigpib4.dll" (ByRef Cmd As Integer, ByVal Srlen As Integer, ByVal Fname As String) As Integer
    Private Declare Function GpSdc4 Lib "apigpib4.dll" (ByVal Adr As Integer) As Integer
    Private Declare Function GpDcl4 Lib "apigpib4.dll" () As Integer
    Private Declare Function GpGet4 Lib "apigpib4.dll" (ByVal Adr As Integer) As Integer
    Private Declare Function GpGtl4 Lib "apigpib4.dll" (ByVal Adr As Integer) As Integer
    Private Declare Function GpLlo4 Lib "apigpib4.dll" () As Integer
    Private Declare Function GpTct4 Lib "apigpib4.dll" (ByVal Adr As Integer) As Integer
    Private Declare Function GpCrst4 Lib "apigpib4.dll" (ByVal Adr As Integer) As Integer
    Private Declare Function GpCopc4 Lib "apigpib4.dll" (ByVal Adr As Integer) As Integer
    Private Declare Function GpCwai4 Lib "apigpib4.dll" (ByVal Adr As Integer) As Integer
    Private Declare Function GpCcls4 Lib "apigpib4.dll" (ByVal Adr As Integer) As Integer
    Private Declare Function GpCtrg4 Lib "apigpib4.dll" (ByVal Adr As Integer) As Integer
    Private Declare Function GpCpre4 Lib "apigpib4.dll" (ByVal Adr As Integer, ByVal Stb As Integer) As Integer
    Private Declare Function GpCese4 Lib "apigpib4.dll" (ByVal Adr As Integer, ByVal Stb As Integer) As Integer
    Private Declare Function GpCsre4 Lib "apigpib4.dll" (ByVal Adr As Integer, ByVal Stb As Integer) As Integer
    Private Declare Function GpQidn4 Lib "apigpib4.dll" (ByVal Adr As Integer, ByRef Srlen As Integer, ByVal Srbuf As String) As Integer
    Private Declare Function GpQopt4 Lib "apigpib4.dll" (ByVal Adr As Integer, ByRef Srlen As Integer, ByVal Srbuf As String) As Integer
    Private Declare Function GpQpud4 Lib "apigpib4.dll" (ByVal Adr As Integer, ByRef Srlen As Integer, ByVal Srbuf As String) As Integer
    Private Declare Function GpQrdt4 Lib "apigpib4.dll" (ByVal Adr As Integer, ByRef Srlen As Integer, ByVal Srbuf As String) As Integer
    Private Declare Function GpQcal4 Lib "apigpib4.dll" (ByVal Adr As Integer, ByRef Srlen As Integer, ByVal Srbuf As String) As Integer
    Private Declare Function GpQlrn4 Lib "apigpib4.dll" (ByVal Adr As Integer, ByRef Srlen As Integer, ByVal Srbuf As String) As Integer
    Private Declare Function GpQtst4 Lib "apigpib4.dll" (ByVal Adr As Integer, ByRef Srlen As Integer, ByVal Srbuf As String) As Integer
    Private Declare Function GpQopc4 Lib "apigpib4.dll" (ByVal Adr As Integer, ByRef Srlen As Integer, ByVal Srbuf As String) As Integer
    Private Declare Function GpQemc4 Lib "apigpib4.dll" (ByVal Adr As Integer, ByRef Srlen As Integer, ByVal Srbuf As String) As Integer
    Private Declare Function GpQgmc4 Lib "apigpib4.dll" (ByVal Adr As Integer, ByRef Srlen As Integer, ByVal Srbuf As String) As Integer
    Private Declare Function GpQlmc4 Lib "apigpib4.dll" (ByVal Adr As Integer, ByRef Srlen As Integer, ByVal Srbuf As String) As Integer
    Private Declare Function GpQist4 Lib "apigpib4.dll" (ByVal Adr As Integer, ByRef Srlen As Integer, ByVal Srbuf As String) As Integer
    Private Declare Function GpQpre4 Lib "apigpib4.dll" (ByVal Adr As Integer, ByRef Srlen As Integer, ByVal Srbuf As String) As Integer
    Private Declare Function GpQese4 Lib "apigpib4.dll" (ByVal Adr As Integer, ByRef Srlen As Integer, ByVal Srbuf As String) As Integer
    Private Declare Function GpQesr4 Lib "apigpib4.dll" (ByVal Adr As Integer, ByRef Srlen As Integer, ByVal Srbuf As String) As Integer
    Private Declare Function GpQpsc4 Lib "apigpib4.dll" (ByVal Adr As Integer, ByRef Srlen As Integer, ByVal Srbuf As String) As Integer
    Private Declare Function GpQsre4 Lib "apigpib4.dll" (ByVal Adr As Integer, ByRef Srlen As Integer, ByVal Srbuf As String) As Integer
    Private Declare Function GpQstb4 Lib "apigpib4.dll" (ByVal Adr As Integer, ByRef Srlen As Integer, ByVal Srbuf As String) As Integer
    Private Declare Function GpQddt4 Lib "apigpib4.dll" (ByVal Adr As Integer, ByRef Srlen As Integer, ByVal Srbuf As String) As Integer
    Private Declare Function GpTaLaBit4 Lib "apigpib4.dll" (ByVal GpTaLaSts As Integer) As Integer
    Private Declare Function GpBoardsts4 Lib "apigpib4.dll" (ByVal Reg As Integer, ByRef Preg As Integer) As Integer
    Private Declare Function GpSrqEvent4 Lib "apigpib4.dll" (ByVal hwnd As Integer, ByVal wMsg As Short, ByVal SrqOn As Integer) As Integer
    Private Declare Function GpSrqEventEx4 Lib "apigpib4.dll" (ByVal hwnd As Integer, ByVal wMsg As Short, ByVal SrqOn As Integer) As Integer
    Private Declare Function GpSrqOn4 Lib "apigpib4.dll" () As Integer
    Private Declare Function GpDevFind4 Lib "apigpib4.dll" (ByRef Fstb As Integer) As Integer
    Private Declare Function GpInpB4 Lib "apigpib4.dll" (ByVal Port As Short) As Byte
    Private Declare Function GpInpW4 Lib "apigpib4.dll" (ByVal Port As Short) As Short
    Private Declare Function GpInpD4 Lib "apigpib4.dll" (ByVal Port As Short) As Integer
    Private Declare Function GpOutB4 Lib "apigpib4.dll" (ByVal Port As Short, ByVal Dat As Byte) As Byte
    Private Declare Function GpOutW4 Lib "apigpib4.dll" (ByVal Port As Short, ByVal Dat As Short) As Short
    Private Declare Function GpOutD4 Lib "apigpib4.dll" (ByVal Port As Short, ByVal Dat As Integer) As Integer
    Private Declare Function GpSetEvent4 Lib "apigpib4.dll" (ByVal EventOn As Integer) As Integer
    Private Declare Function GpSetEventSrq4 Lib "apigpib4.dll" (ByVal hwnd As Integer, ByVal wMsg As Short, ByVal SrqOn As Integer) As Integer
    Private Declare Function GpSetEventDet4 Lib "apigpib4.dll" (ByVal hwnd As Integer, ByVal wMsg As Short, ByVal DetOn As Integer) As Integer
    Private Declare Function GpSetEventDec4 Lib "apigpib4.dll" (ByVal hwnd As Integer, ByVal wMsg As Short, ByVal DecOn As Integer) As Integer
    Private Declare Function GpSetEventIfc4 Lib "apigpib4.dll" (ByVal hwnd As Integer, ByVal wMsg As Short, ByVal IfcOn As Integer) As Integer
    Private Declare Function GpEnableNextEvent4 Lib "apigpib4.dll" () As Integer
    '(*C/VB関連追加分)********************************************************************
    Private Declare Function GpSrqEx4 Lib "apigpib4.dll" (ByVal Stb As Integer, ByVal Eoi As Integer, ByVal SrqSend As Integer) As Integer
    Private Declare Function GpUpperCode4 Lib "apigpib4.dll" (ByVal UpperCode As Integer) As Integer
    Private Declare Function GpCnvSettings4 Lib "apigpib4.dll" (ByVal Header As String, ByVal Footer As String, ByVal Sep As String, ByVal Suffix As Integer) As Integer
    Private Declare Function GpCnvSettingsToStr4 Lib "apigpib4.dll" (ByVal Plus As Integer, ByVal Digit As Integer, ByVal Cutdown As Integer) As Integer
    Private Declare Function GpCnvStrToDbl4 Lib "apigpib4.dll" (ByVal Str_Renamed As String, ByRef DblData As Double) As Integer
    Private Declare Function GpCnvStrToDblArray4 Lib "apigpib4.dll" (ByVal Str_Renamed As String, ByRef DblData As Double, ByRef ArraySize As Integer) As Integer
    Private Declare Function GpCnvStrToFlt4 Lib "apigpib4.dll" (ByVal Str_Renamed As String, ByRef FltData As Single) As Integer
    Private Declare Function GpCnvStrToFltArray4 Lib "apigpib4.dll" (ByVal Str_Renamed As String, ByRef FltData As Single, ByRef ArraySize As Integer) As Integer
    Private Declare Function GpCnvDblToStr4 Lib "apigpib4.dll" (ByVal Str_Renamed As String, ByRef StrSize As Integer, ByVal DblData As Double) As Integer
    Private Declare Function GpCnvDblArrayToStr4 Lib "apigpib4.dll" (ByVal Str_Renamed As String, ByRef StrSize As Integer, ByRef DblData As Double, ByVal ArraySize As Integer) As Integer
    Private Declare Function GpCnvFltToStr4 Lib "apigpib4.dll" (ByVal Str_Renamed As String, ByRef StrSize As Integer, ByVal FltData As Single) As Integer
    Private Declare Function GpCnvFltArrayToStr4 Lib "apigpib4.dll" (ByVal Str_Renamed As String, ByRef StrSize As Integer, ByRef FltData As Single, ByVal ArraySize As Integer) As Integer
    Private Declare Function GpPollEx4 Lib "apigpib4.dll" (ByRef Cmd As Integer, ByRef Pstb As Integer, ByRef Psrq As Integer) As Integer
    Private Declare Function GpSlowMode4 Lib "apigpib4.dll" (ByVal SlowMode As Integer) As Integer
    Private Declare Function GpCnvCvSettings4 Lib "apigpib4.dll" (ByRef Settings As Integer) As Integer
    Private Declare Function GpCnvCvi4 Lib "apigpib4.dll" (ByRef TwoByteData As Byte, ByRef IntData As Short) As Integer
    Private Declare Function GpCnvCviArray4 Lib "apigpib4.dll" (ByRef TwoByteData As Byte, ByRef IntDataArray As Short, ByVal ArraySize As Integer) As Integer
    Private Declare Function GpCnvCvs4 Lib "apigpib4.dll" (ByRef FourByteData As Byte, ByRef FloatData As Single) As Integer
    Private Declare Function GpCnvCvsArray4 Lib "apigpib4.dll" (ByRef FourByteData As Byte, ByRef FloatDataArray As Single, ByVal ArraySize As Integer) As Integer
    Private Declare Function GpCnvCvd4 Lib "apigpib4.dll" (ByRef EightByteData As Byte, ByRef DoubleData As Double) As Integer
    Private Declare Function GpCnvCvdArray4 Lib "apigpib4.dll" (ByRef EightByteData As Byte, ByRef DoubleDataArray As Double, ByVal ArraySize As Integer) As Integer
    '(*ASYNC関数追加分)********************************************************************
    Private Declare Function GpTalkEx4 Lib "apigpib4.dll" (ByRef Cmd As Integer, ByRef Srlen As Integer, ByVal Srbuf As String) As Integer
    Private Declare Function GpTalkExBinary4 Lib "apigpib4.dll" Alias "GpTalkEx4" (ByRef Cmd As Integer, ByRef Srlen As Integer, ByRef Srbuf As Byte) As Integer
    Private Declare Function GpListenEx4 Lib "apigpib4.dll" (ByRef Cmd As Integer, ByRef Srlen As Integer, ByVal Srbuf As String) As Integer
    Private Declare Function GpListenExBinary4 Lib "apigpib4.dll" Alias "GpListenEx4" (ByRef Cmd As Integer, ByRef Srlen As Integer, ByRef Srbuf As Byte) As Integer
    Private Declare Function GpTalkAsync4 Lib "apigpib4.dll" (ByRef Cmd As Integer, ByRef Srlen As Integer, ByVal Srbuf As String) As Integer
    Private Declare Function GpTalkAsyncBinary4 Lib "apigpib4.dll" Alias "GpTalkAsync" (ByRef Cmd As Integer, ByRef Srlen As Integer, ByRef Srbuf As Byte) As Integer
    Private Declare Function GpListenAsync4 Lib "apigpib4.dll" (ByRef Cmd As Integer, ByRef Srlen As Integer, ByVal Srbuf As String) As Integer
    Private Declare Function GpListenAsyncVB4 Lib "apigpib4.dll" Alias "GpListenAsync" (ByRef Cmd As Integer, ByRef Srlen As Integer, ByVal Srbuf As Integer) As Integer
    Private Declare Function GpListenAsyncBinary4 Lib "apigpib4.dll" Alias "GpListenAsync" (ByRef Cmd As Integer, ByRef Srlen As Integer, ByRef Srbuf As Byte) As Integer
    Private Declare Function GpCommandAsync4 Lib "apigpib4.dll" (ByRef Cmd As Integer) As Integer
    Private Declare Function GpCheckAsync4 Lib "apigpib4.dll" (ByVal WaitFlag As Integer, ByRef ErrCode As Integer) As Integer
    Private Declare Function GpStopAsync4 Lib "apigpib4.dll" () As Integer
    '(*新関数追加分)********************************************************************
    Private Declare Function GpDevFindEx4 Lib "apigpib4.dll" (ByVal Pad As Short, ByVal Sad As Short, ByRef Result As Short) As Integer
    Private Declare Function GpBoardstsEx4 Lib "apigpib4.dll" (ByVal SetFlag As Integer, ByVal Reg As Integer, ByRef Preg As Integer) As Integer
    ''' <summary>
    ''' Alias for GpComand4, as in the other groups.
    ''' </summary>
    Private Declare Function GpCommand4 Lib "apigpib4.dll" Alias "GpComand4" (ByRef Cmd As Integer) As Integer
    Private Declare Function GpSmoothMode4 Lib "apigpib4.dll" (ByVal Mode As Integer) As Integer

    ''' <summary>
    ''' WinHelpA is the ANSI entry point, which matches the ANSI marshalling a Declare gives the
    ''' help-file string. hwnd and dwData are declared as 32-bit Integers.
    ''' </summary>
    Private Declare Function WinHelp Lib "user32" Alias "WinHelpA" (ByVal hwnd As Integer, ByVal lpHelpFile As String, ByVal wCommand As Integer, ByVal dwData As Integer) As Integer
    ''' <summary>
    ''' Win32 registry open, ANSI form. The opened key handle comes back through phkResult and has
    ''' to be released later with RegCloseKey.
    ''' </summary>
    Private Declare Function RegOpenKeyEx Lib "advapi32.dll" Alias "RegOpenKeyExA" (ByVal hKey As Integer, ByVal lpSubKey As String, ByVal ulOptions As Integer, ByVal samDesired As Integer, ByRef phkResult As Integer) As Integer
    ''' <summary>
    ''' lpData is a ByVal String, so, as with GpListen, the caller pre-sizes it. lpcbData carries
    ''' the buffer size in bytes going in and the data size coming out.
    ''' </summary>
    Private Declare Function RegQueryValueEx Lib "advapi32.dll" Alias "RegQueryValueExA" (ByVal hKey As Integer, ByVal lpValueName As String, ByVal lpReserved As Integer, ByRef lpType As Integer, ByVal lpData As String, ByRef lpcbData As Integer) As Integer
    ''' <summary>
    ''' Releases a key handle obtained from RegOpenKeyEx.
    ''' </summary>
    Private Declare Function RegCloseKey Lib "advapi32.dll" (ByVal hKey As Integer) As Integer
    ''' <summary>
    ''' Returns the Windows version packed into one Integer.
    ''' </summary>
    Private Declare Function GetVersion Lib "kernel32" Alias "GetVersion" () As Integer
    ''' <summary>
    ''' wFlags takes GMEM values such as those declared above, and the Integer result is the block's
    ''' handle, which GlobalFree releases.
    ''' </summary>
    Private Declare Function GlobalAlloc Lib "kernel32" (ByVal wFlags As Integer, ByVal dwBytes As Integer) As Integer
    ''' <summary>
    ''' In Win32, GlobalFree returns 0 on success and returns the handle it was given on failure.
    ''' </summary>
    Private Declare Function GlobalFree Lib "kernel32" (ByVal hMem As Integer) As Integer

    ''' <summary>
    ''' Overrides the base property so that assigning it also fills m_cGpibCond. The getter hands
    ''' back m_cCond, the untyped reference, rather than the typed copy.
    ''' </summary>
    Public Overrides Property cCond As clsIfCond
        Get
            Return m_cCond
        End Get
        Set(Value As clsIfCond)
            ' Assigning Nothing is allowed here. The cast below then also yields Nothing, and the
            ' failure appears later, as a NullReferenceException in SetCond or inside Openning's
            ' Catch.
            m_cCond = Value
            ' m_cCond is assigned before the cast. If the cast fails, m_cCond therefore holds the
            ' new value while m_cGpibCond keeps the old one. CType throws InvalidCastException for
            ' any clsIfCond that is not a clsGpibContecCond, and Nothing sets both fields to
            ' Nothing.
            m_cGpibCond = CType(Value, clsGpibContecCond)
        End Set
    End Property
    ''' <summary>
    ''' Public field with no initializer, so it is Nothing until a caller assigns it.
    ''' </summary>
    Public HelpFileName As String
    ''' <summary>
    ''' Only m_cConst is created here. Address, timeout and delimiter stay 0 or empty until cCond is
    ''' set and SetCond runs.
    ''' </summary>
    Public Sub New()
        'ディフォルトコンストラクタ
        m_cConst = New clsGpibContecConst

    End Sub

    ''' <summary>
    ''' Copies address, timeout and delimiter from m_cGpibCond, so cCond must be set first or this
    ''' throws NullReferenceException. Run it before Openning, because GpibInit reads m_nTimeout.
    ''' </summary>
    Public Overrides Sub SetCond()
        ' The address is copied once. SendCommand and ReadAscii read m_nYrAddr when they build the
        ' list, so a later change to cCond.nAddress has no effect until SetCond runs again.
        m_nYrAddr = m_cGpibCond.nAddress
        ' Seconds are converted to milliseconds: nTimeoutSec 10 gives 10000. Beyond 2147483
        ' seconds the product no longer fits in an Integer.
        m_nTimeout = m_cGpibCond.nTimeoutSec * 1000 'ミリ秒単位に変換
        ' m_sDelimLast keeps the final character of the delimiter: LF for CRLF, CR for CR alone.
        ' Any nDelim other than 0 or 1 leaves both fields as they were.
        Select Case m_cGpibCond.nDelim
            Case 0 'CRLF
                m_sDelim = m_sCRLF
                m_sDelimLast = m_sLF
            ' Because this Select has no Case Else, calling SetCond with nDelim 0 and then with
            ' nDelim 5 keeps the CRLF pair from the first call.
            Case 1 'CR
                m_sDelim = m_sCR
                m_sDelimLast = m_sCR
        End Select
    End Sub
    ''' <summary>
    ''' Returns 1 when the low byte of nRetCode is 3 or more, otherwise 0, and rewrites sText on
    ''' every call. The bits above the low byte only add SRQ/IFC text and never change the result.
    ''' </summary>
    Private Function CheckRet(ByRef sFuncStr As String, ByRef nRetCode As Integer, ByRef sText As String) As Integer
        '目的:エラーコードをチェックしてメッセージを出力する。
        '戻り:１＝エラーまたはエラーコードセットされるが対処された場合。
        '入力:ファンクション名、エラーコード、メッセージ
        '出力:セットされたエラーコードの内容でメッセージの追加修正。
        Dim nResultReturn As Integer
        ' Receives nRetCode with the low byte masked off. Only this value selects the SRQ/IFC
        ' suffix added at the end.
        Dim nResultSrq As Integer
        ' The value handed back to the caller: 0 or 1, nothing else.
        Dim nResult As Integer

        ' sText is reset first, so a message passed in from an earlier call never survives.
        sText = sFuncStr & " : 正常に終了しました｡"

        ' The low byte alone picks the message. Codes 0, 1 and 2 keep the success text and return
        ' 0.
        nResultReturn = nRetCode And &HFF        '下位バイト=リターンコード
        nResult = 0
        ' The test uses the masked byte, which always lies between 0 and 255, so negative codes
        ' are judged by their low byte too. For example, -2 has low byte &HFE and gets the timeout
        ' text.
        If nResultReturn >= 3 Then
            nResult = 1
            ' Every code from 3 upward counts as an error even when no Case below matches it. A
            ' matching Case only chooses the wording.
            Select Case nResultReturn

                ' The &H50 message names two causes together, a bad I/O address and GpIni not
                ' having run, so the text alone cannot tell them apart.
                Case &H50     '0x50=80
                    sText = sFuncStr & " : I/Oアドレスエラーです、またはGpIni未実行エラーです。"

                ' &H52 reports an error in the registry settings.
                Case &H52
                    sText = sFuncStr & " : レジストリ設定のエラーです。"

                ' The &H80 text carries two meanings: receive data overflow and, for polling, SRQ
                ' not raised. ReadAscii treats this code as non-fatal and keeps the partial data,
                ' while SendCommand throws on it like any other error.
                Case &H80
                    sText = sFuncStr & " : データ受信オーバー(受信)又は[SRQ]は上がっていません(ポーリング)"

                ' &H8C and &H8D concern the asynchronous functions: one is still executing, or one
                ' was forcibly ended.
                Case &H8C       ' &H8c=140
                    sText = sFuncStr & " : 非同期関数の実行中です"

                Case &H8D
                    sText = sFuncStr & " : 非同期関数が強制終了されました"

                ' &HBE and &HC8 report that an event object or a thread could not be created.
                Case &HBE      ' &Hbe=190
                    sText = sFuncStr & " : イベントオブジェクトが作成できません"

                Case &HC8 ' &Hc8=200
                    sText = sFuncStr & " : スレッドが作成できません。"

                ' &HC9 reports that another event-raising function is already running.
                Case &HC9
                    sText = sFuncStr & " : 他のイベント発生関数が実行中です。"

                ' &HD2 reports that DMA could not be set up.
                Case &HD2
                    sText = sFuncStr & " : DMAが設定できませんでした。"

                ' &HF0 reports that the Esc key was pressed.
                Case &HF0        ' &Hf0=240
                    sText = sFuncStr & " : [Esc]キーが押されました。"

                ' &HF1 is a file input/output error.
                Case &HF1
                    sText = sFuncStr & " : File入出力エラーです。"

                ' &HF2 reports a wrong address specification.
                Case &HF2
                    sText = sFuncStr & " : アドレス指定が間違っています。"

                ' &HF3 to &HF5 concern buffers and array sizes. &HF5 says the buffer was too
                ' small, which in ReadAscii would relate to the 10000-character buffer.
                Case &HF3
                    sText = sFuncStr & " : バッファ指定エラーです。"

                Case &HF4
                    sText = sFuncStr & " : 配列サイズエラーです。"

                Case &HF5  '&Hf5=245
                    sText = sFuncStr & " : バッファが小さすぎます。"

                ' &HF6 to &HFB concern named devices: a bad object name, an invalid check beside a
                ' device name, a bad data type, no room for more devices, an unknown device name,
                ' or delimiters that differ between devices.
                Case &HF6
                    sText = sFuncStr & " : 不正なオブジェクト名です。"

                Case &HF7
                    sText = sFuncStr & " : デバイス名の横のチェックが無効です。"

                Case &HF8
                    sText = sFuncStr & " : 不正なデータ型です。"

                Case &HF9  '&Hf9=249
                    sText = sFuncStr & " : これ以上デバイスを追加できません。"

                Case &HFA
                    sText = sFuncStr & " : デバイス名が見つかりません。"

                Case &HFB
                    sText = sFuncStr & " : デリミタがデバイス間で違っています。"

                Case &HFC
                    ' &HFC is a general GPIB error, with no further detail in the text.
                    sText = sFuncStr & " : GP-IBエラーです。確認してください。"

                ' &HFD means only the delimiter was received. In ReadAscii this still throws,
                ' because only &H80 is exempt there.
                Case &HFD  '&Hfd=253
                    sText = sFuncStr & " : デリミタのみを受信しました。"

                ' &HFE is the timeout code. The limit in force is the millisecond value GpibInit
                ' gave GpTimeout, so 3 seconds in cCond means 3000.
                Case &HFE
                    sText = sFuncStr & " : タイムアウトしました。"

                ' &HFF covers both a parameter error and an invalid call.
                Case &HFF  '&Hff=255
                    sText = sFuncStr & " : パラメータエラー、または不正呼び出しです。"

                ' Example: a code of &H03 has no Case, so CheckRet returns 1 while sText still
                ' says the call ended normally. A caller that throws with sText then carries that
                ' success wording in its exception.
                Case Else
                    '未定義のエラーはメッセージを変更しない
            End Select
        End If

        'Srq,Ifc時のシステムメッセージを出力
        nResultSrq = nRetCode And &HFFFFFF00
        ' Only the exact values &H100, &H200 and &H300 add text; any other pattern of upper bits,
        ' including the sign bits of a negative code, adds nothing. Example: &H1FE has low byte
        ' &HFE, so it gets the timeout text plus " -SRQを受信[ステータス]" and returns 1. &H201 stays a
        ' success and gets " -IFCを受信[ステータス]" appended.
        Select Case nResultSrq
            ' This suffix is independent of the result. &H100, with low byte 0, returns 0, yet the
            ' text mentions the SRQ.
            Case &H100   '&H100=256
                sText = sText & " -" & "SRQを受信" & "[ステータス]"
            Case &H200   '&H200 =512
                sText = sText & " -" & "IFCを受信" & "[ステータス]"
            ' &H300 is the two bits above combined, so both events share one message instead of
            ' two suffixes.
            Case &H300  'SRQ Or IFC
                sText = sText & " -" & "SRQとIFCを受信" & "[ステータス]"
        End Select
        ' Callers test only for 1. By now sText has been written whatever the result.
        Return nResult
    End Function
    '*****************************************************************************************
    ' 処理名：GpibInit
    ' 機  能：GPIBの初期設定を行う。
    ' 返り値：0=正常、1=エラー
    ' 引き数：初期化結果のメッセージ
    '
    '=========================================================================================
    Private Function GpibInit(ByRef sTextInit As String) As Integer
        ' These fixed values are what GpDelim receives. The nDelim chosen in SetCond changes only
        ' m_sDelim and m_sDelimLast, never the board setting made here.
        m_nDelim = 0     'CRLF
        m_nEoi = 1        'SET EOI
        ' Set to 0 up front. Each early exit below sets 1 explicitly before leaving.
        GpibInit = 0
        ' GpExit runs first, and GpIni overwrites its return code straight away, so a failure here
        ' never stops initialisation. Calling Openning a second time goes through the same
        ' close-then-open path.
        m_nRet = GpExit()

        ' GpExit has already called into apigpib1.dll before this point. A missing library
        ' therefore surfaces as an exception from GpExit, not as a return code here, and
        ' Openning's Catch turns it into its NOT CONNECT message.
        m_nRet = GpIni()

        ' CheckRet rewrites sTextInit on every call, so on failure the caller sees the message for
        ' the step that failed.
        If CheckRet("GpIni", m_nRet, sTextInit) = 1 Then
            ' An early exit skips every later step, so neither the delimiter nor the timeout gets
            ' set on the board.
            GpibInit = 1
            Exit Function
        End If

        '
        ' Get Board Status
        '
        m_nRet = GpBoardsts(10, m_nMode)
        ' m_nMyAddr, read here, is the board's own address that SendCommand and ReadAscii place in
        ' the command list. None of these four reads goes through CheckRet.
        m_nRet = GpBoardsts(8, m_nMyAddr)
        ' As with the reads above, only the last of the four return codes remains in m_nRet, and
        ' even that is overwritten at the next assignment without being checked.
        m_nRet = GpBoardsts(12, m_nDmamode)
        m_nRet = GpBoardsts(13, m_nDmaPos)


        '
        ' Set Board Parameter
        '
        ' CONTROL DETECTED ?
        If m_nMode = 0 Then
            ' IFC and REN are sent only when the mode read just above is 0. In any other mode the
            ' board goes straight on to the delimiter and timeout setup.
            m_nRet = GpIfc(1)
            ' CheckRet rewrites sTextInit with GpIfc text. On success the next CheckRet overwrites
            ' it again, so only a failing step's text survives.
            If CheckRet("GpIfc", m_nRet, sTextInit) = 1 Then
                GpibInit = 1
                Exit Function
            End If

            ' Reached only after GpIfc passed its check, so a failing IFC leaves REN unasserted.
            m_nRet = GpRen()
            If CheckRet("GpRen", m_nRet, sTextInit) = 1 Then
                GpibInit = 1
                Exit Function
            End If
        End If


        ' Reached in every mode once GpIni succeeded. The IFC/REN block above is the only part
        ' that depends on the mode.
        m_nRet = GpDelim(m_nDelim, m_nEoi)
        If CheckRet("GpDelim", m_nRet, sTextInit) = 1 Then
            GpibInit = 1
            Exit Function
        End If

        ' m_nTimeout stays 0 unless SetCond ran before Openning. The value is in milliseconds: 3
        ' seconds in cCond gives 3000.
        m_nRet = GpTimeout(m_nTimeout)
        ' A failure here comes after GpDelim has already been applied to the board, and nothing
        ' here undoes that setting.
        If CheckRet("GpTimeout", m_nRet, sTextInit) = 1 Then
            GpibInit = 1
            Exit Function
        End If

        ' This success message replaces whatever text CheckRet last wrote.
        sTextInit = "初期化を終了しました。"
        ' Openning compares this value with 1. The individual library codes seen during
        ' initialisation reach the caller only as text in sTextInit.
        GpibInit = 0
        Exit Function

    End Function
    ''' <summary>
    ''' Releases the bus. As controller it sends unlisten and untalk and clears REN, and GpExit runs
    ''' in every mode. No return code is checked, so a failing step does not stop the later ones.
    ''' </summary>
    Private Function GpibExit() As Integer
        '
        ' Get Board mode( Control or Listen ? )
        '
        m_nRet = GpBoardsts(10, m_nMode)

        '
        ' CONTROL DETECTED
        '
        If m_nMode = 0 Then
            '
            ' Send Out UNL & UNT
            '
            m_nCmd(0) = 2
            ' 63 and 95 are the IEEE-488 UNL and UNT command bytes (&H3F and &H5F). Element 0
            ' again gives the count, 2.
            m_nCmd(1) = 63
            ' These entries stay in m_nCmd(1) and m_nCmd(2) afterwards. Any later bus call must
            ' refill them, as SendCommand and ReadAscii do.
            m_nCmd(2) = 95

            ' This comes before GpResetren and GpExit, so the commands go out while the board is
            ' still open as controller.
            m_nRet = GpComand(m_nCmd(0))

            'GpRen False during control
            m_nRet = GpResetren()
        End If


        '
        ' End GP-IB Controll
        '
        m_nRet = GpExit()


    End Function

    ''' <summary>
    ''' Needs cCond and SetCond first, because GpibInit sends m_nTimeout and the catch reads
    ''' m_cCond.sInstrumentName.
    ''' </summary>
    Public Overrides Sub Openning()
        ' Everything from initialisation to the mode check sits in one Try, so every failure ends
        ' with the same exception type and message.
        Try
            ' GpibInit leaves its message in m_sErrText: the last CheckRet text on failure, or the
            ' completion message on success.
            m_nRet = GpibInit(m_sErrText)
            ' m_nRet now holds GpibInit's own 0 or 1, not a library code.
            If m_nRet = 1 Then
                ' A plain Exception is enough here, because the Catch below discards it and throws
                ' its own.
                Throw New Exception
            End If
            ' The mode is read again after initialisation, whether or not IFC was sent.
            m_nRet = GpBoardsts(10, m_nMode)
            ' After initialisation only mode 1 is refused; 0 and any other value let Openning
            ' return normally. GpibExit is not called on this path.
            If m_nMode = 1 Then
                ' Example: a mode read of 1 throws here, and the caller receives the instrument
                ' name followed by NOT CONNECT. Meanwhile m_sErrText still holds the
                ' initialisation completion message, because GpibInit succeeded.
                Throw New Exception
            End If
        Catch
            ' The bare Catch turns every failure above into this one exception. That covers a
            ' DllNotFoundException from a missing library, a CheckRet failure and the mode check
            ' alike. The detailed reason survives only in m_sErrText.
            Throw New Exception(m_cCond.sInstrumentName & " NOT CONNECT")
        End Try
    End Sub
    ''' <summary>
    ''' Calls GpibExit whatever state the board is in, including before any Openning, and discards
    ''' the outcome of each library call.
    ''' </summary>
    Public Overrides Sub Close()
        ' GpibExit never sets its return value and so yields 0, which means Close reports nothing
        ' either way.
        m_nRet = GpibExit()
    End Sub
    ''' <summary>
    ''' Sends sInCommand exactly as given; this method adds no delimiter of its own.
    ''' </summary>
    Public Overrides Sub SendCommand(ByVal sInCommand As String)
        ' The bare Catch with Throw rethrows the original exception with its stack trace intact.
        ' Callers therefore see either the Exception built from m_sErrText or whatever the lines
        ' inside raised.
        Try
            ' Element 0 holds how many addresses follow, here 2. The call receives m_nCmd(0) by
            ' reference, and the entries after it in the array are the addresses. m_nCmd is shared
            ' by every bus call in this class, so each method refills all three entries just
            ' before its own call.
            m_nCmd(0) = 2
            ' m_nMyAddr is read from the board in GpibInit and m_nYrAddr comes from SetCond. Until
            ' both have run they are still 0.
            m_nCmd(1) = m_nMyAddr
            m_nCmd(2) = m_nYrAddr
            ' Length counts .NET characters, but a Declare with no charset sends the string as
            ' ANSI, so a command with characters outside ASCII can take more bytes than the length
            ' given. A Nothing command throws NullReferenceException at Length before any bus
            ' call.
            m_nRet = GpTalk(m_nCmd(0), sInCommand.Length, sInCommand)
            ' CheckRet also runs on success, so after every good send m_sErrText holds the GpTalk
            ' success text rather than an earlier error.
            If CheckRet("GpTalk", m_nRet, m_sErrText) = 1 Then
                ' Any code whose low byte is 3 or more ends up here, &H80 included, since
                ' SendCommand has none of ReadAscii's exemption.
                Throw New Exception(m_sErrText)
            End If

        Catch
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Reads until m_blnRecvFinished is True, passing each non-empty chunk to CheckAscii. The text
    ''' is not returned by this method itself.
    ''' </summary>
    Public Overrides Sub ReadAscii()
        ' This buffer is used only to set nLength before the loop. The loop builds its own buffer
        ' before every GpListen call.
        Dim sTmp As New String(" "c, 10000)
        ' In/out length for GpListen: the capacity on the way in, the received count on the way
        ' out.
        Dim nLength As Integer
        ' The flag is cleared before reading so that a True left over from an earlier read does
        ' not end the loop before any data arrives.
        m_blnRecvFinished = False
        Try
            nLength = sTmp.Length
            m_nCmd(0) = 2
            ' This is the same count-and-two-addresses layout as SendCommand, with the two
            ' addresses in the opposite order. Keep both methods in step if either one changes.
            m_nCmd(1) = m_nYrAddr
            ' m_nMyAddr goes second here, the opposite of SendCommand, where it comes first.
            m_nCmd(2) = m_nMyAddr
            ' Only m_blnRecvFinished ends this loop normally, and none of this method's lines set
            ' it True. The end of data must therefore be flagged elsewhere, for example within
            ' CheckAscii, or an exception must leave the loop. A GpListen error code in m_nRet,
            ' other than data receive over, raises an exception.
            While m_blnRecvFinished = False
                ' A fresh 10000-space buffer on each pass restores full capacity after the
                ' Substring below shortened sTmp. It also resets nLength to 10000 as the capacity
                ' input.
                sTmp = New String(" "c, 10000)
                ' Resetting is needed because GpListen overwrote nLength with the previous count.
                ' Without it, a 12-character reply would cap the next read at 12 characters.
                nLength = sTmp.Length
                ' nLength goes in as the buffer capacity of 10000 and comes back as the count
                ' GpListen reports. sTmp is filled in place, because a Declare passes a ByVal
                ' String in a way that lets the callee write into it.
                m_nRet = GpListen(m_nCmd(0), nLength, sTmp)
                ' AndAlso evaluates the mask only when CheckRet returned 1, and CheckRet has
                ' already rewritten m_sErrText either way. Example: &HFE gives 1 and a low byte
                ' other than &H80, so the loop throws with the timeout text. &H80 gives 1 but
                ' fails the second test, so the data is kept and the loop carries on.
                If CheckRet("GpListen", m_nRet, m_sErrText) = 1 AndAlso (m_nRet And &HFF) <> &H80 Then
                    Throw New Exception(m_sErrText)
                End If
                ' Substring throws ArgumentOutOfRangeException if nLength comes back negative or
                ' above 10000, so the reported count must stay within the buffer just allocated.
                ' Example: a reply of 12 characters leaves sTmp holding just those 12.
                sTmp = sTmp.Substring(0, nLength)
                ' An empty read is not passed to CheckAscii. The loop then calls GpListen again
                ' with the same address list.
                If sTmp.Length > 0 Then
                    ' Each call sees only the latest chunk, never the text from earlier passes,
                    ' because this method keeps no running total. Any joining of chunks therefore
                    ' happens in CheckAscii.
                    CheckAscii(sTmp, sTmp.Length)
                End If
            End While
        Catch
            Throw
        End Try
    End Sub

End Class
