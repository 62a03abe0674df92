Option Explicit On
Option Strict On

''' <summary>
'''被測定装置類の通信条件の基底クラスです。
''' </summary>
''' <remarks></remarks>
Public Class clsIfCond

    ''' <summary>
    ''' Instrument name and delimiter number are common to every link. A plain clsIfCond carries
    ''' only the delimiter in its comma string.
    ''' </summary>
    Protected m_sInstrumentName As String = String.Empty
    ''' <summary>
    ''' 0 is eDelim.nCrLf, 1 is eDelim.nCr.
    ''' </summary>
    Protected m_nDelim As Integer = clsIfConst.eDelim.nCrLf

    ''' <summary>
    '''コンストラクタ．
    ''' </summary>
    Public Sub New()
    End Sub
    ''' <summary>
    '''機器名です。
    ''' </summary>
    Public Property sInstrumentName() As String
        Get
            Return m_sInstrumentName
        End Get
        Set(ByVal value As String)
            m_sInstrumentName = value
        End Set
    End Property
    ''' <summary>
    '''デリミタ番号です。
    ''' </summary>
    Public Property nDelim() As Integer
        Get
            Return m_nDelim
        End Get
        Set(ByVal value As Integer)
            m_nDelim = value
        End Set
    End Property
    ''' <summary>
    '''対象機器のプロパティをカンマ区切り文字列に変換して返します．
    ''' </summary>
    Public Overridable Function GetStringFromProperty() As String
        Return m_nDelim.ToString
    End Function
    ''' <summary>
    '''対象機器のプロパティをカンマ区切り文字列から設定します．
    ''' </summary>
    ''' <returns>True: 正常, False:異常</returns>
    Public Overridable Function SetPropertyFromString(ByVal s As String) As Boolean
        Try
            m_nDelim = Integer.Parse(s.Split(New Char() {","c})(0))
            Return True
        Catch
            Return False
        End Try
    End Function
    ''' <summary>
    '''対象機器のプロパティをtoolTip向け文字列に変換して返します．
    ''' </summary>
    Public Overridable Function GetToolTipText() As String
        Return String.Empty
    End Function
End Class
