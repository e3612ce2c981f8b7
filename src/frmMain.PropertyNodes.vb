' Lazily fills tree nodes with children: one routine adds a child for each item of the collection
' held in a node's Tag, the other adds a child for each expandable property of the Tag object.
' Both show a wait cursor while working and restore the previous cursor in Finally.
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form


#Region " Populating Collections "

    ' The treeview expansion is kicked off here
    Private Sub PopulateCollectionItems(ByVal node As TreeNode)
        Dim current As Object
        Dim oldCursor As Cursor = Me.Cursor
        Me.Cursor = System.Windows.Forms.Cursors.WaitCursor

        Try
            ' The Tag must be an ICollection; a null or non-collection Tag throws, the error is
            ' shown, and children added before the failure stay.
            For Each current In CType(node.Tag, ICollection)
                node.Nodes.Add(CreateNode(current))
            Next

        Catch ex As Exception
            ' Display the error and continue
            Dim emb As New Microsoft.SqlServer.MessageBox.ExceptionMessageBox(ex)
            emb.Show(Me)
        Finally
            Me.Cursor = oldCursor
        End Try
    End Sub

#End Region

#Region " Expand the expandable properties"

    ' Checks that all of the properties of an object that are expandable are expanded
    Private Sub PopulateExpandableProperties(ByVal node As TreeNode)
        Const method As String = "Entry"
        Dim value As Object
        Dim oldCursor As Cursor = Me.Cursor

        Try
            basMain.g_objTrace.SetContext(COMPONENT_NAME, "PopulateExpandableProperties", "")

            Me.Cursor = System.Windows.Forms.Cursors.WaitCursor

            For Each prop As System.ComponentModel.PropertyDescriptor In System.ComponentModel.TypeDescriptor.GetProperties(node.Tag)
                If Not IsExpandableProperty(prop) Then Continue For
                Try
                    ' A throwing getter doesn't abort the loop; the formatted exception text
                    ' becomes that property's node value instead.
                    value = prop.GetValue(node.Tag)
                Catch ex As Exception
                    value = String.Format(basMain.getControlMessageText(COMPONENT_NAME, "m_ExceptionString"), ex.GetType, ex.Message)
                End Try
                node.Nodes.Add(CreateNode(prop.Name, value))
            Next

        Catch e As Exception
            Call basMain.ShowError(e, method)
        Finally
            ' Restored even on error, so the wait cursor never sticks.
            Me.Cursor = oldCursor
        End Try

    End Sub

#End Region

End Class
