' Checks that a data file's companion header file was written by the expected program and is of
' the expected type, and works out numbered follow-on file names of the form base_N.ext in a
' folder. CheckValidHeaderFile reads the header whose path is the data path with its extension
' swapped. GetParameter then pulls comma-separated values from the line that starts with a given
' title. The naming methods cut the name at its last underscore to get the base, list the matching
' files and take the highest numeric suffix. The fields set through the constructor or the
' WriteOnly properties decide what the header must contain and which extension it has.
Imports System.IO

''' <summary>
''' The parameterless constructor leaves the program name and type as Nothing, which VB's = and
''' &lt;&gt; treat as equal to an empty string, so the type check is then skipped.
''' </summary>
Public Class clsFileInfo
		Implements IDisposable

        Protected m_blnDisposed As Boolean = False
        ''' <summary>
        ''' GetParameter cuts a value off at the first such pair after its title.
        ''' </summary>
        Private m_sCRLF As String = System.Convert.ToChar(13).ToString + System.Convert.ToChar(10).ToString
        Private m_cEnvironPersonal As clsEnvironPersonal
        Private m_sDraType As String
        Private m_sAppExeName As String
        Private m_sExtnHeader As String = ".hed"
        '---------------------------------------------------------------------------------------------------
        Private m_sBranchFormat As String = ""
        '---------------------------------------------------------------------------------------------------

        Public Sub Dispose() Implements IDisposable.Dispose
            If m_blnDisposed = False Then
                m_blnDisposed = True
                System.GC.SuppressFinalize(Me)
            End If
        End Sub

        Public Sub New()
        End Sub
        Public Sub New(ByVal sAppExeName As String, ByVal sExtnHeader As String, ByVal sDraType As String)
            m_sDraType = sDraType
            m_sAppExeName = sAppExeName
            m_sExtnHeader = sExtnHeader
        End Sub

        Friend WriteOnly Property sDraType() As String
            Set(ByVal Value As String)
                m_sDraType = Value
            End Set
        End Property
        Friend WriteOnly Property sAppExeName() As String
            Set(ByVal Value As String)
                m_sAppExeName = Value
            End Set
        End Property
        Friend WriteOnly Property sExtnHeader() As String
            Set(ByVal Value As String)
                m_sExtnHeader = Value
            End Set
        End Property

        Friend Function CheckValidHeaderFile(ByVal sF As String) As Integer
            Dim sHeader As String = String.Empty
            Return CheckValidHeaderFile(sF, sHeader)
        End Function
        ''' <summary>
        ''' sF must contain a ".", because its last dot marks where the header extension replaces
        ''' the old one, e.g. run_3.dat becomes run_3.hed with the default extension. Returns -1
        ''' when the header cannot be opened or read, or when its program or type does not match,
        ''' and 0 otherwise. After a successful read, sHeader holds the whole header text.
        ''' </summary>
        Friend Function CheckValidHeaderFile(ByVal sF As String, ByRef sHeader As String) As Integer

            sF = sF.Substring(0, sF.LastIndexOf("."c)) & m_sExtnHeader
            Dim sr As System.IO.StreamReader = Nothing
            Try
                ' Encoding.GetEncoding(0) gives the platform's default encoding.
                sr = New System.IO.StreamReader(sF, System.Text.Encoding.GetEncoding(0))
            Catch ex As Exception
                Return -1
            End Try
            Try
                sHeader = sr.ReadToEnd
            Catch ex As Exception
                ' The Finally block still closes the reader before this value is returned.
                Return -1
            Finally
                sr.Close()
                sr = Nothing
            End Try

            ' Starts as one empty element because GetParameter leaves ss unchanged when the title
            ' or the CRLF after it is missing, and ss(0) is then compared as empty.
            Dim ss() As String = New String() {String.Empty}
            GetParameter(sHeader, "DRA_SOFTWARE_INFO ", ss)
            ' Only the first comma-separated value is checked.
            If ss(0) <> m_sAppExeName Then
                Return -1
            End If

            If m_sDraType = String.Empty Then
                Return 0
            Else
                'ファイルの種類が指定されている場合は
                'ファイルの種類をチェック
                GetParameter(sHeader, "DRA_TYPE ", ss)
                If ss(0) <> m_sDraType Then
                    Return -1
                Else
                    Return 0
                End If
            End If

        End Function

        ''' <summary>
        ''' Takes the first occurrence of sTitle, keeps the text up to the next CRLF, removes every
        ''' occurrence of the title from it and splits the rest on commas, e.g. "DRA_TYPE A,B"
        ''' followed by CRLF gives {"A", "B"}. The titles passed in end with a space, so that space
        ''' is removed together with the title.
        ''' </summary>
        Private Sub GetParameter(ByVal sHeader As String, ByVal sTitle As String, ByRef ss() As String)
            Dim nIdx As Integer = sHeader.IndexOf(sTitle)
            If nIdx = -1 Then
                Exit Sub
            End If
            Dim sTemp As String = sHeader.Substring(nIdx)
            nIdx = sTemp.IndexOf(m_sCRLF)
            If nIdx = -1 Then
                Exit Sub
            End If
            sTemp = sTemp.Substring(0, nIdx)
            sTemp = sTemp.Replace(sTitle, String.Empty)
            ss = sTemp.Split(","c)
        End Sub

        ''' <summary>
        ''' Drops the folder and the extension, then everything from the last underscore on, e.g.
        ''' C:\d\run_12.dat and C:\d\run.dat both give run. A name like my_run.dat gives my whether
        ''' or not the suffix is a number.
        ''' </summary>
        Private Function GetBaseFileName(ByVal sF As String) As String

            Dim sBaseFileName As String = String.Empty
            sF = System.IO.Path.GetFileNameWithoutExtension(sF)
            Dim nIdx As Integer = sF.LastIndexOf("_"c)
            If nIdx = -1 Then
                sBaseFileName = sF
            Else
                sBaseFileName = sF.Substring(0, nIdx)
            End If
            Return sBaseFileName

        End Function

        ''' <summary>
        ''' For each name, reads the text between the last underscore and the last dot and keeps the
        ''' largest integer. Names whose text does not parse are skipped, and because the start
        ''' value is 0, negative numbers never win. For example, run_2.dat, run_10.dat and run_x.dat
        ''' give 10.
        ''' </summary>
        Private Function GetMaximumBranchNumber(ByVal cFis() As FileInfo) As Integer

            Dim i As Integer
            Dim sFName As String
            Dim nIdx As Integer
            Dim nIdx1 As Integer
            Dim nMaxIdx As Integer = 0
            For Each fi As FileInfo In cFis
                sFName = fi.Name
                nIdx = sFName.LastIndexOf("_"c)
                nIdx1 = sFName.LastIndexOf("."c)
                If nIdx <> -1 And nIdx1 <> -1 Then
                    If nIdx < nIdx1 Then
                        sFName = sFName.Substring(nIdx + 1, nIdx1 - nIdx - 1)
                        Try
                            i = Integer.Parse(sFName)
                            If i > nMaxIdx Then
                                nMaxIdx = i
                            End If
                        Catch ex As Exception
                        End Try
                    End If
                End If
            Next
            Return nMaxIdx

        End Function

        ''' <summary>
        ''' Uses the same parsing for one path and gives 0 when there is no underscore before the
        ''' last dot or the text does not parse.
        ''' </summary>
        Private Function GetBranchNumber(ByVal sF As String) As Integer

            Dim nMaxIdx As Integer = 0
            Dim nIdx As Integer = sF.LastIndexOf("_"c)
            Dim nIdx1 As Integer = sF.LastIndexOf("."c)
            If Not (nIdx = -1 Or nIdx1 = -1) Then
                If nIdx < nIdx1 Then
                    sF = sF.Substring(nIdx + 1, nIdx1 - nIdx - 1)
                    Try
                        nMaxIdx = Integer.Parse(sF)
                    Catch ex As Exception
                    End Try
                End If
            End If
            Return nMaxIdx

        End Function

        ''' <summary>
        ''' Lists the files named base_*ext in the folder of sF. If there are none, the plain
        ''' base.ext is proposed with branch 0, unless that file already exists, in which case
        ''' base_1.ext is proposed with branch 1. Otherwise the largest branch plus one is used,
        ''' e.g. with run_2.dat and run_10.dat present it gives run_11.dat and 11. Matches with no
        ''' numeric suffix count as 0 and lead to base_1.
        ''' </summary>
        Friend Sub GetNextFile(ByVal sF As String, ByRef nBranchNum As Integer, ByRef sNextFileName As String)
            Dim sF1 As String = System.IO.Path.GetDirectoryName(sF)
            Dim sExtn As String = System.IO.Path.GetExtension(sF)
            Dim cdi As New System.IO.DirectoryInfo(System.IO.Path.GetDirectoryName(sF))
            Dim cFis() As FileInfo
            Dim sBase As String = GetBaseFileName(sF)
            cFis = cdi.GetFiles(sBase & "_" & "*" & sExtn)

            Dim sFF As String
            Dim i As Integer
            If cFis.Length = 0 Then
                sFF = System.IO.Path.Combine(sF1, sBase & sExtn)
                If System.IO.File.Exists(sFF) = True Then
                    sNextFileName = System.IO.Path.Combine(sF1, sBase & "_" & 1.ToString(m_sBranchFormat) & sExtn)
                    nBranchNum = 1
                Else
                    sNextFileName = sFF
                    nBranchNum = 0
                End If
            Else
                i = GetMaximumBranchNumber(cFis)
                sNextFileName = System.IO.Path.Combine(sF1, sBase & "_" & (i + 1).ToString(m_sBranchFormat) & sExtn)
                nBranchNum = i + 1
            End If

        End Sub

        Friend Function GetNextFile(ByVal sF As String) As String

            Dim i As Integer
            Dim s As String = String.Empty
            GetNextFile(sF, i, s)
            Return s

        End Function

        ''' <summary>
        ''' Works like GetNextFile but gives the highest existing branch: base_N.ext with N the
        ''' largest suffix. With no numbered files it gives base.ext and 0 when that file exists,
        ''' and otherwise an empty name and -1.
        ''' </summary>
        Friend Sub GetLastFile(ByVal sF As String, ByRef nBranchNum As Integer, ByRef sLastFileName As String)
            Dim sF1 As String = System.IO.Path.GetDirectoryName(sF)
            Dim sExtn As String = System.IO.Path.GetExtension(sF)
            Dim cdi As New System.IO.DirectoryInfo(System.IO.Path.GetDirectoryName(sF))
            Dim cFis() As FileInfo
            Dim sBase As String = GetBaseFileName(sF)
            cFis = cdi.GetFiles(sBase & "_" & "*" & sExtn)

            Dim i As Integer
            If cFis.Length = 0 Then
                If System.IO.File.Exists(System.IO.Path.Combine(sF1, sBase & sExtn)) = True Then
                    sLastFileName = System.IO.Path.Combine(sF1, sBase & sExtn)
                    nBranchNum = 0
                Else
                    sLastFileName = String.Empty
                    nBranchNum = -1
                End If
            Else
                i = GetMaximumBranchNumber(cFis)
                sLastFileName = System.IO.Path.Combine(sF1, sBase & "_" & i.ToString(m_sBranchFormat) & sExtn)
                nBranchNum = i
            End If

        End Sub

        ''' <summary>
        ''' Works only from the name passed in, without listing the folder, and adds one to its
        ''' suffix, e.g. run.dat or run_x.dat gives run_1.dat, and run_4.dat gives run_5.dat. Only a
        ''' suffix of -1 makes the count 0, which returns base.ext.
        ''' </summary>
        Friend Function GetNextFile_WithoutDirectoryInfoGetFiles(ByVal sF As String) As String
            Dim sF1 As String = System.IO.Path.GetDirectoryName(sF)
            Dim sExtn As String = System.IO.Path.GetExtension(sF)
            Dim sBase As String = GetBaseFileName(sF)
            Dim nIdx As Integer = GetBranchNumber(sF)
            nIdx += 1
            If nIdx = 0 Then
                Return System.IO.Path.Combine(sF1, sBase & sExtn)
            Else
                Return System.IO.Path.Combine(sF1, sBase & "_" & nIdx.ToString(m_sBranchFormat) & sExtn)
            End If
        End Function
End Class
