// Stand-in for DevExpress's WinForms controls (no registry serves them): DevExpress.XtraGrid, the
// grids of LegalDocumentSign's main window. GridControl shows its DataSource (a DataTable or a
// list) through its GridView in a DataGridView; a row handle is the row's index in the view.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Linq;
using System.Windows.Forms;
using DevExpress.Utils;
using DevExpress.XtraGrid.Columns;
using DevExpress.XtraGrid.Views.Base;

namespace DevExpress.XtraGrid.Columns
{
    public class GridColumn : Component
    {
        private bool visible;
        internal event Action VisibleChanged;

        public string Caption { get; set; }
        public string FieldName { get; set; }
        public string Name { get; set; }
        /// <summary>A column set not visible leaves its view at once.</summary>
        public bool Visible { get => visible; set { visible = value; VisibleChanged?.Invoke(); } }
        public int VisibleIndex { get; set; } = -1;
        public int Width { get; set; } = 75;
    }
}

namespace DevExpress.XtraGrid
{
    public class GridControl : Control, ISupportInitialize
    {
        private object dataSource;
        private BaseView mainView;

        /// <summary>A DataTable's row changes show at once, as the source tells of them.</summary>
        public object DataSource
        {
            get => dataSource;
            set
            {
                // Only RowChanged and RowDeleted are heard. DataTable.Clear raises neither, and a
                // list's own changes raise nothing here, so both leave the grid stale until
                // RefreshData. DevExpress follows a cleared table and an IBindingList at once.
                if (dataSource is DataTable old) { old.RowChanged -= SourceChanged; old.RowDeleted -= SourceChanged; }
                dataSource = value;
                if (value is DataTable table) { table.RowChanged += SourceChanged; table.RowDeleted += SourceChanged; }
                mainView?.RefreshData();
            }
        }

        private void SourceChanged(object sender, DataRowChangeEventArgs e) => mainView?.RefreshData();

        public BaseView MainView
        {
            get => mainView;
            set { mainView = value; value.GridControl = this; }
        }

        public object MenuManager { get; set; }
        public ItemCollection<BaseView> ViewCollection { get; } = new ItemCollection<BaseView>();

        public void BeginInit() { }
        public void EndInit() => mainView?.RefreshData();
    }
}

namespace DevExpress.XtraGrid.Views.Base
{
    public abstract class BaseView : Component, ISupportInitialize
    {
        private GridControl gridControl;

        public string Name { get; set; }

        public GridControl GridControl
        {
            get => gridControl;
            set { if (gridControl == value) return; gridControl = value; Attach(value); }
        }

        internal abstract void Attach(GridControl grid);
        public abstract void RefreshData();
        public void BeginInit() { }
        public void EndInit() { }
    }
}

namespace DevExpress.XtraGrid.Views.Grid
{
    /// <summary>
    /// Editable is kept and not applied: the DataGridView underneath is always read-only, while
    /// DevExpress lets cells be edited when this is true.
    /// </summary>
    public class OptionsBehavior { public bool Editable { get; set; } = true; }
    /// <summary>
    /// These filter, grouping, navigation and view options are kept and not applied, so the grid
    /// has no filter row, group panel or alternating row colours.
    /// </summary>
    public class OptionsCustomization { public bool AllowFilter { get; set; } public bool AllowGroup { get; set; } }
    public class OptionsFilter { public bool AllowColumnMRUFilterList { get; set; } public bool AllowFilterEditor { get; set; } }
    public class OptionsNavigation { public bool EnterMoveNextColumn { get; set; } }
    public class OptionsView { public bool EnableAppearanceEvenRow { get; set; } public bool EnableAppearanceOddRow { get; set; } public bool ShowGroupPanel { get; set; } }

    public class OptionsSelection
    {
        internal event Action Changed;
        private bool multiSelect;
        public bool MultiSelect { get => multiSelect; set { multiSelect = value; Changed?.Invoke(); } }
        public bool EnableAppearanceFocusedCell { get; set; }
        public bool UseIndicatorForSelection { get; set; }
    }

    /// <summary>The rows of its GridControl's DataSource in its visible columns, with selection and focus.</summary>
    public class GridView : BaseView
    {
        private readonly DataGridView table = new DataGridView
        {
            Dock = DockStyle.Fill, ReadOnly = true, AllowUserToAddRows = false, AllowUserToDeleteRows = false,
            SelectionMode = DataGridViewSelectionMode.FullRowSelect, RowHeadersVisible = false, MultiSelect = false
        };
        private List<object> rows = new List<object>();
        private bool filling;

        public GridView()
        {
            OptionsSelection.Changed += () => table.MultiSelect = OptionsSelection.MultiSelect;
            Columns.Changed += () => { foreach (var column in Columns) { column.VisibleChanged -= RefreshData; column.VisibleChanged += RefreshData; } };
            table.SelectionChanged += (s, e) => { if (!filling) SelectionChanged?.Invoke(this, new Data.SelectionChangedEventArgs()); };
            table.KeyDown += (s, e) => KeyDown?.Invoke(this, e);
            table.MouseDown += (s, e) => MouseDown?.Invoke(this, e);
            // A double click is passed on as a two-click MouseDown at position 0,0. Handlers that
            // look up the row under the mouse see the top-left corner, not the clicked cell that
            // DevExpress reports.
            table.CellDoubleClick += (s, e) => MouseDown?.Invoke(this, new MouseEventArgs(MouseButtons.Left, 2, 0, 0, 0));
        }

        public ItemCollection<GridColumn> Columns { get; } = new ItemCollection<GridColumn>();
        public OptionsBehavior OptionsBehavior { get; } = new OptionsBehavior();
        public OptionsCustomization OptionsCustomization { get; } = new OptionsCustomization();
        public OptionsFilter OptionsFilter { get; } = new OptionsFilter();
        public OptionsNavigation OptionsNavigation { get; } = new OptionsNavigation();
        public OptionsSelection OptionsSelection { get; } = new OptionsSelection();
        public OptionsView OptionsView { get; } = new OptionsView();

        public event Data.SelectionChangedEventHandler SelectionChanged;
        public event KeyEventHandler KeyDown;
        public event MouseEventHandler MouseDown;

        public int RowCount => rows.Count;
        public int DataRowCount => rows.Count;
        public bool IsDataRow(int rowHandle) => rowHandle >= 0 && rowHandle < rows.Count;
        public int SelectedRowsCount => table.SelectedRows.Count;
        public int[] GetSelectedRows() => table.SelectedRows.Cast<DataGridViewRow>().Select(r => r.Index).OrderBy(i => i).ToArray();

        /// <summary>The row's DataRow when the source is a table, else Nothing.</summary>
        public DataRow GetDataRow(int rowHandle) => IsDataRow(rowHandle) ? (rows[rowHandle] as DataRow) : null;

        /// <summary>The source's item: a DataRowView for a table, the object itself for a list.</summary>
        public object GetRow(int rowHandle) => !IsDataRow(rowHandle) ? null : rows[rowHandle] is DataRow row ? row.Table.DefaultView.Cast<DataRowView>().FirstOrDefault(v => v.Row == row) : rows[rowHandle];

        public int FocusedRowHandle
        {
            get => table.CurrentRow?.Index ?? -1;
            set
            {
                if (!IsDataRow(value)) return;
                table.CurrentCell = table.Rows[value].Cells.Cast<DataGridViewCell>().FirstOrDefault(c => c.Visible);
                table.Rows[value].Selected = true;
            }
        }

        public void ClearSelection() => table.ClearSelection();
        public void SelectRow(int rowHandle) { if (IsDataRow(rowHandle)) table.Rows[rowHandle].Selected = true; }
        public void Focus() => table.Focus();

        public void RefreshRow(int rowHandle)
        {
            if (IsDataRow(rowHandle)) table.Rows[rowHandle].SetValues(Values(rows[rowHandle]));
        }

        public void DeleteRow(int rowHandle)
        {
            if (!IsDataRow(rowHandle)) return;
            if (rows[rowHandle] is DataRow row) row.Delete();
            else (GridControl.DataSource as IList)?.Remove(rows[rowHandle]);
            RefreshData();
        }

        public override void RefreshData()
        {
            var source = GridControl?.DataSource;
            rows = source is DataTable dt ? dt.Rows.Cast<DataRow>().Where(r => r.RowState != DataRowState.Deleted).Cast<object>().ToList()
                : source is IEnumerable list && !(source is string) ? list.Cast<object>().ToList() : new List<object>();
            var selected = GetSelectedRows();
            filling = true;
            try
            {
                table.Columns.Clear();
                foreach (var column in VisibleColumns())
                    table.Columns.Add(new DataGridViewTextBoxColumn { Name = column.FieldName, HeaderText = column.Caption, Width = column.Width });
                table.Rows.Clear();
                foreach (var row in rows) table.Rows.Add(Values(row));
                table.ClearSelection();
                foreach (var index in selected.Where(IsDataRow)) table.Rows[index].Selected = true;
            }
            finally { filling = false; }
            SelectionChanged?.Invoke(this, new Data.SelectionChangedEventArgs());
        }

        internal override void Attach(GridControl grid)
        {
            grid.Controls.Add(table);
            RefreshData();
        }

        private IEnumerable<GridColumn> VisibleColumns() => Columns.Where(c => c.Visible && c.VisibleIndex >= 0).OrderBy(c => c.VisibleIndex);

        private object[] Values(object row) => VisibleColumns().Select(c => Field(row, c.FieldName)).ToArray();

        private static object Field(object row, string name)
        {
            if (row is DataRow dataRow) return dataRow.Table.Columns.Contains(name) ? dataRow[name] : null;
            var type = row.GetType();
            return type.GetProperty(name)?.GetValue(row) ?? type.GetField(name)?.GetValue(row);
        }
    }
}
