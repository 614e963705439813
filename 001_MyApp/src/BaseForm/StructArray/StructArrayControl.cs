using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using MyApp.FormConfig;

namespace MyApp.BaseForm.StructArray
{
    /// <summary>
    /// The grid of a struct array: one column per ASAP2 item of CurrentOptions.GridColumns, one row
    /// per element (GridRows). Matrix indices (row, col) start at 0; the grid indices of a cell edit
    /// request count the header row and column (matrix indices plus 1), a check box change gives
    /// the matrix indices.
    /// </summary>
    public class StructArrayControl : UserControl
    {
        public enum SelectionType { Measurements, Adjustables, Mixed }

        public delegate void MatrixContentChangedEventHandler(object sender);
        public delegate void CellContentChangedEventHandler(object sender, string content, int index);
        public event MatrixContentChangedEventHandler MatrixContentChanged;
        public event CellContentChangedEventHandler CellContentChanged;
        public event EventHandler<CheckboxCellChangedEventArgs> CheckboxCellChanged;
        public event EventHandler<GridCellModRequestedEventArgs> GridCellModRequested;

        public class CheckboxCellChangedEventArgs : EventArgs
        {
            public int GridRowIndex { get; set; }
            public int GridColIndex { get; set; }
            public bool IsChecked { get; set; }
        }

        public class GridCellModRequestedEventArgs : EventArgs
        {
            public int GridRowIndex { get; set; }
            public int GridColIndex { get; set; }
        }

        private readonly DataGridView _grid = new DataGridView
        {
            Dock = DockStyle.Fill, AllowUserToAddRows = false, AllowUserToDeleteRows = false, ReadOnly = true,
            RowHeadersWidth = 80, SelectionMode = DataGridViewSelectionMode.CellSelect
        };
        private bool _filling;

        public FormConfigStructArray.StructArrayOptions CurrentOptions { get; set; } = new FormConfigStructArray.StructArrayOptions();

        public StructArrayControl()
        {
            Controls.Add(_grid);
            _grid.CellDoubleClick += (s, e) =>
            {
                if (e.RowIndex < 0 || e.ColumnIndex < 0) return;
                if (CurrentOptions.GridColumns[e.ColumnIndex].ViewAsCheckbox)
                {
                    bool v = !(_grid[e.ColumnIndex, e.RowIndex].Value as bool? ?? false);
                    SetChecked(e.RowIndex, e.ColumnIndex, v);
                    CheckboxCellChanged?.Invoke(this, new CheckboxCellChangedEventArgs { GridRowIndex = e.RowIndex, GridColIndex = e.ColumnIndex, IsChecked = v });
                }
                else GridCellModRequested?.Invoke(this, new GridCellModRequestedEventArgs { GridRowIndex = e.RowIndex + 1, GridColIndex = e.ColumnIndex + 1 });
            };
            _grid.CellValueChanged += (s, e) =>
            {
                if (_filling || e.RowIndex < 0 || e.ColumnIndex < 0) return;
                CellContentChanged?.Invoke(this, Convert.ToString(_grid[e.ColumnIndex, e.RowIndex].Value), e.ColumnIndex);
                MatrixContentChanged?.Invoke(this);
            };
        }

        /// <summary>Builds columns and rows from CurrentOptions.</summary>
        public void Init()
        {
            _filling = true;
            _grid.Columns.Clear();
            _grid.Font = CurrentOptions.MatrixFont;
            _grid.ColumnHeadersDefaultCellStyle.Font = CurrentOptions.ColumnsHeaderFont;
            _grid.RowHeadersDefaultCellStyle.Font = CurrentOptions.RowsHeaderFont;
            foreach (var col in CurrentOptions.GridColumns)
            {
                DataGridViewColumn c = col.ViewAsCheckbox ? (DataGridViewColumn)new DataGridViewCheckBoxColumn() : new DataGridViewTextBoxColumn();
                c.HeaderText = col.Text;
                c.Width = Math.Max(20, (int)Math.Round(col.ColumnWidth));
                c.SortMode = DataGridViewColumnSortMode.NotSortable;
                _grid.Columns.Add(c);
            }
            _grid.Rows.Clear();
            if (_grid.Columns.Count > 0)
                foreach (var row in CurrentOptions.GridRows)
                    _grid.Rows[_grid.Rows.Add()].HeaderCell.Value = row.Text;
            _filling = false;
        }

        public SelectionType GetSelectionType
        {
            get
            {
                var types = _grid.SelectedCells.Cast<DataGridViewCell>().Select(c => CellType(c.RowIndex, c.ColumnIndex)).Distinct().ToList();
                return types.Count == 1 ? types[0] : SelectionType.Mixed;
            }
        }

        private SelectionType CellType(int row, int col)
        {
            var node = CurrentOptions.GridColumns[col].Node;
            return node != null && node.IsMeasurement ? SelectionType.Measurements : SelectionType.Adjustables;
        }

        /// <summary>Per matrix cell, the SelectionType of a selected cell, or -1.</summary>
        public int[,] GetSelectionMap()
        {
            var map = new int[CurrentOptions.GridRows.Count, CurrentOptions.GridColumns.Count];
            for (int r = 0; r < map.GetLength(0); r++)
                for (int c = 0; c < map.GetLength(1); c++)
                    map[r, c] = r < _grid.RowCount && c < _grid.ColumnCount && _grid[c, r].Selected ? (int)CellType(r, c) : -1;
            return map;
        }

        public Rectangle GetCellDisplayRectangle(int grid_col, int grid_row, bool cut_overflow)
            => _grid.GetCellDisplayRectangle(grid_col - 1, grid_row - 1, cut_overflow);

        public string GetValue(int row, int col) => Convert.ToString(_grid[col, row].Value);

        public void SetValue(int row, int col, string value)
        {
            if (row >= _grid.RowCount || col >= _grid.ColumnCount) return;
            _filling = true;
            if (CurrentOptions.GridColumns[col].ViewAsCheckbox) _grid[col, row].Value = value != "0" && value != "" ;
            else _grid[col, row].Value = value;
            _filling = false;
        }

        public void SetValue(int row, int col, string[] values) => SetValue(row, col, values == null || values.Length == 0 ? "" : values[0]);

        public void SetChecked(int row, int col, bool value)
        {
            if (row >= _grid.RowCount || col >= _grid.ColumnCount) return;
            _filling = true;
            _grid[col, row].Value = value;
            _filling = false;
        }

        public List<string> GetColHeaderText() => _grid.Columns.Cast<DataGridViewColumn>().Select(c => c.HeaderText).ToList();
        public void SetColHeaderText(List<string> texts)
        {
            for (int i = 0; i < texts.Count && i < _grid.ColumnCount; i++) _grid.Columns[i].HeaderText = texts[i];
        }

        public List<string> GetRowHeaderText() => _grid.Rows.Cast<DataGridViewRow>().Select(r => Convert.ToString(r.HeaderCell.Value)).ToList();
        public void SetRowHeaderText(List<string> texts)
        {
            for (int i = 0; i < texts.Count && i < _grid.RowCount; i++) _grid.Rows[i].HeaderCell.Value = texts[i];
        }

        /// <summary>Shades each column's cells from its back colour by value between the column's minimum and maximum.</summary>
        public void UpdateSfumatoBackColor()
        {
            for (int c = 0; c < _grid.ColumnCount; c++)
            {
                var col = CurrentOptions.GridColumns[c];
                var values = new double?[_grid.RowCount];
                for (int r = 0; r < _grid.RowCount; r++)
                    if (double.TryParse(GetValue(r, c), System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, out double v)) values[r] = v;
                var known = values.Where(v => v.HasValue).Select(v => v.Value).ToList();
                if (known.Count == 0) continue;
                double min = known.Min(), max = known.Max();
                for (int r = 0; r < _grid.RowCount; r++)
                {
                    double f = values[r].HasValue && max > min ? (values[r].Value - min) / (max - min) : 0;
                    int a = (int)(255 - 128 * f);
                    _grid[c, r].Style.BackColor = Color.FromArgb(a, a, 255);
                }
            }
        }
    }
}
