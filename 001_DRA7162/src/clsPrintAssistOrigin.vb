''' <summary>
''' Base for print helpers: holds the page Graphics and two clip rectangles that subclasses fill for
''' each page. Dispose only sets the flag, and only subclasses or this assembly can construct it.
''' </summary>
Public Class clsPrintAssistOrigin
    Implements IDisposable
    Protected m_blnDisposed As Boolean = False

    Protected m_prGraphics As System.Drawing.Graphics
    Protected m_rectVisibleClipBlank10mm As Rectangle
    Protected m_rectVisibleClip As Rectangle

#Region "コンストラクタ、デストラクタ"
    Public Sub Dispose() Implements IDisposable.Dispose
        'デストラクタで明示的に開放を宣言(nothingで十分かもしれないが)  
        If Not (m_blnDisposed) Then
            'フラグを立て２度呼ばれるのを防ぐ
            m_blnDisposed = True
            GC.SuppressFinalize(Me)
        End If
    End Sub

    Protected Friend Sub New()

    End Sub
#End Region

End Class
