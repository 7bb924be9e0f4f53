Imports System.IO

''' <summary>
''' Secure Send trees and list: a node's Tag is its full path; a folder node holds one "Empty" child so it
''' shows its expand sign until tv_BeforeExpand fills it. A list item's Text is the path that is sent
''' (folder\file) and its Tag the local file.
''' </summary>
Public Module SSModule

    Public Enum SpecialNodeFolders
        Desktop = Environment.SpecialFolder.Desktop
        Favorites = Environment.SpecialFolder.Favorites
        MyDocuments = Environment.SpecialFolder.MyDocuments
    End Enum

    ''' <summary>Blank images for the node kinds; the art is not part of the tool.</summary>
    Public Sub AddSpecialAndStandardFolderImages(ByVal Images As ImageList)
        For Each key As String In {"Desktop", "MyDocuments", "Folder", "File"}
            If Not Images.Images.ContainsKey(key) Then Images.Images.Add(key, New Bitmap(Images.ImageSize.Width, Images.ImageSize.Height))
        Next
    End Sub

    Public Sub AddSpecialFolderRootNode(ByVal Tree As TreeView, ByVal Folder As SpecialNodeFolders, ByVal Images As ImageList)
        Dim node As TreeNode = AddFolderNode(Tree.Nodes, Environment.GetFolderPath(CType(Folder, Environment.SpecialFolder)))
        node.Text = If(Folder = SpecialNodeFolders.MyDocuments, "My Documents", Folder.ToString())
        node.ImageKey = Folder.ToString()
        node.SelectedImageKey = node.ImageKey
    End Sub

    ''' <summary>Adds the folder as a root node when it exists.</summary>
    Public Sub AddRegularFolderRootNode(ByVal Tree As TreeView, ByVal FolderPath As String, ByVal Images As ImageList)
        If Directory.Exists(FolderPath) Then AddFolderNode(Tree.Nodes, FolderPath)
    End Sub

    Public Sub AddDriveRootNodes(ByVal Tree As TreeView, ByVal Images As ImageList)
        For Each drive As DriveInfo In DriveInfo.GetDrives()
            Dim node As TreeNode = AddFolderNode(Tree.Nodes, drive.Name)
            node.Text = drive.Name
            node.ImageKey = drive.Name
            node.SelectedImageKey = drive.Name
        Next
    End Sub

    ''' <summary>Adds the subfolders, then the files, of FolderPath under the node.</summary>
    Public Sub AddChildNodes(ByVal Node As TreeNode, ByVal FolderPath As String, ByVal Images As ImageList)
        Try
            For Each subFolder As String In Directory.GetDirectories(FolderPath)
                AddFolderNode(Node.Nodes, subFolder)
            Next
            For Each f As String In Directory.GetFiles(FolderPath)
                Dim fileNode As TreeNode = Node.Nodes.Add(f, Path.GetFileName(f), "File", "File")
                fileNode.Tag = f
            Next
        Catch ex As Exception
        End Try
    End Sub

    Private Function AddFolderNode(ByVal Nodes As TreeNodeCollection, ByVal FolderPath As String) As TreeNode
        Dim name As String = Path.GetFileName(FolderPath.TrimEnd("\"c, "/"c))
        Dim node As TreeNode = Nodes.Add(FolderPath, If(name = "", FolderPath, name), "Folder", "Folder")
        node.Tag = FolderPath
        node.Nodes.Add("Empty")
        Return node
    End Function

    ''' <summary>Adds the node's file, or the files directly in its folder, to the Secure Send list once each.</summary>
    Public Sub AddTreeNodeToSecureSend(ByVal Node As TreeNode, ByVal List As ListView, ByVal Images As ImageList)
        If Node Is Nothing OrElse Node.Tag Is Nothing Then Exit Sub
        Dim files As String() = If(Directory.Exists(Node.Tag.ToString), Directory.GetFiles(Node.Tag.ToString), {Node.Tag.ToString})
        For Each f As String In files
            If List.Items.Cast(Of ListViewItem).Any(Function(i) i.Tag.ToString = f) Then Continue For
            Dim info As New FileInfo(f)
            Dim item As ListViewItem = List.Items.Add(info.Directory.Name & "\" & info.Name, "File")
            item.Tag = f
            item.SubItems.Add(Format(info.Length / 1024, "#,##0.0") & " KB")
            item.SubItems.Add(info.LastWriteTime.ToString())
            item.SubItems.Add(info.Extension)
            item.SubItems.Add(info.DirectoryName)
        Next
    End Sub

End Module
