' Stands in for the pickers of Outlook and Redemption: small dialogs over the stand-in's mailbox.
Imports OL = Microsoft.Office.Interop.Outlook

Namespace OutlookStandIn

    ''' <summary>Picks a folder (or only a store) from the session's folder tree.</summary>
    Friend NotInheritable Class FolderPicker
        Private Sub New()
        End Sub

        Shared Function Pick(session As [NameSpace], caption As String, storesOnly As Boolean, start As Folder, owner As IWin32Window, Optional showPublic As Boolean = True) As Folder
            Using form As New Form(), tree As New TreeView(), ok As New Button(), cancel As New Button()
                form.Text = caption
                form.Size = New Size(360, 420)
                form.StartPosition = FormStartPosition.CenterParent
                tree.SetBounds(8, 8, 328, 330)
                tree.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
                tree.HideSelection = False
                ok.Text = "OK"
                ok.DialogResult = DialogResult.OK
                ok.SetBounds(176, 348, 75, 25)
                cancel.Text = "Cancel"
                cancel.DialogResult = DialogResult.Cancel
                cancel.SetBounds(260, 348, 75, 25)
                ok.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
                cancel.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
                form.Controls.AddRange(New Control() {tree, ok, cancel})
                form.AcceptButton = ok
                form.CancelButton = cancel
                For Each st As Store In session.StoreList
                    If showPublic OrElse st.ExchangeStoreType <> OL.OlExchangeStoreType.olExchangePublicFolder Then
                        tree.Nodes.Add(AddNode(st.Root, If(storesOnly, 0, Integer.MaxValue), start, tree))
                    End If
                Next
                If tree.SelectedNode Is Nothing AndAlso tree.Nodes.Count > 0 Then tree.SelectedNode = tree.Nodes(0)
                ' Read when the dialog closes: Mono's TreeView loses its selection once the dialog is hidden.
                Dim chosen As Folder = Nothing
                AddHandler form.FormClosing, Sub() chosen = If(tree.SelectedNode Is Nothing, Nothing, CType(tree.SelectedNode.Tag, Folder))
                If form.ShowDialog(owner) <> DialogResult.OK Then Return Nothing
                Return chosen
            End Using
        End Function

        Private Shared Function AddNode(f As Folder, depth As Integer, start As Folder, tree As TreeView) As TreeNode
            Dim node As New TreeNode(f.Name) With {.Tag = f}
            If depth > 0 Then
                For Each child As Folder In CType(f.Folders, Folders).List
                    node.Nodes.Add(AddNode(child, depth - 1, start, tree))
                Next
            End If
            If f Is start Then tree.SelectedNode = node
            Return node
        End Function
    End Class

    ''' <summary>Picks people from the address book (or typed addresses) into a Recipients collection.</summary>
    Friend NotInheritable Class NamesPicker
        Private Sub New()
        End Sub

        Shared Function Pick(session As [NameSpace], caption As String, toLabel As String, recipients As Recipients, multiple As Boolean) As Boolean
            Using form As New Form(), list As New CheckedListBox(), label As New Label(), typed As New TextBox(), ok As New Button(), cancel As New Button()
                form.Text = caption
                form.Size = New Size(420, 420)
                form.StartPosition = FormStartPosition.CenterParent
                list.SetBounds(8, 8, 388, 270)
                list.CheckOnClick = True
                label.Text = If(toLabel, "To ->") & " (other addresses, separated by ;)"
                label.SetBounds(8, 284, 388, 18)
                typed.SetBounds(8, 304, 388, 22)
                ok.Text = "OK"
                ok.DialogResult = DialogResult.OK
                ok.SetBounds(236, 348, 75, 25)
                cancel.Text = "Cancel"
                cancel.DialogResult = DialogResult.Cancel
                cancel.SetBounds(320, 348, 75, 25)
                form.Controls.AddRange(New Control() {list, label, typed, ok, cancel})
                form.AcceptButton = ok
                form.CancelButton = cancel
                Dim entries As New List(Of AddressEntry)
                For Each al As AddressList In session.AddressListList
                    For Each entry As AddressEntry In al.Entries
                        entries.Add(entry)
                        list.Items.Add(entry.Name & " <" & entry.Smtp & ">   (" & al.Name & ")", recipients.List.Any(Function(r) r.EntryID = entry.ID))
                    Next
                Next
                typed.Text = String.Join("; ", recipients.List.Where(Function(r) Not entries.Any(Function(e) e.ID = r.EntryID)).Select(Function(r) r.Name))
                If form.ShowDialog() <> DialogResult.OK Then Return False
                recipients.List.Clear()
                For Each i As Integer In list.CheckedIndices
                    recipients.Add(entries(i).Name).AddressEntry = entries(i)
                Next
                For Each name As String In typed.Text.Split(";"c).Select(Function(s) s.Trim()).Where(Function(s) s <> "")
                    recipients.Add(name).Resolve()
                Next
                If Not multiple AndAlso recipients.List.Count > 1 Then recipients.List.RemoveRange(1, recipients.List.Count - 1)
                Return True
            End Using
        End Function
    End Class

End Namespace
