// Stand-in for DevExpress (no registry serves it): the grid that FormMain uses, over
// System.Windows.Forms. The main view lists the DataSource's rows; the level view below it lists
// the focused row's RelationName list. A RepositoryItemImageComboBox cell edits its field.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Windows.Forms;
using DevExpress.Data;
using DevExpress.XtraEditors.Repository;
using DevExpress.XtraGrid.Columns;
using DevExpress.XtraGrid.Views.Base;
using DevExpress.XtraGrid.Views.Grid;

namespace DevExpress.Data
{
    /// <summary>
    /// GridControl here is a SplitContainer, with the main view's DataGridView above and the first
    /// level's view below. The lower view shows only the focused row's detail list, whereas
    /// DevExpress nests each detail view under its master row. Each fill rebuilds the DataGridView
    /// columns from scratch.
    /// </summary>
    public enum ColumnSortOrder { None, Ascending, Descending }
}

namespace DevExpress.XtraGrid.Columns
{
    public class OptionsColumn
    {
        public bool AllowEdit { get; set; } = true;
    }

    public class GridColumn : Component
    {
        public string Name { get; set; }
        public string Caption { get; set; }
        public string FieldName { get; set; }
        public bool Visible { get; set; }
        public int VisibleIndex { get; set; }
        public RepositoryItem ColumnEdit { get; set; }
        public OptionsColumn OptionsColumn { get; } = new OptionsColumn();
    }

    public class GridColumnSortInfo
    {
        public GridColumnSortInfo(GridColumn column, ColumnSortOrder sortOrder)
        {
            Column = column;
            SortOrder = sortOrder;
        }

        public GridColumn Column { get; }
        public ColumnSortOrder SortOrder { get; }
    }
}

namespace DevExpress.XtraGrid.Views.Base
{
    public class BaseView : Component, ISupportInitialize
    {
        public string Name { get; set; }
        public GridControl GridControl { get; set; }

        public void BeginInit() { }
        public void EndInit() { }
    }
}

namespace DevExpress.XtraGrid.Views.Grid
{
    public enum DetailExpandButtonMode { Default, AlwaysEnabled, CheckDefaultDetail }

    public delegate void CustomRowCellEditEventHandler(object sender, CustomRowCellEditEventArgs e);

    public class CustomRowCellEditEventArgs : EventArgs
    {
        public CustomRowCellEditEventArgs(int rowHandle, GridColumn column, RepositoryItem repositoryItem)
        {
            RowHandle = rowHandle;
            Column = column;
            RepositoryItem = repositoryItem;
        }

        public int RowHandle { get; }
        public GridColumn Column { get; }
        public RepositoryItem RepositoryItem { get; set; }
    }

    public class OptionsBehavior
    {
        public bool AutoExpandAllGroups { get; set; }
        public bool Editable { get; set; } = true;
    }

    public class OptionsDetail
    {
        public bool EnableMasterViewMode { get; set; }
        public bool SmartDetailExpand { get; set; }
        public DetailExpandButtonMode SmartDetailExpandButtonMode { get; set; }
    }

    public class GridView : BaseView
    {
        private List<object> rows = new List<object>();
        private bool loading;

        public GridView()
        {
            Grid.CurrentCellDirtyStateChanged += (sender, e) => Grid.CommitEdit(DataGridViewDataErrorContexts.Commit);
            Grid.CellValueChanged += Grid_CellValueChanged;
        }

        internal DataGridView Grid { get; } = new DataGridView
        {
            Dock = DockStyle.Fill, AllowUserToAddRows = false, AllowUserToDeleteRows = false, RowHeadersVisible = false,
            SelectionMode = DataGridViewSelectionMode.FullRowSelect, MultiSelect = false, AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
        };

        public List<GridColumn> Columns { get; } = new List<GridColumn>();
        public List<GridColumnSortInfo> SortInfo { get; } = new List<GridColumnSortInfo>();
        /// <summary>
        /// GroupCount is stored but never used here; in DevExpress it groups rows by the first
        /// GroupCount columns of SortInfo.
        /// </summary>
        public int GroupCount { get; set; }
        public string ViewCaption { get; set; }
        public OptionsBehavior OptionsBehavior { get; } = new OptionsBehavior();
        public OptionsDetail OptionsDetail { get; } = new OptionsDetail();

        public event CustomRowCellEditEventHandler CustomRowCellEdit;

        public object GetFocusedRow() => Grid.CurrentRow == null ? null : rows[Grid.CurrentRow.Index];

        /// <summary>
        /// An out-of-range handle throws here, whereas DevExpress returns null for a handle with no
        /// row.
        /// </summary>
        public object GetRowCellValue(int rowHandle, string fieldName) => Value(rows[rowHandle], fieldName);

        /// <summary>
        /// Lists the rows, sorted by SortInfo (the first entry first), in the visible columns; keeps
        /// the focused position.
        /// </summary>
        internal void Show(IEnumerable items)
        {
            loading = true;
            int focused = Grid.CurrentRow?.Index ?? 0;
            rows = items?.Cast<object>().ToList() ?? new List<object>();
            foreach (var sort in Enumerable.Reverse(SortInfo).Where(x => x.SortOrder != ColumnSortOrder.None))
                rows = (sort.SortOrder == ColumnSortOrder.Ascending ? rows.OrderBy(x => Value(x, sort.Column.FieldName)) : rows.OrderByDescending(x => Value(x, sort.Column.FieldName))).ToList();

            var columns = Columns.Where(x => x.Visible).OrderBy(x => x.VisibleIndex).ToList();
            Grid.Rows.Clear();
            Grid.Columns.Clear();
            foreach (var column in columns)
            {
                var gridColumn = column.ColumnEdit is RepositoryItemImageComboBox ? new DataGridViewComboBoxColumn() : (DataGridViewColumn)new DataGridViewTextBoxColumn();
                gridColumn.Name = column.FieldName;
                gridColumn.HeaderText = column.Caption;
                gridColumn.Tag = column;
                gridColumn.ReadOnly = !OptionsBehavior.Editable || !column.OptionsColumn.AllowEdit;
                Grid.Columns.Add(gridColumn);
            }

            for (int row = 0; row < rows.Count; row++)
            {
                var cells = Grid.Rows[Grid.Rows.Add()].Cells;
                for (int i = 0; i < columns.Count; i++)
                {
                    var e = new CustomRowCellEditEventArgs(row, columns[i], columns[i].ColumnEdit);
                    CustomRowCellEdit?.Invoke(this, e);
                    var value = Value(rows[row], columns[i].FieldName);
                    if (e.RepositoryItem is RepositoryItemImageComboBox combo && cells[i] is DataGridViewComboBoxCell cell)
                    {
                        cell.Items.AddRange(combo.Items.Select(x => x.Description).ToArray());
                        cell.Value = combo.Items.FirstOrDefault(x => Equals(x.Value, value))?.Description;
                        cell.ReadOnly = combo.ReadOnly || cell.ReadOnly;
                        if (cell.ReadOnly)
                            cell.DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing;
                        cell.Tag = combo;
                    }
                    else
                    {
                        cells[i].Value = value;
                    }
                }
            }

            if (rows.Count > 0)
                Grid.CurrentCell = Grid.Rows[Math.Min(focused, rows.Count - 1)].Cells[0];
            loading = false;
        }

        private void Grid_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            var cell = Grid.Rows[e.RowIndex].Cells[e.ColumnIndex];
            if (loading || !(cell.Tag is RepositoryItemImageComboBox combo))
                return;

            var item = combo.Items.First(x => x.Description == (string)cell.Value);
            var names = ((GridColumn)Grid.Columns[e.ColumnIndex].Tag).FieldName.Split('.');
            var owner = Value(rows[e.RowIndex], string.Join(".", names.Take(names.Length - 1)));
            owner.GetType().GetProperty(names.Last()).SetValue(owner, item.Value);
        }

        /// <summary>
        /// The value of a field name, with dotted names such as UpdateNotificationInfo.Message
        /// followed through each property; an empty name gives the row itself.
        /// </summary>
        private static object Value(object row, string fieldName)
        {
            foreach (var name in fieldName.Split(new[] { '.' }, StringSplitOptions.RemoveEmptyEntries))
                row = row?.GetType().GetProperty(name)?.GetValue(row);
            return row;
        }
    }
}

namespace DevExpress.XtraGrid
{
    public class GridLevelNode
    {
        public BaseView LevelTemplate { get; set; }
        public string RelationName { get; set; }
    }

    public class GridLevelTree
    {
        public List<GridLevelNode> Nodes { get; } = new List<GridLevelNode>();
    }

    public class GridControl : SplitContainer, ISupportInitialize
    {
        /// <summary>
        /// Its own BindingContext from the start: under Mono, a combo box cell that creates one
        /// later rebinds the main view and moves its focused row.
        /// </summary>
        public GridControl()
        {
            Orientation = Orientation.Horizontal;
            BindingContext = new BindingContext();
        }

        /// <summary>
        /// DataSource is read only at EndInit, so setting it later changes nothing here, unlike
        /// DevExpress, which rebinds when DataSource changes.
        /// </summary>
        public object DataSource { get; set; }
        public BaseView MainView { get; set; }
        public object MenuManager { get; set; }
        public GridLevelTree LevelTree { get; } = new GridLevelTree();
        public List<RepositoryItem> RepositoryItems { get; } = new List<RepositoryItem>();
        public List<BaseView> ViewCollection { get; } = new List<BaseView>();

        private GridView Main => (GridView)MainView;
        private Action showLevel;

        public void BeginInit() { }

        /// <summary>
        /// Fills the level view again when the grid is shown: its editors may have got their items
        /// since the last fill.
        /// </summary>
        protected override void OnVisibleChanged(EventArgs e)
        {
            base.OnVisibleChanged(e);
            if (Visible)
                showLevel?.Invoke();
        }

        /// <summary>
        /// Puts the main view above and the level's view below, and follows the DataSource's
        /// changes and the main view's focused row.
        /// </summary>
        public void EndInit()
        {
            Panel1.Controls.Add(Main.Grid);
            var level = LevelTree.Nodes.FirstOrDefault();
            if (level != null)
            {
                var detail = (GridView)level.LevelTemplate;
                Panel2.Controls.Add(detail.Grid);
                showLevel = () =>
                {
                    var focused = Main.GetFocusedRow();
                    detail.Show((IEnumerable)focused?.GetType().GetProperty(level.RelationName).GetValue(focused));
                };
                Main.Grid.CurrentCellChanged += (sender, e) => showLevel();
            }

            if (DataSource is IBindingList list)
                list.ListChanged += (sender, e) => Main.Show(list);
            Main.Show(DataSource as IEnumerable);
        }
    }
}
