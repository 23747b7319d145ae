// Stand-in for Excel (Microsoft.Office.Interop.Excel): there is no Office and no COM here.
// It keeps what it is told (cell values and formulas, fonts, fills, merges, charts) and writes on
// the console, one line each, what a user of Excel would see happen. It computes no formulas and
// writes no files.
using System;
using System.Collections.Generic;

namespace Microsoft.Office.Interop.Excel
{
    public enum XlChartType
    {
        xlArea = 1, xlLine = 4, xlPie = 5, xlColumnClustered = 51, xlBarClustered = 57,
        xl3DArea = -4098, xl3DLine = -4101
    }

    public class Application
    {
        private bool visible;

        public bool Visible
        {
            get { return visible; }
            set { visible = value; Console.WriteLine("Excel: " + (value ? "visible" : "hidden")); }
        }

        /// <summary>
        /// Always reports 10.0 here, while Excel reports the version that is actually running.
        /// </summary>
        public string Version { get { return "10.0"; } }
        public Workbooks Workbooks { get; } = new Workbooks();
        public Microsoft.Office.Core.Assistant Assistant { get; } = new Microsoft.Office.Core.Assistant();

        public void Quit()
        {
            Console.WriteLine("Excel: closed");
        }
    }

    public class ApplicationClass : Application { }

    public class Workbooks
    {
        private readonly List<Workbook> items = new List<Workbook>();

        /// <summary>
        /// The template argument is ignored here, so every workbook starts blank, where Excel would
        /// base it on the given template.
        /// </summary>
        public Workbook Add(object template)
        {
            var workbook = new Workbook("Cartel" + (items.Count + 1));
            items.Add(workbook);
            Console.WriteLine("Excel: workbook " + workbook.Name + " added");
            return workbook;
        }
    }

    public class Workbook
    {
        internal readonly string Name;

        internal Workbook(string name)
        {
            Name = name;
            // Always three sheets here, while Excel uses its SheetsInNewWorkbook setting.
            for (int i = 1; i <= 3; i++)
                Sheets.Items.Add(new Worksheet("Foglio" + i));
            Charts = new Charts(Sheets);
        }

        public Sheets Sheets { get; } = new Sheets();
        public Charts Charts { get; }

        public void SaveAs(object filename)
        {
            Console.WriteLine("Excel: workbook " + Name + " saved as " + filename);
        }
    }

    public class Sheets
    {
        internal readonly List<object> Items = new List<object>();

        public int Count { get { return Items.Count; } }
        /// <summary>
        /// Only numeric indexes work here: a sheet name, which Excel accepts, makes Convert.ToInt32
        /// throw.
        /// </summary>
        public object get_Item(object index) { return Items[Convert.ToInt32(index) - 1]; }
        [System.Runtime.CompilerServices.IndexerName("Sheet")]
        public object this[object index] { get { return get_Item(index); } }
    }

    public class Charts
    {
        private readonly Sheets sheets;

        internal Charts(Sheets sheets) { this.sheets = sheets; }

        // A chart sheet goes before the sheet "before", after the sheet "after", or first.
        public object Add(object before, object after, object count, object type)
        {
            // count and type are ignored here, so each call adds one chart of the default type,
            // where Excel adds count charts of the given type.
            int at = sheets.Items.IndexOf(after) + 1;
            if (sheets.Items.Contains(before))
                at = sheets.Items.IndexOf(before);
            var chart = new Chart("Grafico" + (sheets.Count + 1));
            sheets.Items.Insert(at, chart);
            Console.WriteLine("Excel: chart " + chart.Name + " added");
            return chart;
        }
    }

    public class Chart
    {
        private string name;
        private XlChartType chartType = XlChartType.xlColumnClustered;

        internal Chart(string name) { this.name = name; }

        public string Name
        {
            get { return name; }
            set { Console.WriteLine("Excel: chart " + name + " renamed " + value); name = value; }
        }

        public bool HasTitle { get; set; }
        public ChartTitle ChartTitle { get; } = new ChartTitle();

        public XlChartType ChartType
        {
            get { return chartType; }
            set { chartType = value; Console.WriteLine("Excel: chart " + name + " is " + value + ", title " + (HasTitle ? ChartTitle.Text : "none")); }
        }

        public void SetSourceData(Range source)
        {
            Console.WriteLine("Excel: chart " + name + " shows " + source.Address);
        }
    }

    public class ChartTitle
    {
        public string Text { get; set; }
    }

    public class Worksheet
    {
        internal readonly string Name;
        private readonly Dictionary<string, Range> ranges = new Dictionary<string, Range>();

        internal Worksheet(string name)
        {
            Name = name;
            Cells = new Range(this, 1, 1, 65536, 256);
        }

        public Range Cells { get; }

        public Range get_Range(object cell1, object cell2)
        {
            // cell1 must name a single cell here: an address such as "A1:B3", which Excel accepts,
            // makes int.Parse throw, and a Range object passed as cell1 fails the cast while as
            // cell2 it is ignored.
            int[] from = Parse((string)cell1);
            int[] to = cell2 is string ? Parse((string)cell2) : from;
            return Block(from[0], from[1], to[0], to[1]);
        }

        // The same block always comes back as the same Range, so what is set on it stays.
        internal Range Block(int row1, int column1, int row2, int column2)
        {
            string address = Range.Cell(row1, column1);
            if (row2 != row1 || column2 != column1)
                address += ":" + Range.Cell(row2, column2);
            Range range;
            if (!ranges.TryGetValue(address, out range))
                ranges[address] = range = new Range(this, row1, column1, row2, column2);
            return range;
        }

        // "C3" is row 3, column 3.
        private static int[] Parse(string cell)
        {
            int column = 0, i = 0;
            for (; i < cell.Length && char.IsLetter(cell[i]); i++)
                column = column * 26 + char.ToUpperInvariant(cell[i]) - 'A' + 1;
            return new[] { int.Parse(cell.Substring(i)), column };
        }
    }

    public class Range
    {
        private readonly Worksheet sheet;
        private readonly int row1, column1, row2, column2;
        private object value2;
        private string formula;

        internal Range(Worksheet sheet, int row1, int column1, int row2, int column2)
        {
            this.sheet = sheet;
            this.row1 = row1; this.column1 = column1; this.row2 = row2; this.column2 = column2;
            Font = new Font(this);
            Interior = new Interior(this);
        }

        internal string Address
        {
            get { return sheet.Name + "!" + Cell(row1, column1) + (row2 != row1 || column2 != column1 ? ":" + Cell(row2, column2) : ""); }
        }

        internal static string Cell(int row, int column)
        {
            string letters = "";
            for (; column > 0; column = (column - 1) / 26)
                letters = (char)('A' + (column - 1) % 26) + letters;
            return letters + row;
        }

        internal void Show(string what)
        {
            Console.WriteLine("Excel: " + Address + " " + what);
        }

        public object this[object row, object column]
        {
            get
            {
                int r = row1 + Convert.ToInt32(row) - 1, c = column1 + Convert.ToInt32(column) - 1;
                return sheet.Block(r, c, r, c);
            }
        }

        public Font Font { get; }
        public Interior Interior { get; }

        public object Value2
        {
            get { return value2; }
            set { value2 = value; formula = null; Show("= " + value); }
        }

        public void set_Value(object rangeValueDataType, object value) { Value2 = value; }

        public string Formula
        {
            get { return formula ?? Convert.ToString(value2); }
            set { formula = value; value2 = null; Show("formula " + value); }
        }

        public void Select() { Show("selected"); }

        /// <summary>
        /// across is ignored: the whole block is reported merged, where Excel with across true
        /// merges each row on its own.
        /// </summary>
        public void Merge(object across) { Show("merged"); }
    }

    public class Font
    {
        private readonly Range range;
        private bool bold;
        private object color = 0d;

        internal Font(Range range) { this.range = range; }

        public bool Bold
        {
            get { return bold; }
            set { bold = value; range.Show("font " + (value ? "bold" : "regular")); }
        }

        public object Color
        {
            get { return color; }
            set { color = value; range.Show("font colour " + value); }
        }
    }

    public class Interior
    {
        // Excel's default palette of 56 colours as RGB, by colour index.
        private static readonly int[] Palette =
        {
            0x000000, 0xFFFFFF, 0xFF0000, 0x00FF00, 0x0000FF, 0xFFFF00, 0xFF00FF, 0x00FFFF,
            0x800000, 0x008000, 0x000080, 0x808000, 0x800080, 0x008080, 0xC0C0C0, 0x808080,
            0x9999FF, 0x993366, 0xFFFFCC, 0xCCFFFF, 0x660066, 0xFF8080, 0x0066CC, 0xCCCCFF,
            0x000080, 0xFF00FF, 0xFFFF00, 0x00FFFF, 0x800080, 0x800000, 0x008080, 0x0000FF,
            0x00CCFF, 0xCCFFFF, 0xCCFFCC, 0xFFFF99, 0x99CCFF, 0xFF99CC, 0xCC99FF, 0xFFCC99,
            0x3366FF, 0x33CCCC, 0x99CC00, 0xFFCC00, 0xFF9900, 0xFF6600, 0x666699, 0x969696,
            0x003366, 0x339966, 0x003300, 0x333300, 0x993300, 0x993366, 0x333399, 0x333333
        };

        private readonly Range range;
        private object color = 16777215d;
        private object colorIndex = -4142;

        internal Interior(Range range) { this.range = range; }

        // Excel reports a colour as red + green * 256 + blue * 65536.
        public object Color
        {
            get { return color; }
            set { color = value; range.Show("fill colour " + value); }
        }

        public object ColorIndex
        {
            get { return colorIndex; }
            set
            {
                // Only indexes 1 to 56 work here; xlColorIndexNone or xlColorIndexAutomatic, which
                // Excel accepts, fall outside Palette and throw.
                int rgb = Palette[Convert.ToInt32(value) - 1];
                colorIndex = value;
                Color = (double)((rgb >> 16) | (rgb & 0xFF00) | ((rgb & 0xFF) << 16));
            }
        }
    }
}
