' Stand-in for the maker's shared library (ElnetoShared): its Outlook folder picker.
Namespace ElnetoShared

    Public Class CExtendedMAPIProperties

        ''' <summary>
        ''' Shows the mailbox's folder tree and lets the user choose one folder, or several (check
        ''' boxes) when multiSelect is True. The folders already in the dictionary start chosen. On OK
        ''' the dictionary is replaced by the chosen folders, keyed "EntryId:StoreId", and it returns
        ''' True; on Cancel the dictionary is left as it was and it returns False.
        ''' </summary>
        Public Function PickOutlookFolders(ByVal app As Microsoft.Office.Interop.Outlook.Application, ByVal multiSelect As Boolean,
                                           ByVal folders As Dictionary(Of String, CFolder), ByVal prompt As String,
                                           ByVal title As String) As Boolean
            Using dlg As New Form, tree As New TreeView, lbl As New Label, buttons As New FlowLayoutPanel,
                  cmdOK As New Button, cmdCancel As New Button
                dlg.Text = If(title = "", YSUtil_GetAppTitle(), title)
                dlg.Size = New Size(360, 420)
                dlg.StartPosition = FormStartPosition.CenterScreen
                dlg.MinimizeBox = False
                dlg.MaximizeBox = False
                lbl.Text = prompt
                lbl.Dock = DockStyle.Top
                tree.Dock = DockStyle.Fill
                tree.CheckBoxes = multiSelect
                tree.HideSelection = False
                cmdOK.Text = "OK"
                cmdOK.DialogResult = DialogResult.OK
                cmdCancel.Text = "Cancel"
                cmdCancel.DialogResult = DialogResult.Cancel
                buttons.Dock = DockStyle.Bottom
                buttons.FlowDirection = FlowDirection.RightToLeft
                buttons.AutoSize = True
                buttons.Controls.AddRange({cmdCancel, cmdOK})
                dlg.Controls.AddRange({tree, lbl, buttons})
                dlg.AcceptButton = cmdOK
                dlg.CancelButton = cmdCancel

                AddFolders(tree.Nodes, app.GetNamespace("MAPI").Folders, folders, tree)
                tree.ExpandAll()

                ' Mono's TreeView forgets its selection when the dialog closes, so it is kept as it changes.
                Dim selected As TreeNode = tree.SelectedNode
                AddHandler tree.AfterSelect, Sub(s, e) selected = e.Node
                If dlg.ShowDialog() <> DialogResult.OK Then Return False
                Dim chosen As New List(Of CFolder)
                CollectChosen(tree.Nodes, multiSelect, selected, chosen)
                If chosen.Count = 0 Then Return False
                folders.Clear()
                For Each f As CFolder In chosen
                    folders(f.EntryId & ":" & f.StoreId) = f
                Next
                Return True
            End Using
        End Function

        Private Sub AddFolders(ByVal nodes As TreeNodeCollection, ByVal olFolders As Microsoft.Office.Interop.Outlook.Folders,
                               ByVal current As Dictionary(Of String, CFolder), ByVal tree As TreeView)
            For Each olFolder As Microsoft.Office.Interop.Outlook.MAPIFolder In olFolders
                Dim f As New CFolder With {.Name = olFolder.Name, .EntryId = olFolder.EntryID, .StoreId = olFolder.StoreID}
                Dim node As TreeNode = nodes.Add(f.Name)
                node.Tag = f
                If current.ContainsKey(f.EntryId & ":" & f.StoreId) Then
                    node.Checked = True
                    tree.SelectedNode = node
                End If
                AddFolders(node.Nodes, olFolder.Folders, current, tree)
            Next
        End Sub

        Private Sub CollectChosen(ByVal nodes As TreeNodeCollection, ByVal multiSelect As Boolean, ByVal selected As TreeNode,
                                  ByVal chosen As List(Of CFolder))
            For Each node As TreeNode In nodes
                If If(multiSelect, node.Checked, node Is selected) Then chosen.Add(CType(node.Tag, CFolder))
                CollectChosen(node.Nodes, multiSelect, selected, chosen)
            Next
        End Sub

    End Class

End Namespace
