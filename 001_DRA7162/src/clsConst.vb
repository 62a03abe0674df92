''' <summary>
''' Maps setting codes to display and format strings and back, so that other code stores enum
''' numbers and converts them only at the edges. Each pair of functions works as a round trip: the
''' number-to-string function defines the text, and the reverse function matches against that same
''' function's output, so changing a string in one place keeps both directions in step. Invalid
''' input to the forward functions yields String.Empty, and most reverse functions yield nEmpty
''' (-1). Dispose only records that it ran, because the class holds no resources.
''' </summary>
Public Class clsConst
    Implements IDisposable


#Region "Dispose 方法"

    ''' <summary>
    ''' Set once Dispose runs, so later calls return at once.
    ''' </summary>
    Protected m_blnDisposed As Boolean

    Public Sub New()

        Me.m_blnDisposed = False

    End Sub

    Public Sub Dispose() Implements System.IDisposable.Dispose

        If Me.m_blnDisposed = True Then
            Exit Sub
        Else
            'CleanUp

            'End CleanUp
            Me.m_blnDisposed = True
            GC.SuppressFinalize(Me)
        End If

    End Sub

#End Region


    '關於錯誤檢查
    '在DraLibrary中，大部分的程式是參照EnumList，而不是直接改值，
    '例如要從myleft.cNowTableList.nDataFileNowOrNext來對應要讀取的檔案要NOW還是NEXT，
    '先經由clsConst.vb按照myleft.cNowTableList.nDataFileNowOrNext的值，傳出一字串，再對應檔案名，
    '如果要更改DataFileNowOrNext的值，程式就要改，運用EnumList，未來要改這個值時，單由enum中改就可以了，
    '所以我認為，除了會連動的值以外，其他像DataFileNowOrNext之類的，不需要檢查有沒有打錯值。
    '但如果是要讀到DataFileNowOrNext之類的參數，再丟到EnumList中就必須要先檢查，所以在傳入的函式中，就要跟著用nCount檢查，
    '如果有錯，就不會順利傳出參數，而傳出空字串，所以在呼叫clsConst時，都要檢查有沒有傳字串。

#Region "View Scale"

    Public Enum eOnOff
        nEmpty = -1

        nOn = 1
        nOff = 0

        ''' <summary>
        ''' nCount is one past the largest valid value, so valid codes run from 0 to nCount - 1,
        ''' here 0 and 1.
        ''' </summary>
        nCount = 2
    End Enum

    Public Function GetOnOffString(ByVal n As Integer) As String

        Select Case n
            Case eOnOff.nOff
                Return "OFF"

            Case eOnOff.nOn
                Return "ON"

            Case Else
                Return String.Empty

        End Select

    End Function

    ''' <summary>
    ''' Compares against GetOnOffString output rather than literals, so "ON" gives 1, "OFF" gives 0
    ''' and any other text gives nEmpty (-1).
    ''' </summary>
    Public Function GetOnOffNumber(ByVal s As String) As Integer

        Select Case s
            Case GetOnOffString(eOnOff.nOff)
                Return eOnOff.nOff

            Case GetOnOffString(eOnOff.nOn)
                Return eOnOff.nOn

            Case Else
                Return eOnOff.nEmpty

        End Select

    End Function

    '實際用nEmpty表示無設定，以後在debug上能夠連動更正，不過實際無作用
    Friend Enum eScaleDiv
        ''' <summary>
        ''' The enum has no member for a valid count, so any integer is passed through unchecked.
        ''' </summary>
        nEmpty = -1

        nCount = 10
    End Enum

    Friend Function GetScaleDivString(ByVal nDiv As Integer) As String

        Return nDiv.ToString()

    End Function

    Friend Function GetScaleDivNumber(ByVal s As String) As Integer
        ' Integer.Parse raises a FormatException on non-numeric text and an ArgumentNullException
        ' on Nothing. No nEmpty value is returned.
        Return Integer.Parse(s)
    End Function


    Public Enum eDataFileNowOrNext
        nNow = 0
        nNext = 1
    End Enum

    ''' <summary>
    ''' Returns String.Empty for any code other than 0 or 1, which callers use to spot a bad value.
    ''' </summary>
    Public Function GetDataFileNowOrNextString(ByVal n As Integer) As String

        Select Case n
            Case eDataFileNowOrNext.nNow
                Return "NOW"

            Case eDataFileNowOrNext.nNext
                Return "NEXT"

            Case Else
                Return String.Empty

        End Select

    End Function

    '因為已經檢查且設定過，這邊沒有檢查
    Public Function GetDataFileNowOrNextNumber(ByVal s As String) As Integer

        ' With no Case Else, text that matches neither "NOW" nor "NEXT" falls through, and the
        ' function returns the Integer default 0, which equals nNow.
        Select Case s
            Case GetDataFileNowOrNextString(eDataFileNowOrNext.nNow)
                Return eDataFileNowOrNext.nNow

            Case GetDataFileNowOrNextString(eDataFileNowOrNext.nNext)
                Return eDataFileNowOrNext.nNext

        End Select

    End Function

#End Region

#Region "Digital point"

    Friend Enum eDPoint
        nEmpty = -1
        n0 = 0
        n1 = 1
        n2 = 2
        n3 = 3
        n4 = 4
        n5 = 5
        ''' <summary>
        ''' Six precisions, 0 to 5 decimal places, so valid indexes are 0 to nCount - 1.
        ''' </summary>
        nCount = 6
    End Enum

    ''' <summary>
    ''' Each pattern is seven characters wide, and n places follow the point; for example, n = 2
    ''' gives four '#' before the point and two after, "####.##".
    ''' </summary>
    Friend Function DPointString(ByVal n As Integer) As String

        Select Case n
            Case eDPoint.n0
                Return "#######"

            Case eDPoint.n1
                Return "#####.#"

            Case eDPoint.n2
                Return "####.##"

            Case eDPoint.n3
                Return "###.###"

            Case eDPoint.n4
                Return "##.####"

            Case eDPoint.n5
                Return "#.#####"

            Case Else
                Return String.Empty


        End Select

    End Function

    ''' <summary>
    ''' Inverse of DPointString: "###.###" gives 3, and a string matching no pattern gives nEmpty
    ''' (-1).
    ''' </summary>
    Friend Function DPointIndex(ByVal s As String) As Integer

        Select Case s
            Case DPointString(eDPoint.n0)
                Return eDPoint.n0

            Case DPointString(eDPoint.n1)
                Return eDPoint.n1

            Case DPointString(eDPoint.n2)
                Return eDPoint.n2

            Case DPointString(eDPoint.n3)
                Return eDPoint.n3

            Case DPointString(eDPoint.n4)
                Return eDPoint.n4

            Case DPointString(eDPoint.n5)
                Return eDPoint.n5

            Case Else
                Return eDPoint.nEmpty

        End Select

    End Function

#End Region

#Region "Moni Digital point"

    ''' <summary>
    ''' Uses '0' placeholders instead of '#'. In a .NET custom numeric format a '0' always prints a
    ''' digit, so with "0.00" the value 3.1 shows as "3.10".
    ''' </summary>
    Friend Function MoniDPointString(ByVal n As Integer) As String

        Select Case n
            Case eDPoint.n0
                Return "0"

            Case eDPoint.n1
                Return "0.0"

            Case eDPoint.n2
                Return "0.00"

            Case eDPoint.n3
                Return "0.000"

            Case eDPoint.n4
                Return "0.0000"

            Case eDPoint.n5
                Return "0.00000"

            Case Else
                Return String.Empty


        End Select

    End Function

#End Region


End Class
