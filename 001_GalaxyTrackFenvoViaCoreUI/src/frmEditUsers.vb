Imports RenleTro.GalaxyTrack.FenvoVia.Core

Public Class frmEditUsers

    ''' <summary>
    ''' Set only after a database call reports success, so a cancelled or failed add, edit or delete
    ''' leaves it False.
    ''' </summary>
    Private mUsersChanged As Boolean

    ''' <summary>
    ''' Set on MouseUp because the DoubleClick event carries no position. The double-click handler
    ''' reads it from here.
    ''' </summary>
    Private mCursorX As Integer
    Private mCursorY As Integer

    '*******************************************************************************************
    '   Property: UsersChanged  Type: Boolean
    '
    '   Access: Public                Get\Set: Get Only
    '
    '   Called By: Caller of form     Calls: None
    '
    '   Description:    Shows if any changes were made to the user list.
    '*******************************************************************************************
    Public ReadOnly Property UsersChanged() As Boolean
        Get
            Return mUsersChanged
        End Get
    End Property

    ''' <summary>
    ''' Returns the same flag as UsersChanged; either one can be read after the dialog closes.
    ''' </summary>
    Public ReadOnly Property AnyChange() As Boolean
        Get
            Return mUsersChanged
        End Get
    End Property

    '*******************************************************************************************
    '   Sub: OnLoad
    '   Inputs: (e)
    '
    '   Description:    Set up view & update buttie states etc.
    '*******************************************************************************************
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)

        ' Initiailise returns.
        mUsersChanged = False

        ' Set up the list.
        UpdateListView()

    End Sub

    '*******************************************************************************************
    '   Sub: OnFormClosed
    '   Inputs: (e)
    '*******************************************************************************************
    Protected Overrides Sub OnFormClosed(ByVal e As System.Windows.Forms.FormClosedEventArgs)
        MyBase.OnFormClosed(e)
    End Sub

    '*******************************************************************************************
    '   Sub: lvwUser_SelectedIndexChanged 
    '   Inputs: (sender, e)
    '
    '   Handles: lvwUser.SelectedIndexChanged
    '
    '   Description:    Avoid issues with keyboard selection.
    '*******************************************************************************************
    Private Sub lvwUser_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lvwUser.SelectedIndexChanged
        UpdateViewButtons()
    End Sub

    '*******************************************************************************************
    '   Sub: lvwUser_MouseUp 
    '   Inputs: (sender, e)
    '
    '   Handles: lvwUser.MouseUp
    '
    '   Description:    Get the X & Y coords to allow correct cursor item selection in dbl_click
    '               event (Microsoft took a dump on this one).
    '*******************************************************************************************
    Private Sub lvwUser_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lvwUser.MouseUp
        mCursorX = e.X
        mCursorY = e.Y
    End Sub

    Private Sub lvwUser_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvwUser.DoubleClick
        ' Any edit that follows acts on the selected row. The hit-test point does not choose the
        ' row.
        Dim lvwItem As ListViewHitTestInfo = lvwUser.HitTest(mCursorX, mCursorY)

        If lvwItem Is Nothing = False Then
            ' Edit the item.
            EditSelItem()
        End If
    End Sub

    Private Sub lvwUser_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles lvwUser.KeyDown
        Select Case e.KeyCode
            ' Delete still reaches DeleteSelItem here even though btnDelete and cmiDelete start
            ' hidden.
            Case Keys.Enter
                EditSelItem()
                ' Stop the ring!
                e.SuppressKeyPress = True

            Case Keys.Insert
                AddItem()

            Case Keys.Delete
                DeleteSelItem()
        End Select
    End Sub

    '*******************************************************************************************
    '   Sub: btnEdit_click 
    '   Inputs: (sender, e)
    '
    '   Handles: btnEdit.Click
    '
    '   Description:    Edit the selected item.
    '*******************************************************************************************
    Private Sub btnEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEdit.Click
        EditSelItem()
    End Sub

    '*******************************************************************************************
    '   Sub: btnNew_click 
    '   Inputs: (sender, e)
    '
    '   Handles: btnNew.Click
    '
    '   Description:    Add a new user.
    '*******************************************************************************************
    Private Sub btnNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNew.Click
        AddItem()
    End Sub

    '*******************************************************************************************
    '   Sub: btnDelete_click 
    '   Inputs: (sender, e)
    '
    '   Handles: btnDelete.Click
    '
    '   Description:    Delete the currently selected item.
    '*******************************************************************************************
    Private Sub btnDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDelete.Click
        DeleteSelItem()
    End Sub

    '*******************************************************************************************
    '   Sub: mnuStationGrid_Opening 
    '   Inputs: (sender, e)
    '
    '   Handles: mnuStationGrid.Opening
    '
    '   Description:    Enable & Disable menu items.
    '*******************************************************************************************
    Private Sub mnuStationGrid_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles mnuStationGrid.Opening
        Dim lItemSel As Boolean

        lItemSel = lvwUser.SelectedItems.Count > 0

        ' Copies btnEdit rather than checking the selection again, so it relies on
        ' UpdateViewButtons having run since the last selection change.
        cmiEdit.Enabled = btnEdit.Enabled
        cmiNew.Enabled = True
        cmiDelete.Enabled = lItemSel
        cmiEnabled.Enabled = lItemSel
        cmiEnabled.Visible = False

        If lItemSel Then
            Dim lIndex As Integer = lvwUser.SelectedItems(0).Index
        End If
    End Sub

    Private Sub cmiEdit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmiEdit.Click
        EditSelItem()
    End Sub

    Private Sub cmiNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmiNew.Click
        AddItem()
    End Sub

    Private Sub cmiDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmiDelete.Click
        DeleteSelItem()
    End Sub

    '*******************************************************************************************
    '   Sub: btnClose_Click 
    '   Inputs: (sender, e)
    '
    '   Handles: btnClose.Click
    '
    '   Description:    Close the form
    '*******************************************************************************************
    Private Sub btnClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

    '*******************************************************************************************
    '   Sub: UpdateListView
    '   Inputs: None
    '
    '   Called By: OnLoad     Calls: GetListItem, UpdateViewButtons
    '
    '   Description:    Set up the view.
    '*******************************************************************************************
    Private Sub UpdateListView()
        Dim lUser As UserRecord
        Dim lUserList As List(Of UserRecord)

        ' Fill list with user data.
        lUserList = DBManager.GetUserList()

        ' Rows are appended without clearing the list first, so calling this a second time would
        ' duplicate every user. Each row keeps its UserRecord in Tag.
        For Each lUser In lUserList
            ' Add user to list.
            lvwUser.Items.Add(GetListItem(lUser))
        Next

        ' Update the view.
        UpdateViewButtons()
    End Sub

    Private Function GetListItem(ByVal pUser As UserRecord) As ListViewItem
        Dim ltem As ListViewItem

        ' Any non-zero AdminLevel shows as "Administrator". Column order is name, level, active,
        ' and the subitem indexes in EditSelItem depend on this order.
        ltem = New ListViewItem(New String() {pUser.UserName, IIf(pUser.AdminLevel <> 0, "Administrator", "User"), IIf(pUser.Active, "Active", "Inactive")})
        ltem.Tag = pUser

        Return ltem
    End Function

    '*******************************************************************************************
    '   Sub: UpdateViewButtons
    '   Inputs: None
    '
    '   Called By: UpdateListView     Calls: None
    '
    '   Description:    Enable & Disable buttons.
    '*******************************************************************************************
    Private Sub UpdateViewButtons()

        Dim lItemSel As Boolean

        lItemSel = lvwUser.SelectedItems.Count > 0

        btnEdit.Enabled = lItemSel
        btnNew.Enabled = True
        btnDelete.Enabled = lItemSel

    End Sub

    '*******************************************************************************************
    '   Function: EditSelItem
    '   Inputs: None
    '
    '   Called By: btnEdit_click, lvwUser_DblClick     Calls: GetUserByName
    '
    '   Description:    Edit the selected item IF any.
    '
    '   Returns:    True if OK, False if not.
    '*******************************************************************************************
    Private Function EditSelItem() As Boolean
        Dim lRetVal As Boolean
        Dim lUser As UserRecord
        Dim lItem As ListViewItem
        Dim lNameSearch As String
        Dim lUserList As List(Of UserRecord)

        If lvwUser.SelectedItems.Count = 0 Then
            Return False
        Else
            lItem = lvwUser.SelectedItems(0)
            ' Get the User object for this row.
            lNameSearch = lItem.SubItems(0).Text
            lUser = GetUserByName(lNameSearch)

            If lUser Is Nothing Then
                Return False
            End If
        End If

        ' Initialise.
        lRetVal = False

        ' Load the Edit form.
        lUserList = DBManager.GetUserList()

        ' The full current user list goes to the edit form along with the record being edited.
        Using lEditUserForm As New frmEditUser(lUser, lUserList)

            ' Display the Edit form & get the results.
            Select Case lEditUserForm.ShowDialog()
                Case Windows.Forms.DialogResult.OK
                    lUser = lEditUserForm.UserRec
                    ' The row text is updated only after the database accepts the change. On
                    ' failure the row keeps its old text.
                    If DBManager.UpdateUser(lUser) Then
                        lItem.SubItems(0).Text = lUser.UserName
                        lItem.SubItems(1).Text = IIf(lUser.AdminLevel <> 0, "Administrator", "User")
                        lItem.SubItems(2).Text = IIf(lUser.Active, "Active", "Inactive")

                        mUsersChanged = True
                        UpdateViewButtons()
                        lRetVal = True

                    End If
            End Select
        End Using

        Return lRetVal
    End Function

    '*******************************************************************************************
    '   Function: AddItem
    '   Inputs: None
    '
    '   Called By: btnNew_Click      Calls: GetListItem, SelectItem
    '
    '   Description:    Add an item to the list.
    '
    '   Returns:    True if OK, false if not.
    '*******************************************************************************************
    Private Function AddItem() As Boolean
        Dim lRetVal As Boolean
        Dim lUser As UserRecord

        ' Initialise.
        lRetVal = False

        Using lEditUserForm As New frmEditUser(Nothing, DBManager.GetUserList)
            ' A Nothing record puts the edit form in add mode for a new user.
            lEditUserForm.UserRec = Nothing

            If lEditUserForm.ShowDialog() = Windows.Forms.DialogResult.OK Then
                ' Get the User object holding the data.
                lUser = lEditUserForm.UserRec
                ' Save the new user.
                If DBManager.AddUser(lUser) Then
                    ' Add the new item to the list.

                    ' Get a User ListItem for this user.
                    Dim lItem As ListViewItem
                    lItem = GetListItem(lUser)

                    ' Insert in the users list.
                    Dim lInsertPoint As Integer
                    ' Inserting at Count appends the new row at the end, and SelectItem then
                    ' selects that last row.
                    lInsertPoint = lvwUser.Items.Count

                    lvwUser.Items.Insert(lInsertPoint, lItem)

                    ' Select newly added item.
                    SelectItem(lInsertPoint)

                    mUsersChanged = True
                    UpdateViewButtons()
                    lRetVal = True
                End If
            End If
        End Using

        Return lRetVal
    End Function

    Private Function DeleteSelItem() As Boolean
        ' Initialise.
        Dim lIndex As Integer
        Dim lUser As UserRecord
        Dim lRetVal As Boolean

        If lvwUser.SelectedItems.Count = 0 Then Return False

        ' Get index of selected item.
        lIndex = lvwUser.SelectedItems(0).Index

        ' A row whose Tag is not a UserRecord is ignored and False is returned.
        lUser = TryCast(lvwUser.Items(lIndex).Tag, UserRecord)
        If lUser Is Nothing Then Return False

        lRetVal = False

        If MessageBox.Show(String.Format("Do you want to delete user {0}?", lUser.UserName), "Confirm deletion", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then

            ' Delete the user.
            If DBManager.DeleteUser(lUser) Then
                ' Delete entry in list.
                lvwUser.Items(lIndex).Remove()

                ' Select the next or previous item.
                SelectItem(lIndex)

                mUsersChanged = True
                UpdateViewButtons()
                lRetVal = True
            End If

        End If

        Return lRetVal
    End Function

    ''' <summary>
    ''' An index past the end is clamped to the last row. On an empty list the index becomes -1 and
    ''' nothing is selected. Setting Selected raises SelectedIndexChanged, which refreshes the
    ''' buttons.
    ''' </summary>
    Private Sub SelectItem(ByVal pIndex As Integer)
        ' Select the item with id given.
        If pIndex >= lvwUser.Items.Count - 1 Then pIndex = lvwUser.Items.Count - 1
        If pIndex >= 0 Then
            lvwUser.Items(pIndex).EnsureVisible()
            lvwUser.Items(pIndex).Selected = True
            lvwUser.Items(pIndex).Focused = True
        End If
    End Sub

    ''' <summary>
    ''' Each call reads the whole list from the database. Names are matched with plain string
    ''' equality, and when two users share a name the first match is returned. Returns Nothing if no
    ''' user matches.
    ''' </summary>
    Private Function GetUserByName(ByVal pName As String) As UserRecord
        Dim lUserList As List(Of UserRecord)
        Dim lUser As UserRecord

        lUserList = DBManager.GetUserList()

        For Each lUser In lUserList
            If lUser.UserName = pName Then
                Return lUser
            End If
        Next

        Return Nothing
    End Function

End Class
