Option Compare Text

Imports Microsoft.SqlServer.Management.Smo
Imports Microsoft.SqlServer.Management.Common

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Connection"

    ''' <summary>
    ''' Shows the connection dialog, again after each attempt that left the application
    ''' disconnected, until the user connects or cancels; then builds the server and the tree.
    ''' </summary>
    Private Sub doConnect()
        Dim strMessages As String = ""
        Dim result As DialogResult

        Try
            g_objTrace.SetContext(COMPONENT_NAME, "doConnect", "")

            doDisConnect()
            m_ServerConnection = New ServerConnection

            Do
                m_frmConnect = New frmConnect(m_ServerConnection)
                m_frmConnect.Initialise()
                result = m_frmConnect.ShowDialog(Me)
                m_frmConnect.Dispose()
            Loop Until result = DialogResult.Cancel OrElse g_objOptions.Connection.State = enApplicationStates.STATE_CONNECTED
            m_frmConnect = Nothing

            If g_objOptions.Connection.State = enApplicationStates.STATE_CONNECTED Then
                g_objServer = New Server(m_ServerConnection)
                g_Connected = True
                tsStatusConnection.Text = g_objServer.Name
                LoadObjectTree()
            End If

        Catch ex As Exception
            ShowError(ex, strMessages)
        End Try
    End Sub

    ''' <summary>
    ''' Drops the server and clears the tree.
    ''' </summary>
    Private Sub doDisConnect()
        g_objTrace.SetContext(COMPONENT_NAME, "doDisConnect", "")

        objectTreeView.Nodes.Clear()
        m_SelectedNodes.Clear()
        g_objServer = Nothing
        g_CurrentDatabase = Nothing
        g_Connected = False
        g_objOptions.Connection.State = enApplicationStates.STATE_DISCONNECTED
        tsStatusConnection.Text = ""
    End Sub

    Private Sub doExport()
        ' Like doPrint, errors from OutputObjects go to the caller.
        OutputObjects(enOutputType.Export, False)
    End Sub

#End Region

#Region "Tree"

    ''' <summary>
    ''' The nearest node, from Node up, whose tag has the given NodeKind.
    ''' </summary>
    Private Function getParentTreeNode(ByVal Node As TreeNode, ByVal NodeKind As String) As TreeNode
        Do Until Node Is Nothing
            If TypeOf Node.Tag Is stTreeNodeTag AndAlso CType(Node.Tag, stTreeNodeTag).NodeKind = NodeKind Then Return Node
            Node = Node.Parent
        Loop
        Return Nothing
    End Function

    Private Function getAttribute(ByVal Node As XmlNode, ByVal Name As String) As String
        Dim attribute As XmlNode = Node.Attributes.GetNamedItem(Name)
        If attribute Is Nothing Then Return ""
        Return attribute.Value
    End Function

    Private Sub CheckChildren(ByVal Node As TreeNode, ByVal Checked As Boolean)
        For Each child As TreeNode In Node.Nodes
            child.Checked = Checked
            CheckChildren(child, Checked)
        Next
    End Sub

    ''' <summary>
    ''' Each parent is ticked when Checked is True or all its children are ticked, and unticked
    ''' otherwise, up to the root.
    ''' </summary>
    Private Sub CheckParents(ByVal Node As TreeNode, ByVal Checked As Boolean)
        Dim allChecked As Boolean = True

        If Node Is Nothing Then Exit Sub
        For Each child As TreeNode In Node.Nodes
            allChecked = allChecked And child.Checked
        Next
        Node.Checked = Checked Or allChecked
        CheckParents(Node.Parent, Checked)
    End Sub

    ''' <summary>
    ''' Ticks every node whose FullPath is a key of Keys.
    ''' </summary>
    Private Sub CheckNodes(ByVal Node As TreeNode, ByVal Keys As Hashtable)
        If Keys.ContainsKey(Node.FullPath) Then Node.Checked = True
        For Each child As TreeNode In Node.Nodes
            CheckNodes(child, Keys)
        Next
    End Sub

    Private Function CreateNode(ByVal Item As Object) As TreeNode
        Return New TreeNode(Item.ToString) With {.Tag = Item}
    End Function

    Private Function CreateNode(ByVal Name As String, ByVal Value As Object) As TreeNode
        Return New TreeNode(Name & ": " & Convert.ToString(Value)) With {.Tag = Value}
    End Function

    Private Function IsExpandableProperty(ByVal Prop As System.ComponentModel.PropertyDescriptor) As Boolean
        Return TypeOf Prop.Converter Is System.ComponentModel.ExpandableObjectConverter
    End Function

#End Region

#Region "Context menu and toolbar"

    Private Sub AddContextMenu(ByVal Key As String, ByVal Text As String, ByVal Image As Image, ByVal Enabled As Boolean)
        Dim item As ToolStripItem

        If Text = "-" Then
            item = New ToolStripSeparator
        Else
            item = New ToolStripMenuItem(Text, Image, AddressOf ContextMenu_Click)
        End If
        item.Name = Key
        item.Enabled = Enabled
        Me.ContextMenuStrip.Items.Add(item)
    End Sub

    Private Sub ContextMenu_Click(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Select Case CType(sender, ToolStripItem).Name
                Case "Print" : doPrint()
                Case "Preview" : doPreview()
                Case "Export" : doExport()
                ' The page is chosen once the dialog is up: under Mono, a page chosen while the dialog
                ' is hidden stays covered by the page shown before.
                Case "ConfigureObjectOptions" : BeginInvoke(New MethodInvoker(Sub() m_frmOptions.OptionsNodeSelected(m_frmOptions.trwOptions.Nodes(enOptionsTabs.TBMAIN_OBJECT_OUTPUT_OPTIONS.ToString)))) : doOptions()
                Case "Options" : doOptions()
                Case "About" : doAbout()
            End Select
        Catch ex As Exception
            ShowError(ex, "ContextMenu_Click")
        End Try
    End Sub

    Private Sub cboFonts_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboFonts.SelectedIndexChanged
        g_objOptions.MainWindow.FontName = cboFonts.Text
        objectTreeView.Font = New Font(cboFonts.Text, objectTreeView.Font.Size)
    End Sub

#End Region

End Class
