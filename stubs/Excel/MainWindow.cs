// Stands in for Excel's window, the add-in's start: opens CSV files as the sheets of a workbook,
// loads the add-in named on the command line, and shows the active sheet in a grid under a
// formula bar, with the add-in's ribbon buttons, its task panes and a strip of sheet tabs.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using AddinExpress.MSO;
using AddinExpress.XL;

namespace Excel
{
    static class Program
    {
        /// <summary>
        /// Excel.exe [--addin path/to/addin.dll] [file1.csv file2.csv ...]
        /// </summary>
        [STAThread]
        static void Main(string[] args)
        {
            var application = new Application();
            var workbook = application.Workbooks.Add();
            string addin = null;
            var files = new List<string>();
            for (int i = 0; i < args.Length; i++)
            {
                if (args[i] == "--addin" && i + 1 < args.Length)
                    addin = args[++i];
                else
                    files.Add(args[i]);
            }
            for (int i = 0; i < files.Count; i++)
            {
                var sheet = i == 0 ? workbook.Worksheets[1] : workbook.Worksheets.Add();
                sheet.Name = Path.GetFileNameWithoutExtension(files[i]);
                sheet.ReadCsv(files[i]);
            }
            workbook.ActiveSheet = workbook.Worksheets[1];
            // The window comes first, so the add-in starts on a thread with a synchronization
            // context.
            var window = new MainWindow(application);
            if (addin != null)
                application.LoadAddin(addin);
            System.Windows.Forms.Application.Run(window);
        }
    }

    class MainWindow : Form
    {
        readonly Application application;
        readonly ToolStrip ribbon = new ToolStrip();
        readonly ToolStrip tabs = new ToolStrip { Dock = DockStyle.Bottom };
        readonly TextBox formulaBar = new TextBox { Dock = DockStyle.Top };
        readonly DataGridView grid = new DataGridView { Dock = DockStyle.Fill, AllowUserToAddRows = false, AllowUserToDeleteRows = false, RowHeadersWidth = 60 };
        Worksheet sheet;

        internal MainWindow(Application application)
        {
            this.application = application;
            Text = application.ActiveWorkbook.Name + " - Excel";
            Size = new Size(1100, 700);
            Controls.AddRange(new Control[] { grid, formulaBar, ribbon, tabs });
            // A cell is edited as its formula and shows its value.
            grid.CellBeginEdit += (s, e) => grid[e.ColumnIndex, e.RowIndex].Value = Cell(grid[e.ColumnIndex, e.RowIndex]).Formula;
            grid.CellEndEdit += (s, e) => Cell(grid[e.ColumnIndex, e.RowIndex]).Formula = Convert.ToString(grid[e.ColumnIndex, e.RowIndex].Value);
            grid.CurrentCellChanged += (s, e) => formulaBar.Text = grid.CurrentCell == null ? "" : Cell(grid.CurrentCell).Formula;
            formulaBar.KeyDown += (s, e) =>
            {
                if (e.KeyCode == Keys.Enter && grid.CurrentCell != null)
                {
                    Cell(grid.CurrentCell).Formula = formulaBar.Text;
                    e.SuppressKeyPress = true;
                }
            };
            // What was typed, or changed by the add-in, is calculated once the window is idle.
            System.Windows.Forms.Application.Idle += (s, e) =>
            {
                if (application.Dirty)
                    application.Calculate();
            };
            application.Calculated += ShowSheet;
            CreateHandle();
            application.Window = this;
        }

        Range Cell(DataGridViewCell cell) => sheet.Cells[cell.RowIndex + 1, cell.ColumnIndex + 1];

        /// <summary>
        /// Offers the add-in modules' ribbon buttons and shows their task panes.
        /// </summary>
        protected override void OnShown(EventArgs e)
        {
            base.OnShown(e);
            foreach (var module in application.Modules)
            {
                foreach (var button in Application.Fields<ADXRibbonButton>(module))
                    ribbon.Items.Add(button.Caption, null, (s, a) => button.PerformClick());
                foreach (var manager in Application.Fields<ADXExcelTaskPanesManager>(module))
                    foreach (var item in manager.Items.Where(x => x.TaskPaneInstance != null))
                        Host(item);
            }
            // The sheet is first calculated once the add-in's panes are in place.
            application.Calculate();
            ShowSheet();
        }

        /// <summary>
        /// Docks the pane at its position beside the grid, in a panel with a close button, shown
        /// and hidden with the pane.
        /// </summary>
        void Host(ADXExcelTaskPanesCollectionItem item)
        {
            var pane = item.TaskPaneInstance;
            var panel = new Panel { Size = new Size(380, 260) };
            var splitter = new Splitter();
            var header = new Panel { Dock = DockStyle.Top, Height = 22 };
            var close = new Button { Text = "x", Dock = DockStyle.Right, Width = 24, FlatStyle = FlatStyle.Flat };
            close.Click += (s, e) => pane.RaiseADXCloseButtonClick(new ADXCloseButtonClickEventArgs());
            header.Controls.Add(new Label { Text = pane.Text, Dock = DockStyle.Fill, TextAlign = ContentAlignment.MiddleLeft });
            header.Controls.Add(close);
            pane.TopLevel = false;
            pane.FormBorderStyle = FormBorderStyle.None;
            pane.Dock = DockStyle.Fill;
            panel.Controls.Add(pane);
            panel.Controls.Add(header);
            Controls.Add(splitter);
            Controls.Add(panel);
            Controls.SetChildIndex(panel, 1);
            Controls.SetChildIndex(splitter, 1);
            var docks = new[] { DockStyle.Left, DockStyle.Top, DockStyle.Right, DockStyle.Bottom };
            Action place = () =>
            {
                panel.Dock = splitter.Dock = docks[(int)item.Position];
                panel.Size = new Size(380, 260);
            };
            bool open = false;
            // Under Mono a panel docked anew while hidden keeps a stale size: it is placed when
            // shown.
            item.PositionChanged += (s, e) =>
            {
                if (open)
                    place();
            };
            place();
            pane.VisibleChanged += (s, e) =>
            {
                // Inside the hidden panel the pane reads hidden, so a change there shows it.
                bool visible = panel.Visible ? pane.Visible : !open;
                if (visible == open)
                    return;
                open = visible;
                panel.Visible = splitter.Visible = visible;
                if (visible)
                {
                    place();
                    pane.RaiseADXAfterTaskPaneShow(new ADXAfterTaskPaneShowEventArgs());
                }
                else
                    pane.RaiseADXAfterTaskPaneHide(new ADXAfterTaskPaneHideEventArgs());
            };
            pane.Show();
        }

        /// <summary>
        /// Shows the active sheet's values and its tabs.
        /// </summary>
        void ShowSheet()
        {
            var workbook = application.ActiveWorkbook;
            sheet = workbook.ActiveSheet;
            tabs.Items.Clear();
            foreach (Worksheet ws in workbook.Worksheets)
            {
                var tab = new ToolStripButton(ws.Name) { Checked = ws == sheet };
                tab.Click += (s, e) =>
                {
                    workbook.ActiveSheet = ws;
                    ShowSheet();
                };
                tabs.Items.Add(tab);
            }
            grid.ColumnCount = Math.Max(26, sheet.Ranges.Values.Select(r => r.Column).DefaultIfEmpty().Max() + 2);
            grid.RowCount = Math.Max(50, sheet.Ranges.Values.Select(r => r.Row).DefaultIfEmpty().Max() + 5);
            foreach (DataGridViewColumn column in grid.Columns)
            {
                column.HeaderText = Range.ColumnName(column.Index + 1);
                column.SortMode = DataGridViewColumnSortMode.NotSortable;
            }
            foreach (DataGridViewRow row in grid.Rows)
            {
                row.HeaderCell.Value = (row.Index + 1).ToString();
                foreach (DataGridViewCell cell in row.Cells)
                    if (!cell.IsInEditMode)
                        cell.Value = sheet.Peek(cell.RowIndex + 1, cell.ColumnIndex + 1)?.Text;
            }
            if (grid.CurrentCell != null && !formulaBar.Focused)
                formulaBar.Text = Cell(grid.CurrentCell).Formula;
        }
    }
}
