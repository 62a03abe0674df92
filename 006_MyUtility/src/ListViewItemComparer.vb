Imports System.Windows.Forms

''' <summary>
''' Sorts ListView rows by the text of one column. An nFlag of 1 keeps ascending order and -1
''' reverses it.
''' </summary>
Public Class ListViewItemComparer
    Implements IComparer

    Private m_nColumn As Integer
    Private m_nFlag As Integer

    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    ''' <param name="nColumn">ソートしたい列のカラム番号</param>
    ''' <param name="nFlag">降順・昇順どちらでソートするか 昇順１ 降順-1</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal nColumn As Integer, ByVal nFlag As Integer)
        m_nColumn = nColumn
        m_nFlag = nFlag
    End Sub

    ''' <param name="x">比較の対象となる、最初のオブジェクト</param>
    ''' <param name="y">比較の対象となる、２番目のオブジェクト</param>
    ''' <returns>0 等しい 0未満の値x&lt;y 0より大きな値x&gt;y</returns>
    ''' <remarks></remarks>
    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer _
    Implements IComparer.Compare

        'xとyを比較する。xがyよりも小さい時は負の数、大きい時は正の数、
        '同じ時は0を返す

        'ListViewItemとして比較する
        Dim lviX As ListViewItem = CType(x, ListViewItem)
        ' Both items must be ListViewItems with a subitem at m_nColumn, or the cast or index
        ' throws. The text is compared as strings, so "10" sorts before "9".
        Dim lviY As ListViewItem = CType(y, ListViewItem)

        'xとyのm_nColumn番目をStringとして比較して結果を整数で返す
        Return [String].Compare(lviX.SubItems(m_nColumn).Text _
        , lviY.SubItems(m_nColumn).Text) * m_nFlag

    End Function

End Class
