Option Explicit On 
Option Strict On

Imports System.IO

''' <summary>
''' Folder picker that reads the tree lazily, one level per expansion, from the device root "\".
''' </summary>
Public Class frmBrowseForFolder

	Private blnTreeInitialized As Boolean = False
	Private sSelectedPath As String

	Public Sub New()
		InitializeComponent()
	End Sub

	''' <summary>
	''' Returns the folder confirmed with OK once the tree has lost its selection, as it does when
	''' the dialog closes, and Nothing with neither. Setting walks the path segment by segment,
	''' case-insensitively, and selects the deepest folder matched.
	''' </summary>
	Public Property SelectedPath() As String
		Get
			If (trvFolders.SelectedNode Is Nothing) Then Return sSelectedPath
			Dim oInfo As DirectoryInfo = CType(trvFolders.SelectedNode.Tag, DirectoryInfo)
			Return oInfo.FullName
		End Get
		Set(ByVal Value As String)
			If (Not blnTreeInitialized) Then
				InitializeTree()
			End If

			Dim nPos As Integer, nNext As Integer
			Dim tnNode As TreeNode, tnChild As TreeNode
			Dim strName As String, blnFound As Boolean

			nPos = 0
			tnNode = trvFolders.Nodes(0)
			' The first character is skipped as the leading "\" (or "/"); a trailing one ends the
			' loop without an empty segment. Example: "\Storage Card\GPS" finds "Storage Card",
			' then "GPS".
			While nPos < (Value.Length - 1)
				nNext = Value.IndexOfAny(New Char() {"\"c, "/"c}, nPos + 1)
				If (nNext < 0) Then
					nNext = Value.Length
				End If

				' Expanding loads the children through BeforeExpand before they are searched.
				tnNode.Expand()
				strName = Value.Substring(nPos + 1, nNext - nPos - 1)
				blnFound = False
				For Each tnChild In tnNode.Nodes
					If (String.Compare(tnChild.Text, strName, True) = 0) Then
						blnFound = True
						tnNode = tnChild
						Exit For
					End If
				Next
				If (Not blnFound) Then Exit While

				nPos = nNext
			End While

			trvFolders.SelectedNode = tnNode
		End Set
	End Property

	Private Sub mnuCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuCancel.Click
		Me.DialogResult = DialogResult.Cancel
		Me.Close()
	End Sub

	Private Sub mnuOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuOK.Click
		sSelectedPath = SelectedPath
		Me.DialogResult = DialogResult.OK
		Me.Close()
	End Sub

	Private Sub trvFolders_BeforeExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles trvFolders.BeforeExpand

		' A lone "." child marks a folder not yet read.
		If (e.Node.Nodes.Count <> 1) OrElse (e.Node.Nodes(0).Text <> ".") Then Exit Sub

		Dim idParent As DirectoryInfo, idsChildren() As DirectoryInfo
		Dim iChild As Integer, tnNew As TreeNode

		idParent = CType(e.Node.Tag, DirectoryInfo)
		idsChildren = idParent.GetDirectories()

		' With no subfolders the expand mark is removed and the expansion cancelled.
		If (idsChildren.Length = 0) Then
			e.Node.Nodes.Clear()
			e.Cancel = True
			Exit Sub
		End If

		' The placeholder becomes the first real child.
		e.Node.Nodes(0).Text = idsChildren(0).Name
		e.Node.Nodes(0).Tag = idsChildren(0)
		e.Node.Nodes(0).Nodes.Add(".")
		For iChild = 1 To idsChildren.Length - 1
			tnNew = e.Node.Nodes.Add(idsChildren(iChild).Name)
			tnNew.Tag = idsChildren(iChild)
			tnNew.Nodes.Add(".")
		Next
	End Sub

	Private Sub InitializeTree()
		Dim idRoot As DirectoryInfo, tnNew As TreeNode

		trvFolders.PathSeparator = "\"
		trvFolders.Nodes.Clear()
		idRoot = New DirectoryInfo("\")

		tnNew = trvFolders.Nodes.Add(idRoot.Name)
		tnNew.Tag = idRoot
		tnNew.Nodes.Add(".")

		blnTreeInitialized = True
	End Sub

	Private Sub frmBrowseForFolder_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
		' Setting SelectedPath before Load may already have built the tree and selected a node.
		If (Not blnTreeInitialized) Then
			InitializeTree()
		End If
	End Sub
End Class
