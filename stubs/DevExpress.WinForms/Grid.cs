// Stand-in for DevExpress WinForms (DevExpress.XtraGrid): GridControl hosts a System.Windows.Forms
// DataGridView; GridView/GridColumn describe its columns and read the rows of the bound list.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Linq;
using System.Windows.Forms;
using DevExpress.XtraGrid.Columns;
using DevExpress.XtraGrid.Views.Base;

namespace DevExpress.XtraGrid
{
    public class ViewRepositoryCollection : Collection<BaseView>
    {
        public void AddRange(BaseView[] views) { foreach (var view in views) Add(view); }
    }

    /// <summary>A control that shows its DataSource through its MainView in a DataGridView.</summary>
    public class GridControl : Control, ISupportInitialize
    {
        private BaseView _mainView;
        private object _dataSource;

        public GridControl()
        {
            Tabela = new DataGridView
            {
                Dock = DockStyle.Fill,
                AutoGenerateColumns = false,
                AllowUserToAddRows = false,
                AllowUserToDeleteRows = false,
                SelectionMode = DataGridViewSelectionMode.FullRowSelect,
                MultiSelect = false,
                RowHeadersVisible = false,
                ReadOnly = true
            };
            Controls.Add(Tabela);
        }

        internal DataGridView Tabela { get; }

        public ViewRepositoryCollection ViewCollection { get; } = new ViewRepositoryCollection();

        public BaseView MainView
        {
            get => _mainView;
            set
            {
                _mainView = value;
                if (value != null) value.GridControl = this;
                _mainView?.Preencher();
            }
        }

        public object DataSource
        {
            get => _dataSource;
            set { _dataSource = value; _mainView?.Preencher(); }
        }

        /// <summary>The rows of the DataSource, in order.</summary>
        internal IList Linhas => _dataSource as IList ?? (_dataSource as IEnumerable)?.Cast<object>().ToList() ?? (IList)new List<object>();

        public void BeginInit() { }
        public void EndInit() { }
    }
}

namespace DevExpress.XtraGrid.Views.Base
{
    public class BaseView : Component, ISupportInitialize
    {
        public GridControl GridControl { get; set; }
        public string Name { get; set; }

        internal virtual void Preencher() { }

        public void BeginInit() { }
        public void EndInit() { Preencher(); }
    }

    public class CustomColumnDisplayTextEventArgs : EventArgs
    {
        public CustomColumnDisplayTextEventArgs(GridColumn column, object value, string displayText)
        {
            Column = column;
            Value = value;
            DisplayText = displayText;
        }

        public GridColumn Column { get; }
        public object Value { get; }
        public string DisplayText { get; set; }
    }

    public delegate void CustomColumnDisplayTextEventHandler(object sender, CustomColumnDisplayTextEventArgs e);
}

namespace DevExpress.XtraGrid.Columns
{
    public class GridColumn
    {
        public string Caption { get; set; }
        public string FieldName { get; set; }
        public bool Visible { get; set; }
        public int Width { get; set; } = 75;
    }

    public class GridColumnCollection : Collection<GridColumn>
    {
        private readonly Action _alterada;
        internal GridColumnCollection(Action alterada) { _alterada = alterada; }

        protected override void InsertItem(int index, GridColumn item) { base.InsertItem(index, item); _alterada(); }
        protected override void ClearItems() { base.ClearItems(); _alterada(); }
    }
}

namespace DevExpress.XtraGrid.Views.Grid
{
    /// <summary>
    /// ShowGroupPanel and EnableMasterViewMode are only stored and change nothing here, so no group
    /// panel appears as it would in DevExpress; of these options only Editable is read, by
    /// Preencher.
    /// </summary>
    public class GridOptionsView { public bool ShowGroupPanel { get; set; } = true; }
    public class GridOptionsDetail { public bool EnableMasterViewMode { get; set; } = true; }
    public class GridOptionsBehavior { public bool Editable { get; set; } = true; }

    /// <summary>The columns of a GridControl and the rows of its DataSource, read by field name.</summary>
    public class GridView : BaseView
    {
        public GridView() { Columns = new GridColumnCollection(Preencher); }

        public GridColumnCollection Columns { get; }
        public GridOptionsView OptionsView { get; } = new GridOptionsView();
        public GridOptionsDetail OptionsDetail { get; } = new GridOptionsDetail();
        public GridOptionsBehavior OptionsBehavior { get; } = new GridOptionsBehavior();

        public event CustomColumnDisplayTextEventHandler CustomColumnDisplayText;

        private DataGridView Tabela => GridControl?.Tabela;

        public int RowCount => GridControl == null ? 0 : GridControl.Linhas.Count;

        public int SelectedRowsCount => GetSelectedRows().Length;

        /// <summary>One row is selected at a time: the focused one (the grid's current row).</summary>
        public int[] GetSelectedRows() =>
            Tabela?.CurrentRow == null ? new int[0] : new[] { Tabela.CurrentRow.Index };

        /// <summary>The value of the row's property named fieldName (Nothing when the row or property does not exist).</summary>
        public object GetRowCellValue(int rowHandle, string fieldName)
        {
            var linhas = GridControl?.Linhas;
            if (linhas == null || rowHandle < 0 || rowHandle >= linhas.Count || linhas[rowHandle] == null) return null;
            return TypeDescriptor.GetProperties(linhas[rowHandle])[fieldName]?.GetValue(linhas[rowHandle]);
        }

        /// <summary>Removes the row from the DataSource and from the grid.</summary>
        public void DeleteRow(int rowHandle)
        {
            var linhas = GridControl?.DataSource as IList;
            if (linhas == null || rowHandle < 0 || rowHandle >= linhas.Count) return;
            linhas.RemoveAt(rowHandle);
            Preencher();
        }

        /// <summary>
        /// The grid copies each cell's display text once per fill. Later changes to the bound
        /// objects show only after DataSource, MainView or Columns is set again or DeleteRow runs,
        /// unlike DevExpress, which reads the bound list as it draws.
        /// </summary>
        internal override void Preencher()
        {
            var tabela = Tabela;
            if (tabela == null || GridControl.MainView != this) return;
            tabela.ReadOnly = !OptionsBehavior.Editable;
            tabela.Rows.Clear();
            tabela.Columns.Clear();
            foreach (var coluna in Columns)
            {
                tabela.Columns.Add(new DataGridViewTextBoxColumn
                {
                    Name = coluna.FieldName,
                    HeaderText = coluna.Caption,
                    Visible = coluna.Visible,
                    Width = coluna.Width
                });
            }
            if (tabela.Columns.Count == 0) return;
            for (int linha = 0; linha < RowCount; linha++)
            {
                var textos = Columns.Select(coluna =>
                {
                    var valor = GetRowCellValue(linha, coluna.FieldName);
                    var args = new CustomColumnDisplayTextEventArgs(coluna, valor, Convert.ToString(valor));
                    CustomColumnDisplayText?.Invoke(this, args);
                    return (object)args.DisplayText;
                }).ToArray();
                tabela.Rows.Add(textos);
            }
        }
    }
}
