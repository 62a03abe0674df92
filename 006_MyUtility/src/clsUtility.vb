''' <summary>
''' Collects stand-alone helpers for shortening a path to fit a pixel width through the shell
''' PathCompactPath API, validating input strings, splitting seconds into minutes and seconds, and
''' detecting a second running process. Every Is function follows one convention: it returns 0 when
''' the string passes and -1 when it fails, so callers compare the result against 0 rather than
''' testing a Boolean. The only instance state is a Shift_JIS encoding used by the half-width check.
''' The two GetPathCompactPath overloads share the same NUL-terminator handling and differ only in
''' who owns the Graphics object.
''' </summary>
Public Class clsUtility

    ''' <summary>
    ''' IsHankaku uses this encoding. Shift_JIS stores ASCII and half-width katakana in one byte and
    ''' full-width characters in two, which is what makes counting bytes work there.
    ''' </summary>
    Private SJisEnc As Text.Encoding = Text.Encoding.GetEncoding("Shift_JIS")

    ''' <summary>
    ''' パスを指定したラベル幅に納める
    ''' </summary>
    ''' <param name="lpszPath">納めたいパス</param>
    ''' <param name="dx">幅の指定</param>
    ''' <returns>納めたパス</returns>
    ''' <remarks></remarks>
    Private Declare Function PathCompactPath Lib "shlwapi.dll" Alias "PathCompactPathA" ( _
    ByVal hdc As System.Int32, _
    ByVal lpszPath As String, _
    ByVal dx As System.Int32 _
    ) As System.Int32

    ''' <summary>
    ''' パスを指定したラベル幅に納める
    ''' </summary>
    ''' <param name="s">納めたいパス</param>
    ''' <param name="nWidth">幅</param>
    ''' <param name="ctrlGetHDC">パスを表示するコントロール</param>
    ''' <returns>納めたパス</returns>
    ''' <remarks></remarks>
    Public Function GetPathCompactPath(ByVal s As String, ByVal nWidth As Integer, ByVal ctrlGetHDC As System.Windows.Forms.Control) As String

        Dim sBuf As String

        '====================
        '指定したコントロールに関連付けられたデバイスコンテキストを利用する
        '====================

        Dim szNullStr As String
        ' A NUL character marks the end of the text, so the result can be cut at the first
        ' terminator found in the buffer.
        szNullStr = Convert.ToChar(0).ToString
        Dim hDC As Integer
        ' The Graphics is created here and disposed below, so this overload owns it for the whole
        ' call.
        Dim ctrlGr As System.Drawing.Graphics = ctrlGetHDC.CreateGraphics()
        ' The API measures text width against this raw device context. The handle must be released
        ' before the Graphics can be used again or disposed.
        hDC = ctrlGr.GetHdc().ToInt32()
        ' Appending a NUL means the IndexOf below always finds one, even when the API leaves the
        ' string unchanged because it already fits.
        s = s & szNullStr
        ' Declare passes the String so that the API's in-place edit is copied back into s. nWidth
        ' is in pixels, and a path that is too long has middle components replaced with an
        ' ellipsis. The return value is ignored.
        PathCompactPath(hDC, s, nWidth)
        ' The handle is released before Dispose. Skipping this step would leave the Graphics
        ' unusable while the device context is still held.
        ctrlGr.ReleaseHdc()
        ctrlGr.Dispose()
        'NULLより前を取り出して返す
        sBuf = s.Substring(0, s.IndexOf(szNullStr))

        Return sBuf

    End Function

    ''' <summary>
    ''' パスを指定したラベル幅に納める
    ''' </summary>
    ''' <param name="s">納めたいパス</param>
    ''' <param name="nWidth">幅</param>
    ''' <param name="Gr">パスを表示するコントロールのデバイスコンテキスト</param>
    ''' <returns>納めたパス</returns>
    ''' <remarks></remarks>
    Public Function GetPathCompactPath(ByVal s As String, ByVal nWidth As Integer, ByVal Gr As System.Drawing.Graphics) As String

        Dim sBuf As String

        '使用するデバイスコンテキストを、他で使用しているものをそのまま使用できるようにする
        Dim szNullStr As String
        szNullStr = Convert.ToChar(0).ToString
        Dim hDC As Integer
        ' The caller's Graphics is borrowed: the handle is taken and released here, but the
        ' Graphics itself stays open for the caller to keep using and dispose.
        hDC = Gr.GetHdc().ToInt32()
        s = s & szNullStr
        PathCompactPath(hDC, s, nWidth)
        Gr.ReleaseHdc()
        'NULLより前を取り出して返す
        sBuf = s.Substring(0, s.IndexOf(szNullStr))

        Return sBuf

    End Function

    ''' <param name="s">チェックする文字列</param>
    ''' <returns>0:文字列を保持している、-1:文字列は保持してない</returns>
    ''' <remarks></remarks>
    Public Function IsNotNull(ByVal s As String) As Integer

        ' Whitespace-only input counts as empty. For example, "  " gives -1 and " a " gives 0.
        s = s.Trim
        If s = "" Then
            Return -1
        Else
            Return 0
        End If

    End Function

    ''' <summary>
    ''' Int16で纏まる文字列かどうかをチェックする
    ''' </summary>
    ''' <param name="s">チェックする文字列</param>
    ''' <returns>0:まる、-1:纏まらない</returns>
    ''' <remarks></remarks>
    Public Function IsInt16(ByVal s As String) As Integer

        Try
            ' Parse throws on non-integer text or on values outside -32768 to 32767, and the Catch
            ' turns every such failure into -1. For example, "40000" gives -1. A string containing
            ' a period is also rejected.
            Int16.Parse(s)
            If s.IndexOf("."c) <> -1 Then
                Throw New Exception
            End If
            Return 0
        Catch
            Return -1
        End Try

    End Function

    ''' <summary>
    ''' 0以上Int16で纏まる文字列かどうかをチェックする
    ''' </summary>
    ''' <param name="s">チェックする文字列</param>
    ''' <returns>0:まる、-1:纏まらない</returns>
    ''' <remarks></remarks>
    Public Function IsInt16P(ByVal s As String) As Integer

        Try
            ' This works the same as IsInt16 plus a sign test. "-1" parses but returns -1, while
            ' "0" is accepted and returns 0.
            Dim n As Int16 = Int16.Parse(s)
            If s.IndexOf("."c) <> -1 Then
                Throw New Exception
            End If
            If n < 0 Then
                Throw New Exception
            End If
            Return 0
        Catch
            Return -1
        End Try

    End Function

    ''' <summary>
    ''' Int32で纏まる文字列かチェックする
    ''' </summary>
    ''' <param name="s">チェックする文字列</param>
    ''' <returns>0:まる、-1:纏まらない</returns>
    ''' <remarks></remarks>
    Public Function IsInt32(ByVal s As String) As Integer

        Try
            ' This uses the same scheme as IsInt16 over the Int32 range, so "40000" gives 0 here.
            Int32.Parse(s)
            If s.IndexOf("."c) <> -1 Then
                Throw New Exception
            End If
            Return 0
        Catch
            Return -1
        End Try

    End Function

    ''' <summary>
    ''' 0以上Int32で纏まる文字列かどうかをチェックする
    ''' </summary>
    ''' <param name="s">チェックする文字列</param>
    ''' <returns>0:まる、-1:纏まらない</returns>
    ''' <remarks></remarks>
    Public Function IsInt32P(ByVal s As String) As Integer

        Try
            Dim n As Int32 = Int32.Parse(s)
            If s.IndexOf("."c) <> -1 Then
                Throw New Exception
            End If
            If n < 0 Then
                Throw New Exception
            End If
            Return 0
        Catch
            Return -1
        End Try

    End Function

    ''' <summary>
    ''' Single型の実数かどうかチェックする
    ''' </summary>
    ''' <param name="s">チェックする文字列</param>
    ''' <returns>0:実数、-1:実数でない</returns>
    ''' <remarks></remarks>
    Public Function IsReal(ByVal s As String) As Integer

        Try
            ' Any text that Single.Parse accepts under the current culture passes, including
            ' decimal points and exponents such as "1e3".
            Single.Parse(s)
            Return 0
        Catch
            Return -1
        End Try

    End Function

    ''' <summary>
    ''' Double型の実数かどうかチェックする
    ''' </summary>
    ''' <param name="s">チェックする文字列</param>
    ''' <returns>0:実数、-1:実数でない</returns>
    ''' <remarks></remarks>
    Public Function IsRealDbl(ByVal s As String) As Integer

        Try
            ' This works the same as IsReal, but the text is parsed as Double.
            Double.Parse(s)
            Return 0
        Catch
            Return -1
        End Try

    End Function

    ''' <summary>
    ''' 文字列かどうかチェックする
    ''' </summary>
    ''' <param name="s">チェックする文字列</param>
    ''' <returns>0:文字列として問題ない、-1:対応してない文字が含まれている</returns>
    ''' <remarks></remarks>
    Public Function IsStrings(ByVal s As String) As Integer

        ' ASCIIEncoding turns each non-ASCII character into a '?' byte, so only the control
        ' characters 0 to 31 can produce -1. A tab or newline fails, while Japanese text passes.
        Dim bytes As Byte() = New System.Text.ASCIIEncoding().GetBytes(s)
        Dim buf As Integer = 0

        '文字列として許容できない文字が含まれていないかを調べる

        Try
            For Each b As Byte In bytes
                If 0 <= b AndAlso b <= 31 Then
                    buf = -1
                    Exit For
                End If
            Next
            Return buf
        Catch
            Return -1
        End Try

    End Function

    ''' <summary>
    ''' ファイル名/フォルダ名として問題ない文字かどうかをチェックする
    ''' </summary>
    ''' <param name="s">チェックする文字列</param>
    ''' <returns>0:使用できない文字が含まれていない、-1:使用できない文字が含まれている</returns>
    ''' <remarks></remarks>
    Public Function IsFileFolderName(ByVal s As String) As Integer

        Dim retValue As Integer = 0

        ' The string is checked against the platform's list of characters not allowed in a file
        ' name. Path separators are on that list, so a string containing a backslash gives -1.
        For Each invalidChar As Char In System.IO.Path.GetInvalidFileNameChars
            If s.IndexOf(invalidChar) > -1 Then
                retValue = -1
                Exit For
            End If
        Next

        Return retValue

    End Function

    ''' <summary>
    ''' 半角かどうかをチェックする
    ''' </summary>
    ''' <param name="s">チェックする文字列</param>
    ''' <returns>0:半角、-1:半角ではない</returns>
    ''' <remarks></remarks>
    Public Function IsHankaku(ByVal s As String) As Integer

        ' Equal counts mean every character took one byte. "abc" gives 3 bytes for 3 characters
        ' and returns 0, while "aあ" gives 3 bytes for 2 characters and returns -1.
        If SJisEnc.GetByteCount(s) = s.Length Then
            Return 0
        Else
            Return -1
        End If

    End Function

    ''' <summary>
    ''' 秒を分と秒に分ける
    ''' </summary>
    ''' <param name="nInputSecond">秒</param>
    ''' <remarks></remarks>
    Public Sub GetHMS(ByVal nInputSecond As Integer _
                        , ByRef nSecond As Integer _
                        , ByRef nMinute As Integer)

        ' DivRem returns the quotient as minutes and writes the remainder to nSecond. For example,
        ' 125 gives 2 minutes and 5 seconds, and -125 gives -2 and -5.
        nMinute = Math.DivRem(nInputSecond, 60, nSecond)

    End Sub

    ''' <summary>
    ''' プロセスが２つ以上起動しているかどうか
    ''' </summary>
    ''' <remarks></remarks>
    Public Function PrevInstance() As Boolean

        ' The current process is in the list, so more than one match means another process with
        ' the same name is running. Matching is by name only, so any other program with that
        ' process name also counts.
        If Process.GetProcessesByName(Process.GetCurrentProcess.ProcessName).Length > 1 Then
            Return True
        Else
            Return False
        End If

    End Function

End Class
