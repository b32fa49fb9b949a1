<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MainForm
    Inherits DevExpress.XtraEditors.XtraForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MainForm))
        Me.BM = New DevExpress.XtraBars.BarManager(Me.components)
        Me.Bar1 = New DevExpress.XtraBars.Bar()
        Me.menu_group_add = New DevExpress.XtraBars.BarButtonItem()
        Me.menu_group_edit = New DevExpress.XtraBars.BarButtonItem()
        Me.menu_group_delete = New DevExpress.XtraBars.BarButtonItem()
        Me.menu_group_refresh = New DevExpress.XtraBars.BarButtonItem()
        Me.StandaloneBarDockControl2 = New DevExpress.XtraBars.StandaloneBarDockControl()
        Me.Bar4 = New DevExpress.XtraBars.Bar()
        Me.menu_list_sign_selected = New DevExpress.XtraBars.BarButtonItem()
        Me.menu_list_sign_all = New DevExpress.XtraBars.BarButtonItem()
        Me.menu_list_refresh = New DevExpress.XtraBars.BarButtonItem()
        Me.StandaloneBarDockControl1 = New DevExpress.XtraBars.StandaloneBarDockControl()
        Me.Bar3 = New DevExpress.XtraBars.Bar()
        Me.pb_grupa_on_off = New DevExpress.XtraBars.BarButtonItem()
        Me.status_settings = New DevExpress.XtraBars.BarButtonItem()
        Me.Static_Info = New DevExpress.XtraBars.BarStaticItem()
        Me.Static_Selected_Info = New DevExpress.XtraBars.BarStaticItem()
        Me.Static_Algoritam = New DevExpress.XtraBars.BarStaticItem()
        Me.Static_Version = New DevExpress.XtraBars.BarStaticItem()
        Me.barDockControlTop = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlBottom = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlLeft = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlRight = New DevExpress.XtraBars.BarDockControl()
        Me.SplitCtrl = New DevExpress.XtraEditors.SplitContainerControl()
        Me.GroupControl2 = New DevExpress.XtraEditors.GroupControl()
        Me.DocumentGrid = New DevExpress.XtraGrid.GridControl()
        Me.DocumentView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.SpisColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumn2 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.PanelControl1 = New DevExpress.XtraEditors.PanelControl()
        Me.Limitator = New DevExpress.XtraEditors.LookUpEdit()
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl()
        Me.ONav = New DevExpress.XtraBars.Navigation.OfficeNavigationBar()
        Me.NavigationBarItem2 = New DevExpress.XtraBars.Navigation.NavigationBarItem()
        Me.GCtrl = New DevExpress.XtraEditors.GroupControl()
        Me.GroupGrid = New DevExpress.XtraGrid.GridControl()
        Me.GroupView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.GridColumn3 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.Static_FileSystem = New DevExpress.XtraBars.BarStaticItem()
        CType(Me.BM, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SplitCtrl, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SplitCtrl.Panel1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitCtrl.Panel1.SuspendLayout()
        CType(Me.SplitCtrl.Panel2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitCtrl.Panel2.SuspendLayout()
        Me.SplitCtrl.SuspendLayout()
        CType(Me.GroupControl2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl2.SuspendLayout()
        CType(Me.DocumentGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DocumentView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelControl1.SuspendLayout()
        CType(Me.Limitator.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ONav, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GCtrl, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GCtrl.SuspendLayout()
        CType(Me.GroupGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'BM
        '
        Me.BM.Bars.AddRange(New DevExpress.XtraBars.Bar() {Me.Bar1, Me.Bar4, Me.Bar3})
        Me.BM.DockControls.Add(Me.barDockControlTop)
        Me.BM.DockControls.Add(Me.barDockControlBottom)
        Me.BM.DockControls.Add(Me.barDockControlLeft)
        Me.BM.DockControls.Add(Me.barDockControlRight)
        Me.BM.DockControls.Add(Me.StandaloneBarDockControl1)
        Me.BM.DockControls.Add(Me.StandaloneBarDockControl2)
        Me.BM.Form = Me
        Me.BM.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.menu_list_refresh, Me.menu_list_sign_selected, Me.menu_group_add, Me.menu_group_delete, Me.menu_group_refresh, Me.menu_group_edit, Me.status_settings, Me.menu_list_sign_all, Me.Static_Info, Me.Static_Selected_Info, Me.pb_grupa_on_off, Me.Static_Algoritam, Me.Static_Version, Me.Static_FileSystem})
        Me.BM.MaxItemId = 18
        Me.BM.StatusBar = Me.Bar3
        '
        'Bar1
        '
        Me.Bar1.BarName = "Tools"
        Me.Bar1.DockCol = 0
        Me.Bar1.DockRow = 0
        Me.Bar1.DockStyle = DevExpress.XtraBars.BarDockStyle.Standalone
        Me.Bar1.FloatLocation = New System.Drawing.Point(3094, 241)
        Me.Bar1.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.menu_group_add), New DevExpress.XtraBars.LinkPersistInfo(Me.menu_group_edit), New DevExpress.XtraBars.LinkPersistInfo(Me.menu_group_delete, True), New DevExpress.XtraBars.LinkPersistInfo(Me.menu_group_refresh, True)})
        Me.Bar1.OptionsBar.AllowQuickCustomization = False
        Me.Bar1.OptionsBar.DisableClose = True
        Me.Bar1.OptionsBar.DisableCustomization = True
        Me.Bar1.OptionsBar.DrawBorder = False
        Me.Bar1.OptionsBar.DrawDragBorder = False
        Me.Bar1.StandaloneBarDockControl = Me.StandaloneBarDockControl2
        Me.Bar1.Text = "Tools"
        '
        'menu_group_add
        '
        Me.menu_group_add.Caption = "Dodaj"
        Me.menu_group_add.Id = 4
        Me.menu_group_add.ImageOptions.Image = My.Resources.Resources.star_yellow_add_32
        Me.menu_group_add.Name = "menu_group_add"
        Me.menu_group_add.PaintStyle = DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph
        '
        'menu_group_edit
        '
        Me.menu_group_edit.Caption = "Izmjeni"
        Me.menu_group_edit.Id = 7
        Me.menu_group_edit.ImageOptions.Image = My.Resources.Resources.star_yellow_32
        Me.menu_group_edit.Name = "menu_group_edit"
        Me.menu_group_edit.PaintStyle = DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph
        '
        'menu_group_delete
        '
        Me.menu_group_delete.Caption = "Obriši"
        Me.menu_group_delete.Id = 5
        Me.menu_group_delete.ImageOptions.Image = My.Resources.Resources.star_yellow_delete_32
        Me.menu_group_delete.Name = "menu_group_delete"
        Me.menu_group_delete.PaintStyle = DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph
        '
        'menu_group_refresh
        '
        Me.menu_group_refresh.Caption = "Osvježi"
        Me.menu_group_refresh.Id = 6
        Me.menu_group_refresh.ImageOptions.Image = My.Resources.Resources.refresh_32
        Me.menu_group_refresh.Name = "menu_group_refresh"
        Me.menu_group_refresh.PaintStyle = DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph
        '
        'StandaloneBarDockControl2
        '
        Me.StandaloneBarDockControl2.AutoSize = True
        Me.StandaloneBarDockControl2.CausesValidation = False
        Me.StandaloneBarDockControl2.Dock = System.Windows.Forms.DockStyle.Top
        Me.StandaloneBarDockControl2.Location = New System.Drawing.Point(2, 23)
        Me.StandaloneBarDockControl2.Manager = Me.BM
        Me.StandaloneBarDockControl2.Name = "StandaloneBarDockControl2"
        Me.StandaloneBarDockControl2.Size = New System.Drawing.Size(359, 40)
        Me.StandaloneBarDockControl2.Text = "StandaloneBarDockControl2"
        '
        'Bar4
        '
        Me.Bar4.BarName = "Custom 5"
        Me.Bar4.DockCol = 0
        Me.Bar4.DockRow = 0
        Me.Bar4.DockStyle = DevExpress.XtraBars.BarDockStyle.Standalone
        Me.Bar4.FloatLocation = New System.Drawing.Point(2360, 252)
        Me.Bar4.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.menu_list_sign_selected), New DevExpress.XtraBars.LinkPersistInfo(Me.menu_list_sign_all), New DevExpress.XtraBars.LinkPersistInfo(Me.menu_list_refresh, True)})
        Me.Bar4.OptionsBar.AllowQuickCustomization = False
        Me.Bar4.OptionsBar.DisableClose = True
        Me.Bar4.OptionsBar.DisableCustomization = True
        Me.Bar4.OptionsBar.DrawBorder = False
        Me.Bar4.OptionsBar.DrawDragBorder = False
        Me.Bar4.OptionsBar.UseWholeRow = True
        Me.Bar4.StandaloneBarDockControl = Me.StandaloneBarDockControl1
        Me.Bar4.Text = "Custom 5"
        '
        'menu_list_sign_selected
        '
        Me.menu_list_sign_selected.Caption = "Potpiši označene"
        Me.menu_list_sign_selected.Id = 3
        Me.menu_list_sign_selected.ImageOptions.Image = My.Resources.Resources.note_edit_32
        Me.menu_list_sign_selected.Name = "menu_list_sign_selected"
        Me.menu_list_sign_selected.PaintStyle = DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph
        '
        'menu_list_sign_all
        '
        Me.menu_list_sign_all.Caption = "Potpiši sve"
        Me.menu_list_sign_all.Id = 9
        Me.menu_list_sign_all.ImageOptions.Image = My.Resources.Resources.note_edit_32
        Me.menu_list_sign_all.Name = "menu_list_sign_all"
        Me.menu_list_sign_all.PaintStyle = DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph
        '
        'menu_list_refresh
        '
        Me.menu_list_refresh.Caption = "Osvježi"
        Me.menu_list_refresh.Id = 2
        Me.menu_list_refresh.ImageOptions.Image = My.Resources.Resources.refresh_32
        Me.menu_list_refresh.Name = "menu_list_refresh"
        Me.menu_list_refresh.PaintStyle = DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph
        '
        'StandaloneBarDockControl1
        '
        Me.StandaloneBarDockControl1.AutoSize = True
        Me.StandaloneBarDockControl1.CausesValidation = False
        Me.StandaloneBarDockControl1.Dock = System.Windows.Forms.DockStyle.Top
        Me.StandaloneBarDockControl1.Location = New System.Drawing.Point(2, 70)
        Me.StandaloneBarDockControl1.Manager = Me.BM
        Me.StandaloneBarDockControl1.Name = "StandaloneBarDockControl1"
        Me.StandaloneBarDockControl1.Size = New System.Drawing.Size(586, 40)
        Me.StandaloneBarDockControl1.Text = "StandaloneBarDockControl1"
        '
        'Bar3
        '
        Me.Bar3.BarName = "StatusBar"
        Me.Bar3.CanDockStyle = DevExpress.XtraBars.BarCanDockStyle.Bottom
        Me.Bar3.DockCol = 0
        Me.Bar3.DockRow = 0
        Me.Bar3.DockStyle = DevExpress.XtraBars.BarDockStyle.Bottom
        Me.Bar3.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.pb_grupa_on_off), New DevExpress.XtraBars.LinkPersistInfo(Me.status_settings), New DevExpress.XtraBars.LinkPersistInfo(Me.Static_Info), New DevExpress.XtraBars.LinkPersistInfo(Me.Static_Selected_Info), New DevExpress.XtraBars.LinkPersistInfo(Me.Static_Algoritam), New DevExpress.XtraBars.LinkPersistInfo(Me.Static_Version), New DevExpress.XtraBars.LinkPersistInfo(Me.Static_FileSystem)})
        Me.Bar3.OptionsBar.AllowQuickCustomization = False
        Me.Bar3.OptionsBar.DrawDragBorder = False
        Me.Bar3.OptionsBar.UseWholeRow = True
        Me.Bar3.Text = "StatusBar"
        '
        'pb_grupa_on_off
        '
        Me.pb_grupa_on_off.Alignment = DevExpress.XtraBars.BarItemLinkAlignment.Right
        Me.pb_grupa_on_off.Caption = "Grupe"
        Me.pb_grupa_on_off.Id = 13
        Me.pb_grupa_on_off.Name = "pb_grupa_on_off"
        '
        'status_settings
        '
        Me.status_settings.Alignment = DevExpress.XtraBars.BarItemLinkAlignment.Right
        Me.status_settings.Caption = "Postavke"
        Me.status_settings.Id = 8
        Me.status_settings.ImageOptions.Image = My.Resources.Resources.gear_16
        Me.status_settings.Name = "status_settings"
        Me.status_settings.PaintStyle = DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph
        '
        'Static_Info
        '
        Me.Static_Info.Caption = "___"
        Me.Static_Info.Id = 11
        Me.Static_Info.Name = "Static_Info"
        '
        'Static_Selected_Info
        '
        Me.Static_Selected_Info.Caption = "___"
        Me.Static_Selected_Info.Id = 12
        Me.Static_Selected_Info.Name = "Static_Selected_Info"
        '
        'Static_Algoritam
        '
        Me.Static_Algoritam.Caption = "___"
        Me.Static_Algoritam.Id = 14
        Me.Static_Algoritam.Name = "Static_Algoritam"
        '
        'Static_Version
        '
        Me.Static_Version.Caption = "___"
        Me.Static_Version.Id = 15
        Me.Static_Version.Name = "Static_Version"
        '
        'barDockControlTop
        '
        Me.barDockControlTop.CausesValidation = False
        Me.barDockControlTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.barDockControlTop.Location = New System.Drawing.Point(5, 5)
        Me.barDockControlTop.Manager = Me.BM
        Me.barDockControlTop.Size = New System.Drawing.Size(963, 0)
        '
        'barDockControlBottom
        '
        Me.barDockControlBottom.CausesValidation = False
        Me.barDockControlBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.barDockControlBottom.Location = New System.Drawing.Point(5, 584)
        Me.barDockControlBottom.Manager = Me.BM
        Me.barDockControlBottom.Size = New System.Drawing.Size(963, 26)
        '
        'barDockControlLeft
        '
        Me.barDockControlLeft.CausesValidation = False
        Me.barDockControlLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me.barDockControlLeft.Location = New System.Drawing.Point(5, 5)
        Me.barDockControlLeft.Manager = Me.BM
        Me.barDockControlLeft.Size = New System.Drawing.Size(0, 579)
        '
        'barDockControlRight
        '
        Me.barDockControlRight.CausesValidation = False
        Me.barDockControlRight.Dock = System.Windows.Forms.DockStyle.Right
        Me.barDockControlRight.Location = New System.Drawing.Point(968, 5)
        Me.barDockControlRight.Manager = Me.BM
        Me.barDockControlRight.Size = New System.Drawing.Size(0, 579)
        '
        'SplitCtrl
        '
        Me.SplitCtrl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitCtrl.FixedPanel = DevExpress.XtraEditors.SplitFixedPanel.Panel2
        Me.SplitCtrl.Location = New System.Drawing.Point(5, 5)
        Me.SplitCtrl.Name = "SplitCtrl"
        '
        'SplitCtrl.Panel1
        '
        Me.SplitCtrl.Panel1.Controls.Add(Me.GroupControl2)
        Me.SplitCtrl.Panel1.Text = "Panel1"
        '
        'SplitCtrl.Panel2
        '
        Me.SplitCtrl.Panel2.Controls.Add(Me.GCtrl)
        Me.SplitCtrl.Panel2.Text = "Panel2"
        Me.SplitCtrl.Size = New System.Drawing.Size(963, 579)
        Me.SplitCtrl.SplitterPosition = 363
        Me.SplitCtrl.TabIndex = 4
        Me.SplitCtrl.Text = "SplitContainerControl1"
        '
        'GroupControl2
        '
        Me.GroupControl2.Controls.Add(Me.DocumentGrid)
        Me.GroupControl2.Controls.Add(Me.PanelControl1)
        Me.GroupControl2.Controls.Add(Me.StandaloneBarDockControl1)
        Me.GroupControl2.Controls.Add(Me.ONav)
        Me.GroupControl2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupControl2.Location = New System.Drawing.Point(0, 0)
        Me.GroupControl2.Name = "GroupControl2"
        Me.GroupControl2.Size = New System.Drawing.Size(590, 579)
        Me.GroupControl2.TabIndex = 3
        Me.GroupControl2.Text = "Dokumenti"
        '
        'DocumentGrid
        '
        Me.DocumentGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DocumentGrid.Location = New System.Drawing.Point(2, 138)
        Me.DocumentGrid.MainView = Me.DocumentView
        Me.DocumentGrid.MenuManager = Me.BM
        Me.DocumentGrid.Name = "DocumentGrid"
        Me.DocumentGrid.Size = New System.Drawing.Size(586, 439)
        Me.DocumentGrid.TabIndex = 1
        Me.DocumentGrid.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.DocumentView})
        '
        'DocumentView
        '
        Me.DocumentView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.SpisColumn, Me.GridColumn2})
        Me.DocumentView.GridControl = Me.DocumentGrid
        Me.DocumentView.Name = "DocumentView"
        Me.DocumentView.OptionsBehavior.Editable = False
        Me.DocumentView.OptionsCustomization.AllowFilter = False
        Me.DocumentView.OptionsCustomization.AllowGroup = False
        Me.DocumentView.OptionsFilter.AllowColumnMRUFilterList = False
        Me.DocumentView.OptionsFilter.AllowFilterEditor = False
        Me.DocumentView.OptionsNavigation.EnterMoveNextColumn = True
        Me.DocumentView.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.DocumentView.OptionsSelection.MultiSelect = True
        Me.DocumentView.OptionsSelection.UseIndicatorForSelection = False
        Me.DocumentView.OptionsView.EnableAppearanceEvenRow = True
        Me.DocumentView.OptionsView.EnableAppearanceOddRow = True
        Me.DocumentView.OptionsView.ShowGroupPanel = False
        '
        'SpisColumn
        '
        Me.SpisColumn.Caption = "Predmet"
        Me.SpisColumn.FieldName = "spis"
        Me.SpisColumn.Name = "SpisColumn"
        Me.SpisColumn.Visible = True
        Me.SpisColumn.VisibleIndex = 0
        Me.SpisColumn.Width = 155
        '
        'GridColumn2
        '
        Me.GridColumn2.Caption = "Dokument"
        Me.GridColumn2.FieldName = "file_name"
        Me.GridColumn2.Name = "GridColumn2"
        Me.GridColumn2.Visible = True
        Me.GridColumn2.VisibleIndex = 1
        Me.GridColumn2.Width = 564
        '
        'PanelControl1
        '
        Me.PanelControl1.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.PanelControl1.Controls.Add(Me.Limitator)
        Me.PanelControl1.Controls.Add(Me.LabelControl1)
        Me.PanelControl1.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelControl1.Location = New System.Drawing.Point(2, 110)
        Me.PanelControl1.Name = "PanelControl1"
        Me.PanelControl1.Size = New System.Drawing.Size(586, 28)
        Me.PanelControl1.TabIndex = 4
        '
        'Limitator
        '
        Me.Limitator.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Limitator.Location = New System.Drawing.Point(469, 4)
        Me.Limitator.MenuManager = Me.BM
        Me.Limitator.Name = "Limitator"
        Me.Limitator.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.Limitator.Properties.Columns.AddRange(New DevExpress.XtraEditors.Controls.LookUpColumnInfo() {New DevExpress.XtraEditors.Controls.LookUpColumnInfo("naziv", "naziv")})
        Me.Limitator.Properties.DisplayMember = "naziv"
        Me.Limitator.Properties.NullText = ""
        Me.Limitator.Properties.ShowFooter = False
        Me.Limitator.Properties.ShowHeader = False
        Me.Limitator.Properties.ValueMember = "id"
        Me.Limitator.Size = New System.Drawing.Size(114, 20)
        Me.Limitator.TabIndex = 3
        '
        'LabelControl1
        '
        Me.LabelControl1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelControl1.Location = New System.Drawing.Point(435, 7)
        Me.LabelControl1.Name = "LabelControl1"
        Me.LabelControl1.Size = New System.Drawing.Size(25, 13)
        Me.LabelControl1.TabIndex = 2
        Me.LabelControl1.Text = "Limit:"
        '
        'ONav
        '
        Me.ONav.CustomizationButtonVisibility = DevExpress.XtraBars.Navigation.CustomizationButtonVisibility.None
        Me.ONav.Dock = System.Windows.Forms.DockStyle.Top
        Me.ONav.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.ONav.Items.AddRange(New DevExpress.XtraBars.Navigation.NavigationBarItem() {Me.NavigationBarItem2})
        Me.ONav.Location = New System.Drawing.Point(2, 23)
        Me.ONav.Name = "ONav"
        Me.ONav.Size = New System.Drawing.Size(586, 47)
        Me.ONav.TabIndex = 3
        Me.ONav.Text = "OfficeNavigationBar1"
        Me.ONav.ViewMode = DevExpress.XtraBars.Navigation.OfficeNavigationBarViewMode.Popup
        Me.ONav.Visible = False
        '
        'NavigationBarItem2
        '
        Me.NavigationBarItem2.Name = "NavigationBarItem2"
        Me.NavigationBarItem2.Text = "Item2"
        '
        'GCtrl
        '
        Me.GCtrl.Controls.Add(Me.GroupGrid)
        Me.GCtrl.Controls.Add(Me.StandaloneBarDockControl2)
        Me.GCtrl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GCtrl.Location = New System.Drawing.Point(0, 0)
        Me.GCtrl.Name = "GCtrl"
        Me.GCtrl.Size = New System.Drawing.Size(363, 579)
        Me.GCtrl.TabIndex = 1
        Me.GCtrl.Text = "Grupe"
        '
        'GroupGrid
        '
        Me.GroupGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupGrid.Location = New System.Drawing.Point(2, 63)
        Me.GroupGrid.MainView = Me.GroupView
        Me.GroupGrid.MenuManager = Me.BM
        Me.GroupGrid.Name = "GroupGrid"
        Me.GroupGrid.Size = New System.Drawing.Size(359, 514)
        Me.GroupGrid.TabIndex = 2
        Me.GroupGrid.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GroupView})
        '
        'GroupView
        '
        Me.GroupView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.GridColumn3})
        Me.GroupView.GridControl = Me.GroupGrid
        Me.GroupView.Name = "GroupView"
        Me.GroupView.OptionsBehavior.Editable = False
        Me.GroupView.OptionsCustomization.AllowFilter = False
        Me.GroupView.OptionsCustomization.AllowGroup = False
        Me.GroupView.OptionsFilter.AllowColumnMRUFilterList = False
        Me.GroupView.OptionsFilter.AllowFilterEditor = False
        Me.GroupView.OptionsNavigation.EnterMoveNextColumn = True
        Me.GroupView.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.GroupView.OptionsView.EnableAppearanceEvenRow = True
        Me.GroupView.OptionsView.EnableAppearanceOddRow = True
        Me.GroupView.OptionsView.ShowGroupPanel = False
        '
        'GridColumn3
        '
        Me.GridColumn3.Caption = "Grupa"
        Me.GridColumn3.FieldName = "naziv"
        Me.GridColumn3.Name = "GridColumn3"
        Me.GridColumn3.Visible = True
        Me.GridColumn3.VisibleIndex = 0
        Me.GridColumn3.Width = 155
        '
        'Static_FileSystem
        '
        Me.Static_FileSystem.Caption = "___"
        Me.Static_FileSystem.Id = 17
        Me.Static_FileSystem.Name = "Static_FileSystem"
        '
        'MainForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(973, 615)
        Me.Controls.Add(Me.SplitCtrl)
        Me.Controls.Add(Me.barDockControlLeft)
        Me.Controls.Add(Me.barDockControlRight)
        Me.Controls.Add(Me.barDockControlBottom)
        Me.Controls.Add(Me.barDockControlTop)
        Me.IconOptions.Icon = CType(resources.GetObject("MainForm.IconOptions.Icon"), System.Drawing.Icon)
        Me.Name = "MainForm"
        Me.Padding = New System.Windows.Forms.Padding(5)
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Document Sign Tool"
        CType(Me.BM, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SplitCtrl.Panel1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitCtrl.Panel1.ResumeLayout(False)
        CType(Me.SplitCtrl.Panel2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitCtrl.Panel2.ResumeLayout(False)
        CType(Me.SplitCtrl, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitCtrl.ResumeLayout(False)
        CType(Me.GroupControl2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl2.ResumeLayout(False)
        Me.GroupControl2.PerformLayout()
        CType(Me.DocumentGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DocumentView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelControl1.ResumeLayout(False)
        Me.PanelControl1.PerformLayout()
        CType(Me.Limitator.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ONav, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GCtrl, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GCtrl.ResumeLayout(False)
        Me.GCtrl.PerformLayout()
        CType(Me.GroupGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents BM As DevExpress.XtraBars.BarManager
    Friend WithEvents Bar1 As DevExpress.XtraBars.Bar
    Friend WithEvents barDockControlTop As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlBottom As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlLeft As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlRight As DevExpress.XtraBars.BarDockControl
    Friend WithEvents StandaloneBarDockControl1 As DevExpress.XtraBars.StandaloneBarDockControl
    Friend WithEvents StandaloneBarDockControl2 As DevExpress.XtraBars.StandaloneBarDockControl
    Friend WithEvents SplitCtrl As DevExpress.XtraEditors.SplitContainerControl
    Friend WithEvents menu_group_add As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents menu_group_delete As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents menu_group_refresh As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents menu_group_edit As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents Bar4 As DevExpress.XtraBars.Bar
    Friend WithEvents menu_list_refresh As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents menu_list_sign_selected As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents DocumentGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents DocumentView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents GCtrl As DevExpress.XtraEditors.GroupControl
    Friend WithEvents Bar3 As DevExpress.XtraBars.Bar
    Friend WithEvents status_settings As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents GroupControl2 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents SpisColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumn2 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GroupGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents GroupView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents GridColumn3 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents menu_list_sign_all As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents ONav As DevExpress.XtraBars.Navigation.OfficeNavigationBar
    Friend WithEvents NavigationBarItem2 As DevExpress.XtraBars.Navigation.NavigationBarItem
    Friend WithEvents Static_Info As DevExpress.XtraBars.BarStaticItem
    Friend WithEvents Static_Selected_Info As DevExpress.XtraBars.BarStaticItem
    Friend WithEvents pb_grupa_on_off As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents Static_Algoritam As DevExpress.XtraBars.BarStaticItem
    Friend WithEvents Static_Version As DevExpress.XtraBars.BarStaticItem
    Friend WithEvents PanelControl1 As DevExpress.XtraEditors.PanelControl
    Friend WithEvents LabelControl1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Limitator As DevExpress.XtraEditors.LookUpEdit
    Friend WithEvents Static_FileSystem As DevExpress.XtraBars.BarStaticItem
End Class
