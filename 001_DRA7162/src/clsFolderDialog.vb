''' <summary>
''' Shows a folder-browser dialog rooted at the desktop and starting at sP, and returns the chosen
''' folder, or an empty string on cancel.
''' </summary>
Public Class clsFolderDialog

	Public Function [Open](ByVal sP As String, ByVal sTitle As String, ByVal blnShowNewFolderButton As Boolean) As String

		' FolderBrowserDialog
		Dim cFolderDialog As New System.Windows.Forms.FolderBrowserDialog
		cFolderDialog.Description = sTitle
		cFolderDialog.RootFolder = Environment.SpecialFolder.Desktop
		cFolderDialog.SelectedPath = sP
           cFolderDialog.ShowNewFolderButton = blnShowNewFolderButton
		If cFolderDialog.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
			Return cFolderDialog.SelectedPath
		Else
			Return String.Empty
		End If

	End Function

End Class
