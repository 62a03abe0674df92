' Loads every file with the chosen extension from a temp directory, treats each file's bytes as
' packed Single values, and stores them in the shared item collection under an integer key taken
' from the file name. The file list m_cFis is built only inside the sTempPath and sExtnTemp
' setters; the constructor stores the path without scanning, so one of those setters must run
' before SaveData. SaveData first checks that all file lengths agree, then reads, converts and
' stores each file in turn. Dispose only drops the directory and file-list references.
Option Strict On
Option Explicit On
Imports MyData
Imports MyUtility

Public Class clsMeasDatasFromSingleFile
    Implements System.IDisposable
    #Region "Member"
    Protected m_blnDisposed As Boolean = False
    Public Sub Dispose() Implements System.IDisposable.Dispose
        If Not (m_blnDisposed) Then
            m_cDi = Nothing
            m_cFis = Nothing
            m_blnDisposed = True
            System.GC.SuppressFinalize(Me)
        End If
    End Sub
    #End Region

    #Region "Initialize"
    Public Sub New(ByVal sTempPath As String, ByRef cDatas As clsItemCollection)
        m_sTempPath = sTempPath
        m_cDatas = cDatas
    End Sub
    Private m_sTempPath As String
    Public WriteOnly Property sTempPath As String
        Set(value As String)
            m_sTempPath = value
            m_cDi = Nothing
            ' Each path change rescans the directory with the pattern "*" plus the extension, so
            ' with the default ".sng" a file such as 12.sng is picked up.
            m_cDi = New System.IO.DirectoryInfo(m_sTempPath)
            m_cFis = m_cDi.GetFiles("*" + m_sExtnTemp)
        End Set
    End Property
    Private m_sExtnTemp As String = ".sng"
    Public WriteOnly Property sExtnTemp() As String
        Set(value As String)
            m_sExtnTemp = value
            m_cDi = Nothing
            m_cDi = New System.IO.DirectoryInfo(m_sTempPath)
            ' The rescan uses the path as last set, so changing only the extension re-lists the
            ' same directory.
            m_cFis = m_cDi.GetFiles("*" + m_sExtnTemp)
        End Set
    End Property
    Private m_cDatas As clsItemCollection
    Public WriteOnly Property cDatas As clsItemCollection
        Set(value As clsItemCollection)
            m_cDatas = value
        End Set
    End Property
    Private m_cDi As System.IO.DirectoryInfo
    Private m_cFis As System.IO.FileInfo()
    Public Event evtWriteEnd(ByVal sender As Object, ByRef blnCanceled As Boolean)
    Public Event evtSetCount(ByVal sender As Object, ByVal nCount As Integer)
    #End Region
    #Region "実験データの読込"
    Private m_cFs_Source As System.IO.FileStream
    Private m_cBr_Source As System.IO.BinaryReader

    Public Sub SaveData()
        Dim lngMeasCnt As Long
        Dim nFi As Integer = 0
        Dim byteBuf As Byte()
        Dim nKey As Integer

        nFi = 0
        lngMeasCnt = 0
        For Each fi As System.IO.FileInfo In m_cFis
            ' First pass: every file must match the first file's length; afterwards lngMeasCnt
            ' holds that common byte count, which fixes the array size used for all files.
            If nFi > 0 AndAlso lngMeasCnt <> fi.Length Then
                Throw New System.Exception("FileSize does not agree")
            End If
            lngMeasCnt = fi.Length
            nFi += 1
        Next
        byteBuf = Nothing
        nFi = 0
        For Each fi As System.IO.FileInfo In m_cFis
            Try
                m_cFs_Source = New System.IO.FileStream(fi.FullName, System.IO.FileMode.Open, System.IO.FileAccess.Read)
            Catch ex As System.Exception
                Throw
            End Try
            Try
                m_cBr_Source = New System.IO.BinaryReader(m_cFs_Source, System.Text.Encoding.GetEncoding(0))
            Catch ex As Exception
                m_cFs_Source.Close()
                m_cFs_Source = Nothing
                Throw
            End Try

            Try
                ' The length is narrowed to Integer for ReadBytes, so the whole file is read in
                ' one call.
                byteBuf = m_cBr_Source.ReadBytes(CType(lngMeasCnt, Integer))
            Catch ex As Exception
                Throw
            Finally
                m_cFs_Source.Close()
                m_cBr_Source.Close()
                m_cFs_Source = Nothing
                m_cBr_Source = Nothing
            End Try
            Try
                ' The name without extension must parse as an integer, for example "12.sng" gives
                ' key 12; any other name raises a FormatException out of SaveData.
                nKey = Integer.Parse(System.IO.Path.GetFileNameWithoutExtension(fi.Name))
                ' The upper bound is bytes \ 4 - 1, so a 4000-byte file gives 1000 Singles,
                ' indices 0 to 999; BlockCopy copies the raw bytes into them unchanged.
                Dim sngBuf(CInt(lngMeasCnt \ 4 - 1)) As Single
                Buffer.BlockCopy(byteBuf, 0, sngBuf, 0, byteBuf.Length)
                m_cDatas.SetDataArrayByKey(nKey, sngBuf)
            Catch ex As Exception
                Throw
            End Try
            nFi += 1
            ' SetInit runs after every file with the same element count, 1000 in the example
            ' above.
            m_cDatas.SetInit(CInt(lngMeasCnt \ 4), True)
        Next
    End Sub
#End Region
End Class
