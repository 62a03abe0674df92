' Looks up error message text for the ja-JP culture by error number or code in the assembly's
' resError resources. An empty string is returned when the lookup throws.
Option Strict On
Option Explicit On

Imports System.Globalization
Imports System.Resources

Public Class clsError
    Implements IDisposable
#Region " IDisposable Support "
    ' 重複する呼び出しを検出するには
    Protected m_blnDisposed As Boolean = False

    Public Sub Dispose() Implements IDisposable.Dispose

        If Me.m_blnDisposed = False Then
            'ここに解放処理を記述
            Me.m_cLocRM = Nothing
            Me.m_CI = Nothing
            Me.m_blnDisposed = True

            GC.SuppressFinalize(Me)
        End If

    End Sub
#End Region

    Private m_cLocRM As ResourceManager
    Private m_CI As CultureInfo

    Public Sub New()
        Me.m_cLocRM = New ResourceManager(Me.GetType().Assembly.GetName().Name + ".resError", Me.GetType().Assembly)
        Me.m_CI = New CultureInfo("ja-JP")
    End Sub

    Friend Function GetErrMsg(ByVal nErrNum As Integer) As String
        Try
            ' Number 5 becomes the key ERR005, because the format pads the number to three digits.
            Return m_cLocRM.GetString("ERR" & nErrNum.ToString("000"), m_CI)
        Catch
            Return String.Empty
        End Try
    End Function
    Friend Function GetErrMsg(ByVal sErr As String) As String
        ' A hyphenated code loses its fourth character, so ERR-005 becomes ERR005. Such a string
        ' needs at least seven characters, because Substring runs outside the Try.
        If sErr.IndexOf("-"c) <> -1 Then
            sErr = sErr.Substring(0, 3) + sErr.Substring(4, 3)
        End If

        Try
            Return m_cLocRM.GetString(sErr, m_CI)
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

End Class
