' Edits the remote settings kept in bzremote.cfg beside the executable, a text file holding user
' ID, directory, file-selection choice and port, one per line in that order. ShowBox fills the
' controls from the file, or picks defaults when the file is absent, and then shows the form.
' btnSave writes the controls back in the same line order and restarts the application.
Option Strict Off
Option Explicit On
Imports System.IO
Friend Class frmSetupRemote
	Inherits System.Windows.Forms.Form
	
	Private Sub btnSave_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnSave.Click
		
		If user.Text = "" Then
			MyMessageBox.ShowBox("You must put in the User ID")
			Exit Sub
		End If
		
		
		' Forward slashes become backslashes, so a/b is saved as a\b.
		directory.Text = Replace(directory.Text, "/", "\")
		
		user.Text = RemoveLeadingZeros(user.Text)
		
		Dim filename As String = My.Application.Info.DirectoryPath & "\bzremote.cfg"
		
		
		' CreateText replaces any existing file, and this line order must match the reads in
		' ShowBox.
		Using tw As StreamWriter = File.CreateText(filename)
            tw.WriteLine(user.Text)
            tw.WriteLine(directory.Text)
            tw.WriteLine(ListFilesToSend.SelectedItem.ToString())
            tw.WriteLine(ListPort.SelectedItem.ToString())
        End Using
		
		
		MakeFolder(directory.Text)
		
		Application.Restart()
		
	End Sub
	
	Private Sub btnCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnCancel.Click
		Me.Close()
	End Sub
	
	
	Public Sub ShowBox()
		Dim temp As String
		
		
		If File.Exists(My.Application.Info.DirectoryPath & "\bzremote.cfg") = True Then
			Dim filename As String = My.Application.Info.DirectoryPath & "\bzremote.cfg"
			Using tr As StreamReader = File.OpenText(filename)
                user.Text = tr.ReadLine()
                directory.Text = tr.ReadLine()
                
				temp = tr.ReadLine()
				' Only the exact text QBWs only selects the second entry, and any other value,
				' including a missing line, selects the first.
				If temp = "QBWs only" Then
					ListFilesToSend.SetSelected(1, True)
				Else
					ListFilesToSend.SetSelected(0, True)
				End If
				temp = tr.ReadLine()
				' A port not in the list, including a missing line, selects the first port.
				If temp = "9000" Then ListPort.SetSelected(0, True)
				If temp = "9001" Then ListPort.SetSelected(1, True)
				If temp = "9006" Then ListPort.SetSelected(2, True)
				If ListPort.SelectedIndex < 0 Then ListPort.SetSelected(0, True)
            End Using
        Else
			' With no config file, the defaults are the first port and the second file-selection
			' entry.
			ListPort.SetSelected(0, True)
			ListFilesToSend.SetSelected(1, True)
		End If
		
		Me.Show()
		
	End Sub
	
	Private Sub btnBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowse.Click
		Dim temp As String = Browse()
		' An empty result from Browse leaves the current directory unchanged.
		If temp.Length > 0 Then
			directory.Text = temp
		End If
	End Sub
End Class
