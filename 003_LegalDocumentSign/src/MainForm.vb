Imports ObdaBex.Database
Imports ObdaBex.Database.Types
Imports ObdaBex.Functions.Functions
Imports System.IO
Imports eOvrheSDK

''' <summary>
''' Main window that lists documents waiting to be signed, lets the user group them, and signs the
''' chosen ones. In legal professional mode the documents come from the database. In folder mode
''' they come from the selected group's directory, and the groups are kept in a local settings.dat
''' file instead of the signer_group table.
''' </summary>
Public Class MainForm

#Region "DOKUMENTI"
    Private CurrentGroupAlias As String = ""
    ''' <summary>
    ''' Table name used both to read groups for the navigation menu and to delete group rows by
    ''' guid.
    ''' </summary>
    Private CurrentGroupTable As String = "signer_group"
    ''' <summary>
    ''' Used in database mode to fill the group grid, and passed to CreateGridRow so it can fetch
    ''' the single inserted or edited row by guid.
    ''' </summary>
    Private CurrentGroupQuery As String = "SELECT * FROM signer_group"
    Private CurrentGroupWhere As String = ""
    Private CurrentGroupOrderBy As String = ""
    ''' <summary>
    ''' Folder-mode group list. LoadGroups fills it from settings.dat, it is bound directly to
    ''' GroupGrid, and SaveGroups writes it back after every add, edit or delete.
    ''' </summary>
    Private Groups As New List(Of GroupViewModel)

    ''' <summary>
    ''' Rebuilds DocumentGrid for the group selected in ONav, using either the database query or a
    ''' directory listing depending on the working mode. It does nothing until MainForm_Load has set
    ''' _Loaded, which happens only after the limit lookup has a value.
    ''' </summary>
    Private Sub GetDocumentList()
        Dim dt As DataTable = Nothing
        Dim SelectedGroup As GroupViewModel = Nothing

        Try
            If _Loaded = False Then Exit Sub

            SelectedGroup = GetSelectedGroup()
            ' GetGroupCount returns 0 while ONav is hidden. So with no groups the list is loaded
            ' unfiltered, but with groups present and none selected the grid is emptied instead.
            If GetGroupCount() > 0 AndAlso SelectedGroup Is Nothing Then
                DocumentGrid.DataSource = Nothing
                Exit Sub
            End If

            ' Called before loading so the algorithm, version and storage captions are current
            ' even if loading fails. It is called again afterwards to show the new row count.
            ShowInfo()

            If (Variables.Config.WorkingMode = Variables.WorkingModeType.LegalProfessionalMode) Then

                Dim LimitStr As String = ""
                ' EditValue is the id column of the lookup built in MainForm_Load. Any value up to
                ' 100000 adds a TOP clause, for example 500 gives " TOP 500 ", while the 10000000
                ' entry exceeds the threshold and leaves the query unlimited.
                Dim LimitValue As Integer = Limitator.EditValue

                If LimitValue <= 100000 Then LimitStr = " TOP " & LimitValue.ToString & " "

                ' Service part of the union (row_type 'S'). It takes queue entries that have an
                ' APPROVED property and a FILE property but no SIGN or SIGNED_FILE property, each
                ' at or above the entry's main_status_level (0 when null). CROSS APPLY produces
                ' one row per FILE property. The TOP clause sits in this SELECT only, so it caps
                ' service rows and not Files rows.
                Dim sql As String = "SELECT " & LimitStr & " pl.guid, pl.parent_guid, fil.file_name, k.spis, pl.property_type_guid, 'S' AS row_type" &
                                    " FROM Service_queue sq" &
                                    " INNER JOIN PropertyList pl ON sq.guid = pl.parent_guid" &
                                    " AND pl.property_name = 'APPROVED' AND pl.property_level>=ISNULL(sq.main_status_level, 0)" &
                                    " LEFT JOIN karton k ON sq.parent_guid = k.guid" &
                                    " CROSS APPLY (SELECT value_char AS file_name FROM PropertyList WHERE parent_guid = sq.guid AND property_name ='FILE' AND property_level>=ISNULL(sq.main_status_level,0)) fil" &
                                    " WHERE pl.parent_guid NOT IN (SELECT parent_guid FROM PropertyList WHERE property_name IN ('SIGN','SIGNED_FILE') AND property_level>=ISNULL(sq.main_status_level,0))" &
                                    " AND pl.parent_guid IN (SELECT parent_guid FROM PropertyList WHERE property_name ='FILE' AND property_level>=ISNULL(sq.main_status_level,0)) "
                If SelectedGroup IsNot Nothing Then
                    ' The group's Uvjet text is inserted verbatim as a WHERE condition over
                    ' karton, so it must be a valid SQL condition for that table.
                    sql += " AND sq.parent_guid IN (SELECT guid FROM karton WHERE " & SelectedGroup.Uvjet & ")"
                End If
                ' Appended before UNION ALL, so the status check and the group filter apply only
                ' to the service part.
                sql += " AND sq.status = 'APPROVED' "
                ' Files part (row_type 'F'): every Files row flagged for_sign = 1. file_name is
                ' built as folder plus backslash plus filename, so folder 'A' with 'x.pdf' gives
                ' 'A\x.pdf', and an empty folder gives just 'x.pdf'. property_type_guid is NULL
                ' here.
                sql += " UNION ALL " &
                       " SELECT" &
                       " f.guid" &
                       ", f.parent_guid" &
                       ", CASE WHEN ISNULL(f.folder,'')='' THEN '' ELSE f.folder + '\' END + ISNULL(f.filename,'')" &
                       ", k.spis" &
                       ", NULL" &
                       ", 'F'" &
                       "   FROM Files f" &
                       " LEFT JOIN Karton k ON f.parent_guid = k.guid" &
                       "  WHERE f.for_sign = 1 "
                dt = Variables.Common.GetDataTable(sql)
            Else
                ' Folder mode lists the top-level files of the group's FileDirectory, or the
                ' configured default when no group is selected. Subdirectories are not searched.
                Dim fileDirectory As String = Variables.Config.FileDirectory
                If SelectedGroup IsNot Nothing Then
                    fileDirectory = SelectedGroup.FileDirectory
                End If
                ' A missing directory shows a message and leaves the grid's previous contents in
                ' place.
                If System.IO.Directory.Exists(fileDirectory) = False Then
                    MsgBox("Folder " & fileDirectory & " ne postoji.")
                    Exit Sub
                End If

                ' This table has only a file_name column, holding full paths, so GetDocumentModel
                ' fills nothing but FileName for these rows.
                dt = New DataTable
                dt.Columns.Add("file_name")
                Dim dr As DataRow = Nothing
                Dim files() As String = System.IO.Directory.GetFiles(fileDirectory)
                For Each file As String In files
                    If System.IO.File.Exists(file) Then
                        dr = dt.NewRow()
                        dr.Item("file_name") = file
                        dt.Rows.Add(dr)
                    End If
                Next
            End If

            DocumentGrid.DataSource = dt

            ShowInfo()

        Catch ex As Exception
            Message(ex, True)
        End Try
    End Sub
#End Region

#Region "GRUPE"
    ''' <summary>
    ''' Backing field for GroupVisible. The form starts with it false.
    ''' </summary>
    Private _GroupVisible As Boolean = False

    ''' <summary>
    ''' The setter shows both split panels when true, or only Panel1 when false.
    ''' </summary>
    Private Property GroupVisible As Boolean
        Get
            Return _GroupVisible
        End Get
        Set(value As Boolean)
            _GroupVisible = value
            If _GroupVisible = True Then
                SplitCtrl.PanelVisibility = DevExpress.XtraEditors.SplitPanelVisibility.Both
            Else
                SplitCtrl.PanelVisibility = DevExpress.XtraEditors.SplitPanelVisibility.Panel1
            End If
        End Set
    End Property

    ''' <summary>
    ''' Refills GroupGrid. In folder mode it reloads Groups from settings.dat. In database mode it
    ''' runs CurrentGroupQuery. It does not rebuild the ONav menu.
    ''' </summary>
    Private Sub GroupList()
        Try
            If Variables.Config.WorkingMode = Variables.WorkingModeType.FolderMode Then
                LoadGroups()
                GroupGrid.DataSource = Groups
            Else
                Dim sql As String = CurrentGroupQuery
                GroupGrid.DataSource = Variables.Common.GetDataTable(sql)
            End If
        Catch ex As Exception
            Message(ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' Folder mode creates a model with a fresh Guid id and edits it in frmFileGroup, adding and
    ''' saving it only when the dialog returns OK. Database mode edits through frmGroup, where
    ''' EditRecord returns the new guid or an empty string on cancel. The new row is then pulled
    ''' into the grid and focused.
    ''' </summary>
    Private Sub GroupNew()
        Try
            If Variables.Config.WorkingMode = Variables.WorkingModeType.FolderMode Then
                Dim g As New GroupViewModel With {.Id = System.Guid.NewGuid.ToString}
                Dim f As New frmFileGroup
                f.Group = g

                If f.ShowDialog <> System.Windows.Forms.DialogResult.OK Then Exit Sub

                Groups.Add(g)
                SaveGroups()
                FillGroupsMenu()

                GroupView.RefreshData()

            Else
                Dim guid As String = EditRecord(New frmGroup, Nothing, Me)

                If guid <> "" Then

                    CreateGridRow(GroupGrid, Nothing, CurrentGroupQuery, guid, Variables.eActionMode.INSERT, CurrentGroupAlias)

                    GroupView.ClearSelection()

                    ' Row handle of the new record, found by its guid column so it can be focused.
                    Dim rowIx As Integer = GetGridViewRowIndex(GroupView, guid, "guid")

                    GroupView.FocusedRowHandle = rowIx
                    GroupView.Focus()

                    FillGroupsMenu()
                End If
            End If

        Catch ex As Exception
            Message(ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' Edits only the first selected row. In folder mode frmFileGroup changes the model object that
    ''' Groups already holds, so saving the list is enough. In database mode CreateGridRow with
    ''' UPDATE reloads the existing DataRow from the database.
    ''' </summary>
    Private Sub GroupEdit()
        Try

            If Variables.Config.WorkingMode = Variables.WorkingModeType.FolderMode Then
                If GroupView.SelectedRowsCount <= 0 Then Exit Sub

                Dim row As GroupViewModel = GroupView.GetRow(GroupView.GetSelectedRows(0))

                Dim f As New frmFileGroup
                f.Group = row

                If f.ShowDialog = System.Windows.Forms.DialogResult.OK Then
                    SaveGroups()
                    FillGroupsMenu()

                    GroupView.RefreshData()
                End If
            Else
                If GroupView.SelectedRowsCount <= 0 Then Exit Sub

                Dim row As DataRow = GroupView.GetDataRow(GroupView.GetSelectedRows(0))
                Dim guid As String = DBNullStr(row.Item("guid"))

                guid = EditRecord(New frmGroup, guid, Nothing)

                If guid <> "" Then

                    CreateGridRow(GroupGrid, row, CurrentGroupQuery, guid, Variables.eActionMode.UPDATE, CurrentGroupAlias)
                    GroupView.RefreshRow(GroupView.GetSelectedRows(0))
                    GroupView.SelectRow(GroupView.GetSelectedRows(0))

                    FillGroupsMenu()
                End If
            End If

        Catch ex As Exception
            Message(ex, True)
        End Try
    End Sub


    ''' <summary>
    ''' Asks for confirmation before deleting. Folder mode removes only the first selected group.
    ''' Database mode deletes every selected guid and stops at the first one whose DeleteDataRow
    ''' returns 0 or less, leaving the rest in place.
    ''' </summary>
    Private Sub GroupDelete()
        Try
            If GroupView.SelectedRowsCount <= 0 Then Exit Sub

            If MsgBox("OBRISATI OZNAČENU GRUPU?", MsgBoxStyle.YesNo) <> MsgBoxResult.Yes Then Exit Sub

            If Variables.Config.WorkingMode = Variables.WorkingModeType.FolderMode Then

                Dim row As GroupViewModel = GroupView.GetRow(GroupView.GetSelectedRows(0))

                Groups.Remove(row)
                SaveGroups()

                GroupView.RefreshData()
            Else
                Dim GuidList As String() = GetGridViewListArray(GroupView, "guid", True)
                Dim RowIx As Integer = 0

                For Each guid As String In GuidList
                    ' The handle is looked up again for each guid because every DeleteRow shifts
                    ' the handles of the rows after it.
                    RowIx = GetGridViewRowIndex(GroupView, guid, "guid")
                    If Variables.Common.DeleteDataRow(CurrentGroupTable, guid, "") <= 0 Then Exit Sub
                    GroupView.DeleteRow(RowIx)
                Next
            End If

            ' Rebuilds the menu after deletion. If the selected group was removed, FillGroupsMenu
            ' falls back to the first remaining item.
            FillGroupsMenu()

        Catch ex As Exception
            Message(ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' Enter edits the selected group and Delete removes it, the same actions as the menu items.
    ''' </summary>
    Private Sub GroupView_KeyDown(sender As Object, e As KeyEventArgs) Handles GroupView.KeyDown
        If e.KeyCode = Keys.Enter Then
            GroupEdit()
        End If

        If e.KeyCode = Keys.Delete Then
            GroupDelete()
        End If
    End Sub

    ''' <summary>
    ''' A left double-click edits the group under the selection.
    ''' </summary>
    Private Sub GroupView_MouseDown(sender As Object, e As MouseEventArgs) Handles GroupView.MouseDown
        If e.Button = MouseButtons.Left Then
            If e.Clicks = 2 Then
                GroupEdit()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the ONav items from Groups (folder mode) or from the group table, then restores the
    ''' previous selection by Id. If that fails it selects the first item. The bar is hidden while
    ''' rebuilding and shown again only when it has items, which is what GetGroupCount relies on.
    ''' </summary>
    Private Sub FillGroupsMenu()

        ' Captured before Items.Clear, because clearing drops the selection.
        Dim SelectedGroup As GroupViewModel = GetSelectedGroup()

        ONav.Visible = False
        ONav.Items.Clear()

        ' Only the database branch uses this query.
        Dim sql As String = "SELECT guid, naziv, uvjet FROM " & CurrentGroupTable & " ORDER BY naziv"
        Dim NavItem As DevExpress.XtraBars.Navigation.NavigationBarItem = Nothing
        Dim GroupModel As GroupViewModel = Nothing

        If Variables.Config.WorkingMode = Variables.WorkingModeType.FolderMode Then
            For Each GroupModel In Groups
                NavItem = New DevExpress.XtraBars.Navigation.NavigationBarItem
                NavItem.Tag = GroupModel
                ' Names longer than 20 characters are cut to their first 20 characters plus "...".
                ' A 25-character name therefore shows 20 characters and the ellipsis.
                NavItem.Text = Mid(GroupModel.naziv, 1, 20) & IIf(GroupModel.naziv.Length > 20, "...", "")
                NavItem.Visible = True
                ONav.Items.Add(NavItem)

            Next
        Else
            Dim DT As DataTable = Variables.Common.GetDataTable(sql)

            For Each row As DataRow In DT.Rows
                ' Database groups carry guid, naziv and uvjet. Uvjet is the condition
                ' GetDocumentList puts into its karton filter.
                GroupModel = New GroupViewModel(DBNullStr(row.Item("guid")),
                                                  DBNullStr(row.Item("naziv")),
                                                 DBNullStr(row.Item("uvjet")))

                NavItem = New DevExpress.XtraBars.Navigation.NavigationBarItem
                NavItem.Tag = GroupModel
                NavItem.Text = Mid(GroupModel.naziv, 1, 20) & IIf(GroupModel.naziv.Length > 20, "...", "")
                NavItem.Visible = True
                ONav.Items.Add(NavItem)

            Next
        End If

        If SelectedGroup IsNot Nothing Then
            Dim ItemRet As DevExpress.XtraBars.Navigation.NavigationBarItem
            For Each ItemRet In ONav.Items
                GroupModel = ItemRet.Tag
                ' Compared in upper case so the same guid matches regardless of letter case.
                ' LoadGroups gives folder groups new Ids on every load, so this match only works
                ' within one load.
                If GroupModel.Id.ToUpper.Equals(SelectedGroup.Id.ToUpper) Then
                    ONav.SelectedItem = ItemRet
                    Exit For
                End If
            Next
        End If

        ' Applies when nothing was selected before, or when the old selection no longer exists.
        If GetSelectedGroup() Is Nothing AndAlso ONav.Items.Count > 0 Then
            ONav.SelectedItem = ONav.Items(0)
        End If

        If ONav.Items.Count > 0 Then
            ONav.Visible = True
        End If

    End Sub

    ''' <summary>
    ''' Returns the Tag of the selected nav item as a GroupViewModel, or Nothing when there is no
    ''' selection or no Tag.
    ''' </summary>
    Private Function GetSelectedGroup() As GroupViewModel
        If ONav.SelectedItem Is Nothing OrElse ONav.SelectedItem.Tag Is Nothing Then
            Return Nothing
        Else
            Return ONav.SelectedItem.Tag
        End If
    End Function

    ''' <summary>
    ''' A hidden ONav counts as zero groups. FillGroupsMenu makes it visible only when it holds
    ''' items.
    ''' </summary>
    Private Function GetGroupCount() As Integer
        If ONav.Visible = False Then
            Return 0
        Else
            Return ONav.Items.Count
        End If
    End Function

    ''' <summary>
    ''' The document list is reloaded only when the new selection carries a group.
    ''' </summary>
    Private Sub ONav_SelectedItemChanged(sender As Object, e As DevExpress.XtraBars.Navigation.NavigationBarItemEventArgs) Handles ONav.SelectedItemChanged
        Dim SelectedGroup As GroupViewModel = GetSelectedGroup()
        If SelectedGroup IsNot Nothing Then
            GetDocumentList()
        End If
    End Sub

#End Region

#Region "MENU"
    Private Sub menu_group_add_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles menu_group_add.ItemClick
        GroupNew()
    End Sub

    Private Sub menu_group_edit_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles menu_group_edit.ItemClick
        GroupEdit()
    End Sub

    Private Sub menu_group_delete_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles menu_group_delete.ItemClick
        GroupDelete()
    End Sub

    ''' <summary>
    ''' Refreshes the group grid only. The ONav menu stays as it was.
    ''' </summary>
    Private Sub menu_group_refresh_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles menu_group_refresh.ItemClick
        GroupList()
    End Sub
#End Region

#Region "FORM"
    ''' <summary>
    ''' Set only at the end of MainForm_Load. GetDocumentList checks it so it does nothing earlier.
    ''' </summary>
    Private _Loaded As Boolean = False

    ''' <summary>
    ''' Reads settings.dat, one group per line in the form naziv|FileDirectory|SignedDirectory as
    ''' SaveGroups writes it. Lines with fewer than three fields are skipped, and fields beyond the
    ''' third are ignored. A '|' inside a name or path would split that line differently. Every
    ''' group gets a new Id on each load.
    ''' </summary>
    Private Sub LoadGroups()
        Groups.Clear()

        Dim filePath As String = System.IO.Path.Combine(Variables.Config.ApplicationSettingsDataPath, "settings.dat")

        If System.IO.Directory.Exists(Variables.Config.ApplicationSettingsDataPath) = False Then System.IO.Directory.CreateDirectory(Variables.Config.ApplicationSettingsDataPath)

        If System.IO.File.Exists(filePath) = True Then
            For Each linija As String In System.IO.File.ReadLines(filePath)
                Dim r As String() = linija.Split("|")
                If r.Length >= 3 Then
                    Groups.Add(New GroupViewModel(System.Guid.NewGuid.ToString,
                                                  r(0),
                                                  r(1),
                                                  r(2)))
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Rewrites settings.dat from the current Groups list, one line per group, creating the
    ''' settings directory if needed.
    ''' </summary>
    Private Sub SaveGroups()
        If Groups Is Nothing Then Exit Sub
        Dim filePath As String = System.IO.Path.Combine(Variables.Config.ApplicationSettingsDataPath, "settings.dat")

        If System.IO.Directory.Exists(Variables.Config.ApplicationSettingsDataPath) = False Then System.IO.Directory.CreateDirectory(Variables.Config.ApplicationSettingsDataPath)

        If System.IO.File.Exists(filePath) = True Then
            System.IO.File.Delete(filePath)
        End If

        Dim linije As String() = Nothing
        Dim idx As Integer = 0

        For Each r As GroupViewModel In Groups
            ' The array grows by one element per group, so its final length equals Groups.Count.
            ReDim Preserve linije(idx)
            linije(idx) = r.naziv & "|" & r.FileDirectory & "|" & r.SignedDirectory
            idx += 1
        Next

        ' An empty Groups list still produces an empty file, because WriteAllLines is given an
        ' empty array rather than Nothing.
        If linije Is Nothing Then linije = New String() {}

        System.IO.File.WriteAllLines(filePath, linije)
    End Sub


    ''' <summary>
    ''' The order matters. GroupList must run before FillGroupsMenu, because in folder mode it is
    ''' what loads Groups. _Loaded is set only after the limit has a value, so the first
    ''' GetDocumentList call here is the first one that actually loads data.
    ''' </summary>
    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try

            GroupVisible = False

            GroupList()
            FillGroupsMenu()

            If Variables.Config.WorkingMode <> Variables.WorkingModeType.LegalProfessionalMode Then
                SpisColumn.Visible = False
            End If

            Dim dt As New DataTable
            dt.Columns.Add("id", GetType(Integer))
            dt.Columns.Add("naziv", GetType(String))

            AddDataRow(dt, 100, "100")
            AddDataRow(dt, 500, "500")
            AddDataRow(dt, 1000, "1.000")
            AddDataRow(dt, 10000, "10.000")
            AddDataRow(dt, 100000, "100.000")
            ' 10000000 is above the 100000 threshold in GetDocumentList, so selecting it adds no
            ' TOP clause.
            AddDataRow(dt, 10000000, "Bez limita")

            Limitator.Properties.DataSource = dt

            ' The list starts limited to 100 service rows.
            Limitator.EditValue = 100

            _Loaded = True

            GetDocumentList()
        Catch ex As Exception
            Message(ex, True)
        End Try
    End Sub
#End Region

#Region "MENU"
    Private Sub menu_list_refresh_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles menu_list_refresh.ItemClick
        GetDocumentList()
    End Sub

    Private Sub menu_list_sign_selected_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles menu_list_sign_selected.ItemClick
        SignDocuments(True)
    End Sub

    Private Sub menu_list_sign_all_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles menu_list_sign_all.ItemClick
        SignDocuments(False)
    End Sub


    ''' <summary>
    ''' Builds models from the selected rows, or from every data row the view exposes. It prepares
    ''' local files and signs them all in one SDK call, then, only on success, finishes each
    ''' document. Folder mode signs in place into the group's signed directory. Database mode
    ''' downloads each file, signs it locally, uploads the result and records it in the database.
    ''' </summary>
    Private Sub SignDocuments(OnlySeleted As Boolean)
        Try
            If OnlySeleted = True AndAlso DocumentView.SelectedRowsCount <= 0 Then Exit Sub

            Dim DocumentList As New List(Of DocumentViewModel)
            Dim dr As DataRow = Nothing

            If OnlySeleted = True Then
                For Each rowIx As Integer In DocumentView.GetSelectedRows
                    dr = DocumentView.GetDataRow(rowIx)
                    DocumentList.Add(GetDocumentModel(dr))
                Next
            Else
                ' DataRowCount and handles 0 to count minus 1 cover the data rows currently in the
                ' view.
                For rowIx As Integer = 0 To DocumentView.DataRowCount - 1
                    dr = DocumentView.GetDataRow(rowIx)
                    DocumentList.Add(GetDocumentModel(dr))
                Next
            End If

            Dim files As String() = Nothing
            Dim idx As Integer = -1
            Dim fi As FileInfo = Nothing
            Dim relativePath As String = ""
            Dim localSignedDirectory As String = System.IO.Path.Combine(Variables.Config.UserDataPath, "signed")
            Dim signedFile As String = ""
            ' Folder mode replaces this configured default with the selected group's
            ' SignedDirectory.
            Dim SignedDirectory As String = Variables.Config.SignedDirectory
            Dim sql As String = ""

            If (Variables.Config.WorkingMode = Variables.WorkingModeType.FolderMode) Then
                'Za svaki folder postoji posebna grupa

                Dim SelectedGroup As GroupViewModel = Nothing
                SelectedGroup = GetSelectedGroup()
                If SelectedGroup IsNot Nothing Then
                    SignedDirectory = SelectedGroup.SignedDirectory
                End If

                If System.IO.Directory.Exists(SignedDirectory) = False Then
                    System.IO.Directory.CreateDirectory(SignedDirectory)
                End If
            Else
                If System.IO.Directory.Exists(localSignedDirectory) = False Then
                    System.IO.Directory.CreateDirectory(localSignedDirectory)
                End If

            End If

            For Each m As DocumentViewModel In DocumentList
                If (Variables.Config.WorkingMode = Variables.WorkingModeType.FolderMode) Then
                    ' In folder mode file_name is already a full path from Directory.GetFiles, so
                    ' nothing is downloaded.
                    m.LocalDocument = m.FileName
                    idx += 1
                    ReDim Preserve files(idx)
                    files(idx) = m.LocalDocument
                Else
                    If m.RowType = DocumentViewModel.RowTypeEnum.SERVICE Then
                        m.LocalDocument = FileSystem.mdlFileSystem.DownloadFileLocal("", m.FileName, relativePath, "")
                        ' An empty result means the download produced no local file. The document
                        ' is left out of the files array, and the finishing loop skips it too.
                        If m.LocalDocument = "" Then Continue For
                        fi = New FileInfo(m.LocalDocument)

                        ' Removes the extension and appends "_signed", so "ugovor.pdf" becomes
                        ' "ugovor_signed.pdf". This matches the "_signed" suffix passed to the
                        ' SDK. The upload then reads the file from a "signed" folder beside the
                        ' downloaded copy.
                        signedFile = Mid(fi.Name, 1, Len(fi.Name) - Len(fi.Extension)) & "_signed" & fi.Extension
                        m.LocalSignedDocument = System.IO.Path.Combine(fi.DirectoryName, "signed", signedFile)
                        m.RelativePath = relativePath
                        ' Service rows upload the signed copy under its "_signed" name.
                        m.SignedDocumentName = signedFile
                    Else
                        Dim FileExtension As String = System.IO.Path.GetExtension(m.FileName)
                        Dim FileName As String = System.IO.Path.GetFileNameWithoutExtension(m.FileName)
                        Dim Separator As String = "_"
                        ' The GUID suffix gives every download a distinct local name: "a.pdf"
                        ' becomes "a_<guid>.pdf", whose signed copy is "a_<guid>_signed.pdf".
                        Dim NewFileName As String = FileName & Separator & Guid.NewGuid.ToString & FileExtension

                        m.LocalDocument = FileSystem.mdlFileSystem.DownloadFileLocal("", m.FileName, relativePath, NewFileName)
                        If m.LocalDocument = "" Then Continue For
                        fi = New FileInfo(m.LocalDocument)

                        signedFile = Mid(fi.Name, 1, Len(fi.Name) - Len(fi.Extension)) & "_signed" & fi.Extension
                        m.LocalSignedDocument = System.IO.Path.Combine(fi.DirectoryName, "signed", signedFile)
                        m.RelativePath = relativePath
                        ' File rows upload the signed copy under the original file name instead.
                        m.SignedDocumentName = System.IO.Path.GetFileName(m.FileName)

                    End If

                    ' idx advances only for documents that reached this point, so the files array
                    ' has no empty slots.
                    idx += 1
                    If m.RowType = DocumentViewModel.RowTypeEnum.SERVICE Then
                        ReDim Preserve files(idx)
                        files(idx) = m.LocalDocument
                    Else
                        ReDim Preserve files(idx)
                        files(idx) = m.LocalDocument
                    End If
                End If
            Next

            Dim response As eOvrheSDK.eOvrheApiv2.ResponseData = Nothing
            If (Variables.Config.WorkingMode = Variables.WorkingModeType.FolderMode) Then
                ' Folder mode passes no suffix, so each signed file keeps its source name in
                ' SignedDirectory. The finishing loop depends on that.
                response = eOvrheSDK.eOvrheApiv2.Client.SignDocuments("", files, SignedDirectory, "test", "test", "", Variables.Config.CryptoAlgo, True)
            Else
                response = eOvrheSDK.eOvrheApiv2.Client.SignDocuments("", files, localSignedDirectory, "test", "test", "_signed", Variables.Config.CryptoAlgo, True)
            End If


            ' On failure, or a Nothing response, no file is deleted or recorded, and the list
            ' stays as it was.
            If response IsNot Nothing AndAlso response.success = True Then
                For Each m As DocumentViewModel In DocumentList
                    If (Variables.Config.WorkingMode = Variables.WorkingModeType.FolderMode) Then
                        fi = New FileInfo(m.LocalDocument)

                        ' The source file is deleted only when a signed file with the same name
                        ' exists in SignedDirectory.
                        If System.IO.File.Exists(System.IO.Path.Combine(SignedDirectory, fi.Name)) Then
                            System.IO.File.Delete(m.LocalDocument)
                        End If
                    Else
                        If m.LocalDocument = "" Then Continue For
                        ' Local copies are removed and the database is updated only after the
                        ' upload reports success.
                        If FileSystem.mdlFileSystem.FileUpload(m.RelativePath, m.SignedDocumentName, FileSystem.mdlFileSystem.ReadFile(m.LocalSignedDocument)) Then

                            System.IO.File.Delete(m.LocalSignedDocument)
                            System.IO.File.Delete(m.LocalDocument)

                            If m.RowType = DocumentViewModel.RowTypeEnum.SERVICE Then
                                Dim sqlParams As DatabaseLayerParameter() = Nothing
                                ' Adds a SIGNED_FILE property and a SIGN=true property under the
                                ' queue entry. These are the properties the list query's NOT IN
                                ' filter checks.
                                sql = "INSERT INTO PropertyList (property_name, parent_guid, value_type, value_char, property_type_guid) VALUES (@property_name, @parent_guid, @value_type, @value_char, @property_type_guid)"
                                AddDabaseLayerParameter(sqlParams, "property_name", DatabaseLayerDBType.VARCHAR, "SIGNED_FILE")
                                ' New Guid throws on an empty or malformed string. The outer Catch
                                ' then ends processing for all remaining documents.
                                AddDabaseLayerParameter(sqlParams, "parent_guid", DatabaseLayerDBType.GUID, New Guid(m.ParentGuid))
                                AddDabaseLayerParameter(sqlParams, "value_type", DatabaseLayerDBType.VARCHAR, "C")
                                AddDabaseLayerParameter(sqlParams, "value_char", DatabaseLayerDBType.VARCHAR, m.SignedDocumentPath)
                                AddDabaseLayerParameter(sqlParams, "property_type_guid", DatabaseLayerDBType.GUID, New Guid(m.PropertyTypeGuid))
                                Variables.Common.ExecuteSQL(sql, sqlParams)

                                sqlParams = Nothing
                                sql = "INSERT INTO PropertyList (property_name, parent_guid, value_type, value_bit, property_type_guid) VALUES (@property_name, @parent_guid, @value_type, @value_bit, @property_type_guid)"
                                AddDabaseLayerParameter(sqlParams, "property_name", DatabaseLayerDBType.VARCHAR, "SIGN")
                                AddDabaseLayerParameter(sqlParams, "parent_guid", DatabaseLayerDBType.GUID, New Guid(m.ParentGuid))
                                AddDabaseLayerParameter(sqlParams, "value_type", DatabaseLayerDBType.VARCHAR, "B")
                                AddDabaseLayerParameter(sqlParams, "value_bit", DatabaseLayerDBType.BOOLEAN, True)
                                AddDabaseLayerParameter(sqlParams, "property_type_guid", DatabaseLayerDBType.GUID, New Guid(m.PropertyTypeGuid))
                                Variables.Common.ExecuteSQL(sql, sqlParams)
                            Else
                                Dim sqlParams As DatabaseLayerParameter() = Nothing
                                ' Clears for_sign, which removes the row from the Files part of
                                ' the list query, and stamps the signing flag and date.
                                sql = "UPDATE FILES SET for_sign=0, signed=1, signed_date=GETDATE() WHERE guid = @guid"
                                AddDabaseLayerParameter(sqlParams, "guid", DatabaseLayerDBType.GUID, New Guid(m.Guid))
                                Variables.Common.ExecuteSQL(sql, sqlParams)
                            End If
                        End If
                    End If
                Next

                ' Reloads the list so that signed documents drop out.
                GetDocumentList()
            End If

        Catch ex As Exception
            Message(ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' Copies only the columns the row's table actually has, so a folder-mode row yields a model
    ''' with just FileName. A Nothing row returns Nothing. DBNullStr turns database nulls into
    ''' strings.
    ''' </summary>
    Private Function GetDocumentModel(row As DataRow) As DocumentViewModel
        If row Is Nothing Then
            Return Nothing
        Else
            Dim ret As New DocumentViewModel
            With ret
                If row.Table.Columns("guid") IsNot Nothing Then .Guid = DBNullStr(row.Item("guid"))
                If row.Table.Columns("parent_guid") IsNot Nothing Then .ParentGuid = DBNullStr(row.Item("parent_guid"))
                If row.Table.Columns("property_type_guid") IsNot Nothing Then .PropertyTypeGuid = DBNullStr(row.Item("property_type_guid"))
                If row.Table.Columns("file_name") IsNot Nothing Then .FileName = DBNullStr(row.Item("file_name"))
                If row.Table.Columns("spis") IsNot Nothing Then .Spis = DBNullStr(row.Item("spis"))
                ' Receives 'S' or 'F' from the row_type column of the union query.
                If row.Table.Columns("row_type") IsNot Nothing Then .SetRowType(DBNullStr(row.Item("row_type")))
            End With
            Return ret
        End If
    End Function


    Private Sub status_settings_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles status_settings.ItemClick
        ShowSettings()
    End Sub


    ''' <summary>
    ''' Refreshes the status bar captions. The document and selection counts are cleared first and
    ''' stay empty when the grid has no data source.
    ''' </summary>
    Private Sub ShowInfo()
        Dim DT As DataTable = Nothing

        Try
            Static_Info.Caption = ""
            Static_Selected_Info.Caption = ""

            Static_Algoritam.Caption = "Algoritam: " & Variables.Config.CryptoAlgo
            Static_Version.Caption = "Verzija: " & My.Application.Info.Version.ToString

            If Variables.Config.WorkingMode = Variables.WorkingModeType.FolderMode Then
                Static_FileSystem.Caption = "Lokalni folderi"
            Else

                ' Any file system model other than SOLRIFEN is labelled "LP Folder".
                Select Case Variables.Config.DatabaseServer.FileSystemModel
                    Case Variables.FileSystemModelType.SOLRIFEN
                        Static_FileSystem.Caption = "SOLRIFEN"
                    Case Else
                        Static_FileSystem.Caption = "LP Folder"
                End Select
            End If

            If DocumentGrid.DataSource Is Nothing Then Exit Sub
            ' The data source is always a DataTable, because GetDocumentList assigns nothing else.
            DT = DocumentGrid.DataSource
            Static_Info.Caption = "Dokumenata: " & DT.Rows.Count.ToString("d0")
            Static_Selected_Info.Caption = "Označenih: " & DocumentView.SelectedRowsCount.ToString("d0")

        Catch ex As Exception
            Message(ex, True)
        End Try

    End Sub


    ''' <summary>
    ''' Keeps the selected-document count in the status bar current.
    ''' </summary>
    Private Sub DocumentView_SelectionChanged(sender As Object, e As DevExpress.Data.SelectionChangedEventArgs) Handles DocumentView.SelectionChanged
        ShowInfo()
    End Sub

#End Region

    ''' <summary>
    ''' Shows or hides the group panel through the GroupVisible setter.
    ''' </summary>
    Private Sub pb_grupa_on_off_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles pb_grupa_on_off.ItemClick
        GroupVisible = Not GroupVisible
    End Sub

End Class
