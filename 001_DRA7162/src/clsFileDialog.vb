''' <summary>
''' Wraps the Windows Forms save and open file dialogs. Each method builds a new dialog, sets the
''' start folder, suggested file name, filter and title, shows it modally and returns the chosen
''' path, or an empty result when the user cancels. No state is kept between calls. Extensions are
''' passed with their leading dot and get a "*" in front to make patterns. The array overloads build
''' a filter whose first entry matches all the given extensions and whose later entries each match
''' one extension.
''' </summary>
Public Class clsFileDialog
	Implements IDisposable

       Protected m_blnDisposed As Boolean = False

       ' IDisposable
       Public Sub Dispose() Implements IDisposable.Dispose
           If m_blnDisposed = False Then
               m_blnDisposed = True
               System.GC.SuppressFinalize(Me)
           End If
       End Sub

       ''' <summary>
       ''' Suggests sF in folder sP, and the filter is one description/pattern pair, e.g. ".csv"
       ''' gives "*.csv|;*.csv". OverwritePrompt makes the dialog ask before an existing file is
       ''' taken, and RestoreDirectory puts the process's current directory back after the dialog
       ''' closes.
       ''' </summary>
       Public Function [Save](ByVal sP As String, ByVal sF As String, ByVal sExtn As String, ByVal sTitle As String) As String

           ' SaveFileDialog
           Dim cFileDialog As New System.Windows.Forms.SaveFileDialog
           cFileDialog.FileName = sF
           cFileDialog.InitialDirectory = sP
           cFileDialog.Filter = "*" & sExtn & "|" & ";*" & sExtn
           cFileDialog.FilterIndex = 2
           cFileDialog.Title = sTitle
           cFileDialog.RestoreDirectory = True
           cFileDialog.OverwritePrompt = True
           cFileDialog.CheckPathExists = True

           If cFileDialog.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
               Return cFileDialog.FileName
           Else
               Return String.Empty
           End If

       End Function

       ''' <summary>
       ''' Works like the four-argument Save, but the caller can turn the overwrite question off,
       ''' and DefaultExt is also set.
       ''' </summary>
       Public Function [Save](ByVal sP As String, ByVal sF As String, ByVal sExtn As String, ByVal sTitle As String, ByVal blnOverwritePrompt As Boolean) As String

           ' SaveFileDialog
           Dim cFileDialog As New System.Windows.Forms.SaveFileDialog
           cFileDialog.FileName = sF
           cFileDialog.InitialDirectory = sP
           cFileDialog.Filter = "*" & sExtn & "|" & ";*" & sExtn
           cFileDialog.FilterIndex = 2
           ' Mono takes the added extension only from here (Windows from the filter); FileNameSet cuts at the last ".".
           cFileDialog.DefaultExt = sExtn
           cFileDialog.Title = sTitle
           cFileDialog.RestoreDirectory = True
           cFileDialog.OverwritePrompt = blnOverwritePrompt
           cFileDialog.CheckPathExists = True

           If cFileDialog.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
               Return cFileDialog.FileName
           Else
               Return String.Empty
           End If

       End Function

       Public Function [Open](ByVal sP As String, ByVal sF As String, ByVal sExtn As String, ByVal sTitle As String) As String

           ' OpenFileDialog
           Dim cFileDialog As New System.Windows.Forms.OpenFileDialog
           cFileDialog.FileName = sF
           cFileDialog.InitialDirectory = sP
           cFileDialog.Filter = "*" & sExtn & "|" & ";*" & sExtn
           cFileDialog.FilterIndex = 1
           cFileDialog.Title = sTitle
           cFileDialog.RestoreDirectory = True
           ' The dialog refuses names of files that do not exist, so the path returned named an
           ' existing file at the moment it was chosen.
           cFileDialog.CheckFileExists = True
           cFileDialog.CheckPathExists = True
           If cFileDialog.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
               Return cFileDialog.FileName
           Else
               Return String.Empty
           End If

       End Function

       ''' <summary>
       ''' Returns every selected path. On cancel it returns New String(0) {}, which is an array of
       ''' length 1 whose only element is Nothing, not an empty array, so callers have to test the
       ''' element rather than the length.
       ''' </summary>
       Public Function [OpenMulti](ByVal sP As String, ByVal sF As String, ByVal sExtn As String, ByVal sTitle As String) As String()

           ' OpenFileDialog
           Dim cFileDialog As New System.Windows.Forms.OpenFileDialog
           cFileDialog.FileName = sF
           cFileDialog.InitialDirectory = sP
           cFileDialog.Filter = "*" & sExtn & "|" & ";*" & sExtn
           cFileDialog.FilterIndex = 1
           cFileDialog.Title = sTitle
           cFileDialog.RestoreDirectory = True
           cFileDialog.CheckFileExists = True
           cFileDialog.CheckPathExists = True
           cFileDialog.Multiselect = True
           If cFileDialog.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
               Return cFileDialog.FileNames
           Else
               Return New String(0) {}
           End If

       End Function

       ''' <summary>
       ''' sExtn must hold at least one entry, because sExtn(0) is read without a check. For
       ''' example, {".dat", ".csv"} gives the filter
       ''' *.dat;*.csv|*.dat;*.csv|*.dat|*.dat|*.csv|*.csv: one entry covering both, then one entry
       ''' per extension.
       ''' </summary>
       Public Function [Open](ByVal sP As String, ByVal sF As String, ByVal sExtn() As String, ByVal sTitle As String) As String

           ' OpenFileDialog
           Dim cFileDialog As New System.Windows.Forms.OpenFileDialog
           cFileDialog.FileName = sF
           cFileDialog.InitialDirectory = sP

           cFileDialog.Filter = String.Empty
           Dim i As Integer
           Dim nLen As Integer
           Dim sF1 As String = "*" & sExtn(0)
           If sExtn.Length > 1 Then
               nLen = sExtn.Length - 1
               For i = 1 To nLen
                   sF1 += ";*" & sExtn(i)
               Next
           End If
           ' The combined entry comes first, so FilterIndex 1 selects it.
           cFileDialog.Filter = sF1 & "|" & sF1
           sF1 = "*" & sExtn(0) & "|" & "*" & sExtn(0)
           If sExtn.Length > 1 Then
               nLen = sExtn.Length - 1
               For i = 1 To nLen
                   sF1 += "|" & "*" & sExtn(i) & "|" & "*" & sExtn(i)
               Next
           End If
           cFileDialog.Filter += "|" & sF1
           cFileDialog.FilterIndex = 1
           cFileDialog.Title = sTitle
           cFileDialog.RestoreDirectory = True
           cFileDialog.CheckFileExists = True
           cFileDialog.CheckPathExists = True
           If cFileDialog.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
               Return cFileDialog.FileName
           Else
               Return String.Empty
           End If

       End Function

       ''' <summary>
       ''' Preselects the entry for sStartExtn. FilterIndex is 1-based and entry 1 is the combined
       ''' one, so extension i sits at i + 2, e.g. ".csv" at position 1 of {".dat", ".csv"} gives 3.
       ''' The match is exact and case-sensitive. With no match the combined entry stays selected,
       ''' and with duplicates the last match wins.
       ''' </summary>
       Public Function [Open](ByVal sP As String, ByVal sF As String, ByVal sExtn() As String, ByVal sStartExtn As String, ByVal sTitle As String) As String

           ' OpenFileDialog
           Dim cFileDialog As New System.Windows.Forms.OpenFileDialog
           cFileDialog.FileName = sF
           cFileDialog.InitialDirectory = sP

           cFileDialog.Filter = String.Empty
           Dim i As Integer
           Dim nLen As Integer
           Dim sF1 As String = "*" & sExtn(0)
           If sExtn.Length > 1 Then
               nLen = sExtn.Length - 1
               For i = 1 To nLen
                   sF1 += ";*" & sExtn(i)
               Next
           End If
           cFileDialog.Filter = sF1 & "|" & sF1
           sF1 = "*" & sExtn(0) & "|" & "*" & sExtn(0)
           If sExtn.Length > 1 Then
               nLen = sExtn.Length - 1
               For i = 1 To nLen
                   sF1 += "|" & "*" & sExtn(i) & "|" & "*" & sExtn(i)
               Next
           End If
           cFileDialog.Filter += "|" & sF1
           cFileDialog.FilterIndex = 1
           For i = 0 To sExtn.Length - 1
               If sStartExtn = sExtn(i) Then
                   cFileDialog.FilterIndex = i + 2
               End If
           Next
           cFileDialog.Title = sTitle
           cFileDialog.RestoreDirectory = True
           cFileDialog.CheckFileExists = True
           cFileDialog.CheckPathExists = True
           If cFileDialog.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
               Return cFileDialog.FileName
           Else
               Return String.Empty
           End If

       End Function

   End Class
