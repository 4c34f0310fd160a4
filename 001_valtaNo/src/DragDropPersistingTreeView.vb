Option Strict On
Option Explicit On 
Imports System.Windows.Forms
Imports System.Collections.Generic
Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization

Public Class DragDropPersistingTreeView

#Region " Base Memebers "
    Public Sub New()
        InitializeComponent()
        ' Without AllowDrop the control never receives DragEnter, DragOver or DragDrop.
        AllowDrop = True
    End Sub

    ' Can load the .xml file
    Public Sub LoadFromXml(ByVal path As String)
        ' A missing file is created empty and the tree keeps its current nodes. Loading that
        ' empty file later fails deserialization and is reported only through ErrorLog.
        If File.Exists(path) = False Then
            ' File.Create has a return value
            Dim fstrm As FileStream = File.Create(path)
            fstrm.Close()
            Exit Sub
        Else
            Dim fstream As FileStream = Nothing
            Dim xtr As XmlTextReader = Nothing
            Dim objXmlSerializer As XmlSerializer

            Try
                objXmlSerializer = New XmlSerializer(GetType(TreeViewData))

                ' instead of using backslash with VB, we can also use forward
                '   slash for paths in windows. e.g. oldInstance.xml < oldInstance\oldInstance.xml
                '   and it works
                fstream = New FileStream(path, FileMode.Open)
                xtr = New XmlTextReader(fstream)
                ' With no resolver the reader does not fetch external DTDs or entities named
                ' in the file.
                xtr.XmlResolver = Nothing
                Dim data As TreeViewData = CType(objXmlSerializer.Deserialize(xtr), TreeViewData)
                data.PopulateTree(Me)

            Catch iex As IOException
                MsgBox(iex.Message, MsgBoxStyle.Critical)
                ErrorLog.WriteDLLError = iex.ToString()
                Exit Sub
            Catch uaex As UnauthorizedAccessException
                MsgBox(uaex.Message, MsgBoxStyle.Critical)
                ErrorLog.WriteDLLError = uaex.ToString()
                Exit Sub
            Catch ex As Exception
                ErrorLog.WriteDLLError = ex.ToString()
                Exit Sub
            Finally
                ' xtr and fstream are still Nothing if opening failed, and the empty Catch
                ' absorbs that and any close error.
                Try
                    xtr.Close()
                    fstream.Close()
                Catch ex As Exception
                End Try
                fstream = Nothing
            End Try
        End If
    End Sub

    ' Can save to .xml file
    Public Sub SaveToXml(ByVal path As String)
        Dim fstream As MemoryStream = Nothing
        Dim objXmlSerializer As XmlSerializer
        Dim xtwr As XmlTextWriter = Nothing

        Try
            objXmlSerializer = New XmlSerializer(GetType(TreeViewData))
            ' The tree is written to memory first, so an error during serialization leaves an
            ' existing file as it was.
            fstream = New MemoryStream
            xtwr = New XmlTextWriter(fstream, Nothing)
            objXmlSerializer.Serialize(xtwr, New TreeViewData(Me))
            xtwr.Flush()
            File.WriteAllBytes(path, fstream.ToArray())

        Catch iex As IOException
            MsgBox(iex.Message, MsgBoxStyle.Critical)
            ErrorLog.WriteDLLError = iex.ToString()
            Exit Sub
        Catch uaex As UnauthorizedAccessException
            MsgBox(uaex.Message, MsgBoxStyle.Critical)
            ErrorLog.WriteDLLError = uaex.ToString()
            Exit Sub
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
            ErrorLog.WriteDLLError = ex.ToString()
            Exit Sub
        Finally
            Try
                xtwr.Close()
                fstream.Close()
            Catch ex As Exception
            End Try
            fstream = Nothing
        End Try
    End Sub

    Private DragDropEvent As Boolean = True
    ''' <summary>
    ''' When False, the four drag overrides do only the base work, so the tree neither starts
    ''' nor accepts a node drag.
    ''' </summary>
    <System.ComponentModel.Browsable(True)> Public Property RaiseDragDropEvent() As Boolean
        Get
            RaiseDragDropEvent = DragDropEvent
        End Get
        Set(ByVal value As Boolean)
            DragDropEvent = value
        End Set
    End Property

    Private bAllowNodeMove As Boolean = True
    <System.ComponentModel.Browsable(True)> Public Property AllowNodeMove() As Boolean
        Get
            Return bAllowNodeMove
        End Get
        Set(ByVal value As Boolean)
            bAllowNodeMove = value
        End Set
    End Property

    Private bHasChanges As Boolean = False
    <System.ComponentModel.Browsable(True)> Public Property HasChanges() As Boolean
        Get
            Return bHasChanges
        End Get
        Set(ByVal value As Boolean)
            bHasChanges = value
        End Set
    End Property

#End Region

#Region " Class Data"
    <Serializable()> _
    Public Structure TreeViewData
        Public Nodes() As TreeNodeData

        Public Sub New(ByVal treeview As TreeView)
            ' For an empty tree Nodes stays Nothing, so the file holds no node list and
            ' PopulateTree later leaves the tree untouched.
            If treeview.Nodes.Count = 0 Then
                Exit Sub
            End If
            ReDim Nodes(treeview.Nodes.Count - 1)

            Dim n As Integer
            For n = 0 To treeview.Nodes.Count - 1
                Nodes(n) = New TreeNodeData(treeview.Nodes(n))
            Next
        End Sub

        Public Sub PopulateTree(ByVal treeview As TreeView)
            If Not Nodes Is Nothing Then
                If Nodes.Length = 0 Then
                    ' nodes is an array with no items (Length = 0) so exit
                    Exit Sub
                End If
                treeview.Nodes.Clear()
                treeview.BeginUpdate()

                Dim n As Integer
                For n = 0 To Nodes.Length - 1
                    treeview.Nodes.Add(Nodes(n).ToTreeNode())
                Next
                treeview.EndUpdate()
            End If
        End Sub

    End Structure

#End Region

#Region " Helper Structure "
    ' wrapper structure needed to serialize a TreeNode (TreeNode is not XML-serializable)
    <Serializable()> _
    Public Structure TreeNodeData
        ' To store the Text property of System.Windows.Forms.TreeNode 
        Public Text As String
        ' To store the ImageIndex property of System.Windows.Forms.TreeNode
        Public ImageIndex As Integer
        ' To store the SelectedImageIndex property of System.Windows.Forms.TreeNode 
        Public SelectedImageIndex As Integer
        ' To store the Checked state of a TreeNode
        Public Checked As Boolean
        ' To expand a TreeNode
        Public Expanded As Boolean
        ' To store the Tag property of System.Windows.Forms.TreeNode 
        Public Tag As Object
        ' this is the list of data (if any) associated with this node
        Public Nodes() As TreeNodeData


        Public Sub New(ByVal node As TreeNode)
            ' Store all the required data in the correct fields
            Text = node.Text
            ImageIndex = node.ImageIndex
            SelectedImageIndex = node.SelectedImageIndex
            Checked = node.Checked
            Expanded = node.IsExpanded
            ' Tag property can contain only serializable object.
            If Not node.Tag Is Nothing Then
                ' A Tag whose type is not marked serializable is dropped and reloads as
                ' Nothing. XmlSerializer writes an Object field only for types it knows, so
                ' other Tag types can still make SaveToXml fail and report it.
                If node.Tag.GetType.IsSerializable = True Then
                    Tag = node.Tag
                End If
            End If

            ' subnodes are handled the same way
            If node.Nodes.Count = 0 Then
                ' Exit if this node has no sub-nodes
                Exit Sub
            End If
            ' Recurse through all the sub-nodes (if any)
            ReDim Nodes(node.Nodes.Count - 1)
            Dim n As Integer
            For n = 0 To node.Nodes.Count - 1
                Nodes(n) = New TreeNodeData(node.Nodes(n))
            Next
        End Sub

        Public Function ToTreeNode() As TreeNode
            ' Start with the basic node
            Dim tn As New TreeNode(Text, ImageIndex, SelectedImageIndex)
            ' make sure we set the checked state as well
            tn.Checked = Checked
            ' make sure that the Tag property too restored
            tn.Tag = Tag
            ' expand as needed
            If Expanded = True Then
                tn.Expand()
            End If

            ' do we have more tree nodes to add, recurse
            If Nodes Is Nothing OrElse Nodes.Length = 0 Then
                ' nodes is an array with no elements (length = 0)
                Return tn	' nothing more to do - get out of here
            End If

            Dim n As Integer
            For n = 0 To Nodes.Length - 1
                tn.Nodes.Add(Nodes(n).ToTreeNode())
            Next

            Return tn
        End Function

    End Structure

#End Region

#Region " Custom Drag-n-Drop event"
    Protected Overrides Sub OnItemDrag(ByVal e As ItemDragEventArgs)
        MyBase.OnItemDrag(e)

        If DragDropEvent Then
            ' 1. Initiate the DragDrop operation on Left Mouse Drag
            DoDragDrop(e.Item, DragDropEffects.Move)
        End If
    End Sub

    Protected Overrides Sub OnDragEnter(ByVal e As DragEventArgs)
        MyBase.OnDragEnter(e)
        ' explicitly specify that DnD data should contain TreeNode object reference
        If DragDropEvent Then
            ' The format is the full type name of TreeNode, and other payloads such as files
            ' or text get None so they cannot be dropped.
            If e.Data.GetDataPresent("System.Windows.Forms.TreeNode", True) Then
                e.Effect = DragDropEffects.Move
            Else
                e.Effect = DragDropEffects.None
            End If
        End If
    End Sub

    Protected Overrides Sub OnDragOver(ByVal e As DragEventArgs)
        MyBase.OnDragOver(e)
        If DragDropEvent Then
            ' Do nothing if DnD data does not contain TreeNode object reference
            If Not e.Data.GetDataPresent("System.Windows.Forms.TreeNode", True) Then Return

            Dim loc As Point = Me.PointToClient(New Point(e.X, e.Y))
            Dim hoverNode As TreeNode = Me.GetNodeAt(loc)

            ' is the cursor on a different node? If yes, the highlight it.
            ' The move is checked on every event, also over the same node.
            If Not (Me.SelectedNode Is hoverNode) Then
                ' OnDragDrop reads SelectedNode as the destination, so the node highlighted
                ' here is the one that receives the drop.
                Me.SelectedNode = hoverNode
            End If
            Dim sourceNode As TreeNode = CType(e.Data.GetData("System.Windows.Forms.TreeNode"), TreeNode)

            ' Walk up from the hovered node through its parents. Meeting the dragged node
            ' means the target is that node or one of its descendants, so the drop is
            ' refused and a node cannot move into its own subtree.
            While Not (hoverNode Is Nothing)
                If hoverNode Is sourceNode Then
                    e.Effect = DragDropEffects.None
                    Return
                End If
                hoverNode = hoverNode.Parent
            End While

            e.Effect = DragDropEffects.Move
        End If
    End Sub

    Protected Overrides Sub OnDragDrop(ByVal e As DragEventArgs)
        MyBase.OnDragDrop(e)
        If DragDropEvent Then
            ' Do nothing if DnD data does not contain TreeNode object reference
            If Not e.Data.GetDataPresent("System.Windows.Forms.TreeNode", True) Then Return

            Dim sourceNode As TreeNode = CType(e.Data.GetData("System.Windows.Forms.TreeNode"), TreeNode)
            ' Nothing means the cursor was over empty space, so the node becomes the last
            ' top-level node.
            Dim destNode As TreeNode = Me.SelectedNode

            ' The node is detached first because a TreeNode can belong to only one collection
            ' at a time, and adding it while still attached throws.
            sourceNode.Remove()		' removes source node from its parent/tree
            If destNode Is Nothing Then
                Me.Nodes.Add(sourceNode)	' this is a top level node
            Else
                destNode.Nodes.Add(sourceNode)
            End If

            sourceNode.EnsureVisible()	' ensures that the newly added node is visible in the TreeView control.
            Me.SelectedNode = sourceNode
        End If
    End Sub

#End Region

#Region " Button Movement"
    Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
        ' The move comes first and a handled key goes no further: Mono's TreeView moves the
        ' selection in OnKeyDown itself.
        If bAllowNodeMove And Not SelectedNode Is Nothing Then
            ' Modifiers must be exactly Shift, so Ctrl+Shift or Alt+Shift with an arrow is
            ' ignored here. KeyCode, since Mono's KeyValue also holds the modifiers.
            If e.Modifiers = Keys.Shift And (e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down) Then
                If e.KeyCode = Keys.Up Then
                    MoveNodeUp()
                ElseIf e.KeyCode = Keys.Down Then
                    MoveNodeDown()
                End If
                ' Within this class only keyboard moves set HasChanges, even when the move
                ' left the order unchanged. Drag-and-drop and loading leave it as it is, and
                ' only the property setter clears it.
                bHasChanges = True
                e.Handled = True
            End If
        End If
        If Not e.Handled Then MyBase.OnKeyDown(e)
    End Sub
#End Region

#Region " To be added "

#Region " Button - Up / Down "
    ' MoveNodeUp
    Public Sub MoveNodeUp()
        If Me.SelectedNode Is Nothing Then
            Exit Sub
        End If

        Dim TopNode As Boolean = False
        Dim oParentNode As TreeNode
        Dim oOriginalNode As TreeNode
        Dim oNextNode As TreeNode
        With Me
            .BeginUpdate()
            oParentNode = .SelectedNode.Parent
            oOriginalNode = .SelectedNode
            oNextNode = .SelectedNode.PrevNode
            ' PrevNode is Nothing when the node is first among its siblings, and the node then
            ' wraps to the end of the same level, e.g. A, B, C with A selected becomes B, C,
            ' A. With no other sibling the target is the node itself, and it is put back where
            ' it was.
            If oNextNode Is Nothing Then
                ' Already at top of this level, shift to last of level above
                If oParentNode Is Nothing Then
                    ' Root
                    oNextNode = .Nodes(.GetNodeCount(False) - 1)
                Else
                    oNextNode = oParentNode.LastNode
                End If
                TopNode = True
            End If

            If oNextNode.Parent Is oParentNode Then
                ' Removing first shifts later siblings down one, so oNextNode.Index is read
                ' after removal. Example: with A, B, C and C selected, removing C leaves A, B.
                ' B.Index is then 1, and inserting at 1 gives A, C, B.
                .SelectedNode.Remove()
                If TopNode Then
                    ' Top of the level, need to add
                    If oParentNode Is Nothing Then
                        .Nodes.Add(oOriginalNode)
                    Else
                        oParentNode.Nodes.Add(oOriginalNode)
                    End If
                Else
                    If oParentNode Is Nothing Then
                        .Nodes.Insert(oNextNode.Index, oOriginalNode)
                    Else
                        oParentNode.Nodes.Insert(oNextNode.Index, _
                         oOriginalNode)
                    End If
                End If
                .SelectedNode = oOriginalNode
            End If
            .EndUpdate()
        End With
        oParentNode = Nothing
        oOriginalNode = Nothing
        oNextNode = Nothing
    End Sub

    ' MoveNodeDown
    Public Sub MoveNodeDown()
        If Me.SelectedNode Is Nothing Then
            Exit Sub
        End If
        Dim BottomNode As Boolean = False
        Dim oParentNode As TreeNode
        Dim oOriginalNode As TreeNode
        Dim oNextNode As TreeNode

        With Me
            .BeginUpdate()
            oParentNode = .SelectedNode.Parent
            oOriginalNode = .SelectedNode
            oNextNode = .SelectedNode.NextNode
            ' NextNode is Nothing when the node is last among its siblings, and the node then
            ' wraps to the front of the same level, e.g. A, B, C with C selected becomes C, A,
            ' B.
            If oNextNode Is Nothing Then
                ' Already at the end of this level, shift to end of level 
                ' below
                If oParentNode Is Nothing Then
                    ' Root
                    oNextNode = .Nodes(0)
                Else
                    oNextNode = oParentNode.FirstNode
                End If
                BottomNode = True
            End If

            If oNextNode.Parent Is oParentNode Then
                ' The original node precedes oNextNode, so removing it lowers oNextNode.Index
                ' by one and Index + 1 lands right after it. Example: with A, B, C and A
                ' selected, removing A leaves B, C. B.Index is then 0, and inserting at 1
                ' gives B, A, C.
                .SelectedNode.Remove()

                If BottomNode Then
                    ' Bottom of the level, need to insert
                    If oParentNode Is Nothing Then
                        .Nodes.Insert(0, oOriginalNode)
                    Else
                        oParentNode.Nodes.Insert(0, oOriginalNode)
                    End If
                Else
                    If oParentNode Is Nothing Then
                        .Nodes.Insert(oNextNode.Index + 1, _
                         oOriginalNode)
                    Else
                        oParentNode.Nodes.Insert(oNextNode.Index + 1, _
                         oOriginalNode)
                    End If
                End If

                .SelectedNode = oOriginalNode
            End If
            .EndUpdate()
        End With
        oParentNode = Nothing
        oOriginalNode = Nothing
        oNextNode = Nothing
    End Sub

#End Region
#End Region
End Class
