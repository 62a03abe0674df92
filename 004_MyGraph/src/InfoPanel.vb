''' <summary>
''' Holds text labels made of a key, text, font and colour, and keeps them in string-keyed sorted
''' collections. clsLabel can copy and compare its four fields, and can write them to a
''' comma-separated string and read them back. clsLabelWithPos adds placement values that those
''' inherited methods ignore. Each collection wraps a SortedList, so index order is key order and
''' positions shift on every add or remove. Lookups by a bad index or a missing key return Nothing,
''' but Add throws on a duplicate key.
''' </summary>
Public Class clsLabel
    Implements IDisposable
    Protected m_blnDisposed As Boolean = False
    Protected m_sKey As String
    Protected m_sText As String
    Protected m_cFont As Font
    Protected m_tColor As Color

    ''' <summary>
    ''' Only marks the object as disposed and suppresses finalization. Nothing is released, not even
    ''' the font, so a second call does no harm.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If m_blnDisposed = False Then
            m_blnDisposed = True
            System.GC.SuppressFinalize(Me)
        End If
    End Sub

    ''' <summary>
    ''' The key stays Nothing, and a new Arial 10 regular font with black text is created. Subclass
    ''' constructors that make no explicit MyBase.New call run this one first.
    ''' </summary>
    Public Sub New()
        m_sText = String.Empty
        m_cFont = New Font("Arial", 10, FontStyle.Regular)
        m_tColor = Color.Black
    End Sub
    ''' <summary>
    ''' The Font is stored by reference, so the label shares the caller's object, and disposing it
    ''' elsewhere leaves this label holding a disposed font.
    ''' </summary>
    Public Sub New(ByVal sText As String, ByVal cFont As Font, ByVal tColor As Color)
        m_sText = sText
        m_cFont = cFont
        m_tColor = tColor
    End Sub
    ''' <summary>
    ''' Only the name and style of cFont are read. A new Font of sngFontSize is built, so cFont
    ''' itself is not kept.
    ''' </summary>
    Public Sub New(ByVal sText As String, ByVal cFont As Font, ByVal sngFontSize As Single, ByVal tColor As Color)
        m_sText = sText
        m_cFont = New Font(cFont.Name, sngFontSize, cFont.Style)
        m_tColor = tColor
    End Sub
    Public Sub New(ByVal sKey As String, ByVal sText As String, ByVal cFont As Font, ByVal tColor As Color)
        m_sKey = sKey
        m_sText = sText
        m_cFont = cFont
        m_tColor = tColor
    End Sub
    Public Sub New(ByVal sKey As String, ByVal sText As String, ByVal cFont As Font, ByVal sngFontSize As Single, ByVal tColor As Color)
        m_sKey = sKey
        m_sText = sText
        m_cFont = New Font(cFont.Name, sngFontSize, cFont.Style)
        m_tColor = tColor
    End Sub
    ''' <summary>
    ''' As the size overload, except that nFontStyle replaces the style, so only the font name
    ''' carries over. The key stays Nothing.
    ''' </summary>
    Public Sub New(ByVal sText As String, ByVal cFont As Font, ByVal sngFontSize As Single, ByVal nFontStyle As FontStyle, ByVal tColor As Color)
        m_sText = sText
        m_cFont = New Drawing.Font(cFont.Name, sngFontSize, nFontStyle)
        m_tColor = tColor
    End Sub

    Public Property sKey() As String
        Get
            Return m_sKey
        End Get
        Set(ByVal Value As String)
            m_sKey = Value
        End Set
    End Property
    Public Property sText() As String
        Get
            Return m_sText
        End Get
        Set(ByVal Value As String)
            m_sText = Value
        End Set
    End Property
    Public Property cFont() As Font
        Get
            Return m_cFont
        End Get
        Set(ByVal Value As Font)
            m_cFont = Value
        End Set
    End Property
    Public Property tColor() As Color
        Get
            Return m_tColor
        End Get
        Set(ByVal Value As Color)
            m_tColor = Value
        End Set
    End Property

    ''' <summary>
    ''' The Font is shared rather than cloned, while the Color structure is copied by value. Cond
    ''' must not be Nothing.
    ''' </summary>
    Public Sub CopyProperties(ByVal Cond As clsLabel)
        With Cond
            m_sKey = .sKey
            m_sText = .sText
            m_cFont = .cFont
            m_tColor = .tColor
        End With
    End Sub

    ''' <summary>
    ''' Fonts match by name, size and style, not by object identity, and colours match by ARGB
    ''' value. Two labels built with separate but matching Font objects therefore compare equal.
    ''' Cond and both fonts must not be Nothing, or a NullReferenceException escapes.
    ''' </summary>
    Public Function EqualProperties(ByVal Cond As clsLabel) As Boolean
        With Cond
            ' This reads as (m_sKey = .sKey) = False, so each branch fires on a mismatch. Under
            ' Visual Basic string comparison, a Nothing key equals an empty one.
            If m_sKey = .sKey = False Then
                Return False
            ElseIf m_sText = .sText = False Then
                Return False
            ElseIf m_cFont.Name = .cFont.Name = False Then
                Return False
            ElseIf m_cFont.Size = .cFont.Size = False Then
                Return False
            ElseIf m_cFont.Style = .cFont.Style = False Then
                Return False
            ElseIf m_tColor.ToArgb = .tColor.ToArgb = False Then
                Return False
            Else
                Return True
            End If
        End With
    End Function

    'Gets a string version of the properties of this Object
    Public Function GetStringFromProperties() As String
        ' Builds key,text,font name,size,style,ARGB. For example, key a, text Hi, Arial 10 bold
        ' and red give a,Hi,Arial,10,1,-65536. The size is written in the invariant culture so
        ' SetPropertiesFromString reads it back whatever the decimal separator.
        Dim s As String = String.Empty
        Try

            s &= sKey & ","

            s &= sText & ","

            s &= m_cFont.Name.ToString & ","
            s &= m_cFont.Size.ToString(System.Globalization.CultureInfo.InvariantCulture) & ","
            s &= CInt(m_cFont.Style).ToString & ","

            s &= m_tColor.ToArgb.ToString

            Return s
        Catch
            ' Any exception, such as a font left Nothing, yields an empty string instead of a
            ' partial one.
            Return String.Empty
        End Try
    End Function

    'Gets the properties of this Object from a string
    Public Function SetPropertiesFromString(ByVal s As String) As Boolean
        ' Expects the six fields written by GetStringFromProperties. A comma inside the key or
        ' text shifts every later field, so the round trip only holds for comma-free key and text.
        Try
            Dim trim() As Char = {","c}
            Dim v() As String = s.Split(trim)

            Me.m_sKey = v(0)
            Me.m_sText = v(1)
            Me.m_cFont = New Font(v(2), Single.Parse(v(3), System.Globalization.CultureInfo.InvariantCulture), CType(CInt(v(4)), FontStyle))
            Me.m_tColor = Color.FromArgb(Integer.Parse(v(5)))


            Return True
        Catch
            ' Fewer than six fields or an unparsable value returns False. Fields assigned before
            ' the failing step stay changed: a bad size, for example, leaves the new key and text
            ' in place.
            Return False
        End Try
    End Function

End Class

Public Class clsLabelCollection
    Implements IDisposable
    Protected m_blnDisposed As Boolean = False
    ''' <summary>
    ''' With the default comparer, entries stay ordered by key, so a given index can point to a
    ''' different label after any Add or Remove.
    ''' </summary>
    Dim m_sList As New SortedList

    Public Sub New()
    End Sub


    ''' <summary>
    ''' Clear, Count, Add, Remove and GetValueList dereference the list, so after Dispose they throw
    ''' NullReferenceException.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If m_blnDisposed = False Then
            m_sList = Nothing

            m_blnDisposed = True
            System.GC.SuppressFinalize(Me)
        End If
    End Sub

    'Clear the sorted List
    Public Sub Clear()
        m_sList.Clear()
    End Sub

    'Count of the sorted List
    Public Overloads Function Count() As Integer
        Return m_sList.Count
    End Function

    'Add a Object to the List
    Public Overloads Sub Add(ByVal sKey As String, ByVal aFile As clsLabel)
        ' Throws on a duplicate or Nothing key instead of replacing the entry. The label's own
        ' sKey is not consulted, so the two keys can differ.
        m_sList.Add(sKey, aFile)
    End Sub

    Public Overloads Sub Remove(ByVal Index As Integer)
        ' An index outside 0 to Count - 1 is ignored silently. After a removal, later entries move
        ' down one position.
        If Index <= m_sList.Count - 1 = True AndAlso Index >= 0 = True Then
            m_sList.RemoveAt(Index)
        End If
    End Sub
    Default Public Overloads ReadOnly Property Item(ByVal Index As Integer) As clsLabel
        Get
            Try
                ' An out-of-range index makes GetByIndex throw, and the exception becomes Nothing.
                Return CType(m_sList.GetByIndex(Index), clsLabel)
            Catch
                Return Nothing
            End Try
        End Get
    End Property

    'Return one Object from the list
    Default Public Overloads ReadOnly Property Item(ByVal sKey As String) As clsLabel
        Get
            Try
                ' A missing key yields Nothing from SortedList. A Nothing key throws, and that
                ' also becomes Nothing.
                Return CType(m_sList(sKey), clsLabel)
            Catch
                Return Nothing
            End Try
        End Get
    End Property

    'Return the list
    Public Function GetValueList() As System.Collections.IList
        Return m_sList.GetValueList
    End Function
End Class

''' <summary>
''' Placement fields are only stored here. The inherited copy, compare and string methods handle
''' just the four label fields, so placement is neither copied, compared nor serialized.
''' </summary>
Public Class clsLabelWithPos
    Inherits clsLabel
    Private m_sngPosPerX As Single
    Private m_sngPosPerY As Single
    Private m_sngPixelMoveX As Single
    Private m_sngPixelMoveY As Single
    Private m_nPosNum As Integer
    Private m_nDegree As Integer
    Private m_blnDirectionVertical As Boolean = False

    ''' <summary>
    ''' The parameterless clsLabel constructor runs first and builds its default Arial font, which
    ''' these assignments then replace. All placement values stay zero and the direction stays
    ''' False.
    ''' </summary>
    Public Sub New(ByVal sKey As String, ByVal sText As String, ByVal cFont As Font, ByVal tColor As Color)
        m_sKey = sKey
        m_sText = sText
        m_cFont = cFont
        m_tColor = tColor
    End Sub

    Public Sub New(ByVal sKey As String, ByVal sText As String, ByVal cFont As Font, ByVal tColor As Color, _
                   ByVal sngX As Single, ByVal sngY As Single, ByVal sngPixelMoveX As Single, ByVal sngPixelMoveY As Single, ByVal nPosNum As Integer, ByVal nDegree As Integer)
        m_sKey = sKey
        m_sText = sText
        m_cFont = cFont
        m_tColor = tColor
        m_sngPosPerX = sngX
        m_sngPosPerY = sngY
        m_sngPixelMoveX = sngPixelMoveX
        m_sngPixelMoveY = sngPixelMoveY
        m_nPosNum = nPosNum
        m_nDegree = nDegree
    End Sub

    Public Sub New(ByVal sKey As String, ByVal sText As String, ByVal cFont As Font, ByVal tColor As Color, _
                   ByVal sngX As Single, ByVal sngY As Single, ByVal sngPixelMoveX As Single, ByVal sngPixelMoveY As Single, _
                   ByVal nPosNum As Integer, ByVal nDegree As Integer, ByVal blnDirectionVertical As Boolean)
        m_sKey = sKey
        m_sText = sText
        m_cFont = cFont
        m_tColor = tColor
        m_sngPosPerX = sngX
        m_sngPosPerY = sngY
        m_sngPixelMoveX = sngPixelMoveX
        m_sngPixelMoveY = sngPixelMoveY
        m_nPosNum = nPosNum
        m_nDegree = nDegree
        m_blnDirectionVertical = blnDirectionVertical
    End Sub

    Public Sub New(ByVal sKey As String, ByVal sText As String, ByVal cFont As Font, ByVal sngFontSize As Single, ByVal tColor As Color)
        m_sKey = sKey
        m_sText = sText
        m_cFont = New Drawing.Font(cFont.Name, sngFontSize, cFont.Style)
        m_tColor = tColor
    End Sub

    Public Property sngPosPerX() As Single
        Get
            Return m_sngPosPerX
        End Get
        Set(ByVal Value As Single)
            m_sngPosPerX = Value
        End Set
    End Property

    Public Property sngPosPerY() As Single
        Get
            Return m_sngPosPerY
        End Get
        Set(ByVal Value As Single)
            m_sngPosPerY = Value
        End Set
    End Property

    Public Property sngPixelMoveX() As Single
        Get
            Return m_sngPixelMoveX
        End Get
        Set(ByVal Value As Single)
            m_sngPixelMoveX = Value
        End Set
    End Property

    Public Property sngPixelMoveY() As Single
        Get
            Return m_sngPixelMoveY
        End Get
        Set(ByVal Value As Single)
            m_sngPixelMoveY = Value
        End Set
    End Property

    Public Property nPosNum() As Integer
        Get
            Return m_nPosNum
        End Get
        Set(ByVal Value As Integer)
            m_nPosNum = Value
        End Set
    End Property

    Public Property nDegree() As Integer
        Get
            Return m_nDegree
        End Get
        Set(ByVal Value As Integer)
            m_nDegree = Value
        End Set
    End Property

    Public Property blnDirectionVertical() As Boolean
        Get
            Return m_blnDirectionVertical
        End Get
        Set(ByVal Value As Boolean)
            m_blnDirectionVertical = Value
        End Set
    End Property
End Class

''' <summary>
''' The same sorted, string-keyed store as clsLabelCollection, holding clsLabelWithPos objects, with
''' identical behaviour for duplicates, bad indexes, missing keys and use after Dispose.
''' </summary>
Public Class clsLabelWithPosCollection
    Implements IDisposable
    Protected m_blnDisposed As Boolean = False
    Dim m_sList As New SortedList

    Public Sub New()
    End Sub


    Public Sub Dispose() Implements IDisposable.Dispose
        If m_blnDisposed = False Then
            m_sList = Nothing

            m_blnDisposed = True
            System.GC.SuppressFinalize(Me)
        End If
    End Sub

    'Clear the sorted List
    Public Sub Clear()
        m_sList.Clear()
    End Sub

    'Count of the sorted List
    Public Overloads Function Count() As Integer
        Return m_sList.Count
    End Function

    'Add a Object to the List
    Public Overloads Sub Add(ByVal sKey As String, ByVal aFile As clsLabelWithPos)
        m_sList.Add(sKey, aFile)
    End Sub

    Public Overloads Sub Remove(ByVal Index As Integer)
        If Index <= m_sList.Count - 1 = True AndAlso Index >= 0 = True Then
            m_sList.RemoveAt(Index)
        End If
    End Sub
    Default Public Overloads ReadOnly Property Item(ByVal Index As Integer) As clsLabelWithPos
        Get
            Try
                Return CType(m_sList.GetByIndex(Index), clsLabelWithPos)
            Catch
                Return Nothing
            End Try
        End Get
    End Property

    'Return one Object from the list
    Default Public Overloads ReadOnly Property Item(ByVal sKey As String) As clsLabelWithPos
        Get
            Try
                Return CType(m_sList(sKey), clsLabelWithPos)
            Catch
                Return Nothing
            End Try
        End Get
    End Property

    'Return the list
    Public Function GetValueList() As System.Collections.IList
        Return m_sList.GetValueList
    End Function
End Class
