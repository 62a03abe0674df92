' Holds a column of strings and converts them to and from the numeric types used by the base item
' interface. Numbers are stored as their ToString text and read back with the Visual Basic
' conversion functions, which return 0 when the text does not convert. AddDataArray joins strings
' element by element, while division and multiplication return -1. SetInit sizes storage with the
' same 1000-slot growth as the other item types, but new slots are left as Nothing rather than
' filled with a marker.
Imports System.Math

Public Class clsItemString
    Inherits clsItem

    Protected m_Dat() As String
    ''' <summary>
    ''' Exposed through sHoleData. Nothing in this class compares stored values against it, so
    ''' GetValueString returns holes as they are stored.
    ''' </summary>
    Protected m_sHoleData As String

    Public Sub New()
        MyBase.New()
        m_nItemType = EnumItemType.iTypeString
    End Sub

    Protected Friend Overrides Sub SetDataArray(ByRef sPara() As String)
        m_Dat = sPara
        m_nNumOfData = m_Dat.Length
    End Sub

    Protected Friend Overrides Sub GetDataArray(ByRef sPara() As String)
        sPara = m_Dat
    End Sub

    ''' <summary>
    ''' Appends sPara(ii) to each stored string. If sPara is shorter, an exception is raised after
    ''' the earlier elements were changed, and -1 is returned.
    ''' </summary>
    Protected Friend Overrides Function AddDataArray(ByRef sPara() As String) As Integer
        Dim ii As Integer

        Try
            For ii = 0 To m_Dat.Length - 1
                m_Dat(ii) += sPara(ii)
            Next

            Return (0)
        Catch
            Return (-1)
        End Try
    End Function

    Protected Friend Overrides Function DivDataArray(sPara As String) As Integer
        Return (-1)
    End Function

    Protected Friend Overrides Function TimesDataArray(sPara As String) As Integer
        Return (-1)
    End Function

    ''' <summary>
    ''' ToString uses the current culture, so reading the text back with CDbl or CSng depends on
    ''' that same culture.
    ''' </summary>
    Protected Friend Overrides Sub SetValue(nIndex As Integer, nPara As Integer)
        m_Dat(nIndex) = nPara.ToString()
    End Sub

    Protected Friend Overrides Sub SetValue(nIndex As Integer, sngPara As Single)
        m_Dat(nIndex) = sngPara.ToString()
    End Sub

    Protected Friend Overrides Sub SetValue(nIndex As Integer, dblPara As Double)
        m_Dat(nIndex) = dblPara.ToString()
    End Sub

    Protected Friend Overrides Sub SetValue(nIndex As Integer, sPara As String)
        m_Dat(nIndex) = sPara
    End Sub

    Protected Friend Overrides Sub SetValue(nIndex As Integer, shortPara As Short)
        m_Dat(nIndex) = shortPara.ToString()
    End Sub

    ''' <summary>
    ''' CInt parses the text and rounds to the nearest even number, so "2.5" gives 2. Text that is
    ''' not numeric or exceeds the Integer range returns 0.
    ''' </summary>
    Protected Friend Overridable Sub GetValue(nIndex As Integer, ByRef nPara As Integer)
        Try
            nPara = CInt(m_Dat(nIndex))
        Catch
            nPara = 0
        End Try
    End Sub

    Protected Friend Overridable Sub GetValue(nIndex As Integer, ByRef sngPara As Single)
        Try
            sngPara = CSng(m_Dat(nIndex))
        Catch
            sngPara = 0.0
        End Try
    End Sub

    Protected Friend Overridable Sub GetValue(nIndex As Integer, ByRef dblPara As Double)
        Try
            dblPara = CDbl(m_Dat(nIndex))
        Catch
            dblPara = 0
        End Try
    End Sub

    Protected Friend Overridable Sub GetValue(nIndex As Integer, ByRef sPara As String)
        sPara = m_Dat(nIndex)
    End Sub

    Protected Friend Overridable Sub GetValue(nIndex As Integer, ByRef shortPara As Short)
        Try
            shortPara = CShort(m_Dat(nIndex))
        Catch
            shortPara = 0
        End Try
    End Sub

    ''' <summary>
    ''' Empty for an index at or past the end. Otherwise the stored value is returned, which may be
    ''' Nothing for slots added by SetInit.
    ''' </summary>
    Protected Friend Overrides Function GetValueString(nIndex As Integer) As String
        Dim str As String = String.Empty

        If nIndex < m_Dat.Length Then
            Call GetValue(nIndex, str)
        Else
            str = String.Empty
        End If

        Return (str)
    End Function

    Protected Friend Overrides Function GetValueStringWithFormat(nIndex As Integer) As String
        Return (GetValueString(nIndex))
    End Function

    ''' <summary>
    ''' With preserve, n = 2500 grows storage to 3000 slots, and the early exit still sets the
    ''' count. Otherwise the array is exactly n long.
    ''' </summary>
    Protected Friend Overrides Sub SetInit(n As Integer, blnPreserve As Boolean)
        m_nNumOfData = n

        If blnPreserve = True AndAlso (Not m_Dat Is Nothing) Then
            If m_Dat.Length > n Then Exit Sub
            Dim nLast As Integer = ((n \ 1000) + 1) * 1000 - 1
            ReDim Preserve m_Dat(nLast)
        Else
            ReDim m_Dat(n - 1)
        End If
    End Sub

    Protected Friend Property sHoleData As String
        Get
            Return m_sHoleData
        End Get
        Set(value As String)
            m_sHoleData = value
        End Set
    End Property

End Class
