Imports RenleTro.GalaxyTrack.FenvoVia.Core

''' <summary>
''' The station list editor (Tools > Check Stations): lists the stations, adds and edits one through
''' frmEditStation, deletes, and sets the order the main window shows them in
''' (App.Configuration.StationViewOrder, station names separated by commas).
''' </summary>
Public Class frmEditStations

    ''' <summary>
    ''' Set only after a database call reports success, so a cancelled or failed add, edit or delete
    ''' leaves it False.
    ''' </summary>
    Private mStnConfigChanged As Boolean

    ''' <summary>
    ''' Set when a station is moved up or down; the new order is already saved to the configuration.
    ''' </summary>
    Private mStnViewOrderChanged As Boolean

    ''' <summary>
    ''' Set on MouseUp because the DoubleClick event carries no position. The double-click handler
    ''' reads it from here.
    ''' </summary>
    Private mCursorX As Integer
    Private mCursorY As Integer

    '*******************************************************************************************
    '   Property: StnConfigChanged  Type: Boolean
    '
    '   Description:    Shows if any station was added, edited or deleted.
    '*******************************************************************************************
    Public ReadOnly Property StnConfigChanged() As Boolean
        Get
            Return mStnConfigChanged
        End Get
    End Property

    '*******************************************************************************************
    '   Property: StnViewOrderChanged  Type: Boolean
    '
    '   Description:    Shows if the station view order was changed.
    '*******************************************************************************************
    Public ReadOnly Property StnViewOrderChanged() As Boolean
        Get
            Return mStnViewOrderChanged
        End Get
    End Property

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)

        ' Initiailise returns.
        mStnConfigChanged = False
        mStnViewOrderChanged = False

        ' Set up the list.
        UpdateListView()

    End Sub

    Private Sub lvwStation_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lvwStation.SelectedIndexChanged
        UpdateViewButtons()
    End Sub

    Private Sub lvwStation_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lvwStation.MouseUp
        mCursorX = e.X
        mCursorY = e.Y
    End Sub

    Private Sub lvwStation_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvwStation.DoubleClick
        Dim lvwItem As ListViewHitTestInfo = lvwStation.HitTest(mCursorX, mCursorY)

        If lvwItem.Item IsNot Nothing Then
            ' Edit the item.
            EditSelItem()
        End If
    End Sub

    Private Sub lvwStation_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles lvwStation.KeyDown
        Select Case e.KeyCode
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

    Private Sub btnEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEdit.Click
        EditSelItem()
    End Sub

    Private Sub btnNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNew.Click
        AddItem()
    End Sub

    Private Sub btnDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDelete.Click
        DeleteSelItem()
    End Sub

    Private Sub btnMoveUp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnMoveUp.Click
        MoveSelItem(-1)
    End Sub

    Private Sub btnMoveDown_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnMoveDown.Click
        MoveSelItem(1)
    End Sub

    Private Sub mnuStationGrid_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles mnuStationGrid.Opening
        UpdateViewButtons()

        cmiEdit.Enabled = btnEdit.Enabled
        cmiNew.Enabled = btnNew.Enabled
        cmiDelete.Enabled = btnDelete.Enabled
        cmiMoveUp.Enabled = btnMoveUp.Enabled
        cmiMoveDown.Enabled = btnMoveDown.Enabled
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

    Private Sub cmiMoveUp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmiMoveUp.Click
        MoveSelItem(-1)
    End Sub

    Private Sub cmiMoveDown_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmiMoveDown.Click
        MoveSelItem(1)
    End Sub

    Private Sub btnClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

    '*******************************************************************************************
    '   Sub: UpdateListView
    '
    '   Description:    Fill the list with the stations, those named in the view order first
    '               (in that order), then the rest as the service returns them.
    '*******************************************************************************************
    Private Sub UpdateListView()
        Dim lStnList As List(Of StationMaster) = DBManager.GetStationList()

        lvwStation.Items.Clear()

        ' Nothing means the service could not be reached.
        lblDBError.Visible = (lStnList Is Nothing)
        If lStnList Is Nothing Then
            btnNew.Enabled = False
            UpdateViewButtons()
            Exit Sub
        End If

        Dim lRemaining As New List(Of StationMaster)(lStnList)
        Dim lOrder As String() = App.Configuration.StationViewOrder.Split(New Char() {","c}, StringSplitOptions.RemoveEmptyEntries)

        For Each lName As String In lOrder
            Dim lStn As StationMaster = lRemaining.Find(Function(s) s.Name = lName)
            If lStn IsNot Nothing Then
                lvwStation.Items.Add(GetListItem(lStn))
                lRemaining.Remove(lStn)
            End If
        Next

        For Each lStn As StationMaster In lRemaining
            lvwStation.Items.Add(GetListItem(lStn))
        Next

        ' Update the view.
        UpdateViewButtons()
    End Sub

    Private Function GetListItem(ByVal pStn As StationMaster) As ListViewItem
        Dim ltem As ListViewItem

        ' Column order is name, description, IP address.
        ltem = New ListViewItem(New String() {pStn.Name, pStn.Description, pStn.IPAddress})
        ltem.Tag = pStn

        Return ltem
    End Function

    Private Sub UpdateViewButtons()
        Dim lItemSel As Boolean
        Dim lIndex As Integer = -1

        lItemSel = lvwStation.SelectedItems.Count > 0
        If lItemSel Then lIndex = lvwStation.SelectedItems(0).Index

        btnEdit.Enabled = lItemSel
        btnNew.Enabled = Not lblDBError.Visible
        btnDelete.Enabled = lItemSel
        btnMoveUp.Enabled = lItemSel AndAlso lIndex > 0
        btnMoveDown.Enabled = lItemSel AndAlso lIndex < lvwStation.Items.Count - 1
    End Sub

    '*******************************************************************************************
    '   Function: EditSelItem
    '
    '   Description:    Edit the selected station IF any.
    '
    '   Returns:    True if OK, False if not.
    '*******************************************************************************************
    Private Function EditSelItem() As Boolean
        Dim lRetVal As Boolean = False
        Dim lStn As StationMaster
        Dim lItem As ListViewItem
        Dim lStnList As List(Of StationMaster)

        If lvwStation.SelectedItems.Count = 0 Then Return False

        lItem = lvwStation.SelectedItems(0)
        lStn = TryCast(lItem.Tag, StationMaster)
        If lStn Is Nothing Then Return False

        lStnList = DBManager.GetStationList()
        If lStnList Is Nothing Then lStnList = New List(Of StationMaster)

        Using lEditStnForm As New frmEditStation(lStn, lStnList)
            If lEditStnForm.ShowDialog() = Windows.Forms.DialogResult.OK Then
                lStn = lEditStnForm.StnConfig
                ' The row is updated only after the database accepts the change.
                If DBManager.UpdateStation(lStn) Then
                    lItem.SubItems(0).Text = lStn.Name
                    lItem.SubItems(1).Text = lStn.Description
                    lItem.SubItems(2).Text = lStn.IPAddress
                    lItem.Tag = lStn

                    mStnConfigChanged = True
                    UpdateViewButtons()
                    lRetVal = True
                End If
            End If
        End Using

        Return lRetVal
    End Function

    '*******************************************************************************************
    '   Function: AddItem
    '
    '   Description:    Add a station to the end of the list.
    '
    '   Returns:    True if OK, false if not.
    '*******************************************************************************************
    Private Function AddItem() As Boolean
        Dim lRetVal As Boolean = False
        Dim lStn As StationMaster
        Dim lStnList As List(Of StationMaster) = DBManager.GetStationList()

        If lStnList Is Nothing Then lStnList = New List(Of StationMaster)

        ' A Nothing station puts the edit form in add mode.
        Using lEditStnForm As New frmEditStation(Nothing, lStnList)
            If lEditStnForm.ShowDialog() = Windows.Forms.DialogResult.OK Then
                lStn = lEditStnForm.StnConfig
                Dim lInsertPoint As Integer = lvwStation.Items.Count

                If DBManager.AddStation(lStn, lInsertPoint) Then
                    lvwStation.Items.Insert(lInsertPoint, GetListItem(lStn))

                    ' Select newly added item.
                    SelectItem(lInsertPoint)

                    mStnConfigChanged = True
                    UpdateViewButtons()
                    lRetVal = True
                End If
            End If
        End Using

        Return lRetVal
    End Function

    Private Function DeleteSelItem() As Boolean
        Dim lIndex As Integer
        Dim lStn As StationMaster
        Dim lRetVal As Boolean = False

        If lvwStation.SelectedItems.Count = 0 Then Return False

        lIndex = lvwStation.SelectedItems(0).Index
        lStn = TryCast(lvwStation.Items(lIndex).Tag, StationMaster)
        If lStn Is Nothing Then Return False

        If MessageBox.Show(String.Format("Do you want to delete station {0}?", lStn.Name), "Confirm deletion", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then

            If DBManager.DeleteStation(lStn.Name) Then
                lvwStation.Items(lIndex).Remove()

                ' Select the next or previous item.
                SelectItem(lIndex)

                mStnConfigChanged = True
                UpdateViewButtons()
                lRetVal = True
            End If

        End If

        Return lRetVal
    End Function

    ''' <summary>
    ''' Moves the selected station one row up (-1) or down (1) and saves the new view order.
    ''' </summary>
    Private Sub MoveSelItem(ByVal pOffset As Integer)
        If lvwStation.SelectedItems.Count = 0 Then Exit Sub

        Dim lIndex As Integer = lvwStation.SelectedItems(0).Index
        Dim lNewIndex As Integer = lIndex + pOffset
        If lNewIndex < 0 OrElse lNewIndex > lvwStation.Items.Count - 1 Then Exit Sub

        Dim lItem As ListViewItem = lvwStation.Items(lIndex)
        lvwStation.Items.RemoveAt(lIndex)
        lvwStation.Items.Insert(lNewIndex, lItem)
        SelectItem(lNewIndex)

        SaveViewOrder()
        UpdateViewButtons()
    End Sub

    ''' <summary>
    ''' Writes the names in list order to App.Configuration.StationViewOrder, e.g. "PACK1,PICK2".
    ''' </summary>
    Private Sub SaveViewOrder()
        Dim lNames As New List(Of String)

        For Each lItem As ListViewItem In lvwStation.Items
            lNames.Add(lItem.SubItems(0).Text)
        Next

        App.Configuration.StationViewOrder = String.Join(",", lNames)
        App.Configuration.Write()

        mStnViewOrderChanged = True
    End Sub

    ''' <summary>
    ''' An index past the end is clamped to the last row. On an empty list nothing is selected.
    ''' </summary>
    Private Sub SelectItem(ByVal pIndex As Integer)
        If pIndex >= lvwStation.Items.Count - 1 Then pIndex = lvwStation.Items.Count - 1
        If pIndex >= 0 Then
            lvwStation.Items(pIndex).EnsureVisible()
            lvwStation.Items(pIndex).Selected = True
            lvwStation.Items(pIndex).Focused = True
        End If
    End Sub

End Class
