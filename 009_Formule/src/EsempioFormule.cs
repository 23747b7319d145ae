/*
 * Drives Excel through COM interop: it opens a visible Excel with a new workbook, fills A1:A9 of
 * the first sheet with RAND() formulas, and adds labelled SUM and AVERAGE formulas in C1:D2. It
 * then prints the chart type names to the console and adds chart sheets that plot A1:A9. The
 * constructor must run first, because every method uses the workbook it creates.
 */
using System;

namespace Formule
{
    using Excel = Microsoft.Office.Interop.Excel;

    // http://support.microsoft.com/kb/302084/it

   class EsempioFormule
    {
       /// <summary>
       /// Passed wherever the COM method takes an optional argument, so Excel applies its own
       /// default.
       /// </summary>
       public Object optional = System.Reflection.Missing.Value;
       // Create a new Excel Application
       private Excel.Application app = new Excel.Application();
       private Excel.Workbook wb; 


        public EsempioFormule()
        {
            // Make Excel visible
            app.Visible = true;

            // Add a Workbook to Excel.
            wb = app.Workbooks.Add(optional);
        }

        public void SetCellValues()
        {
            Excel.Range R;
            // r runs from 1 to 9, which fills A1:A9, the range the SUM, AVERAGE and chart source
            // all read.
            for (int r = 1; r < 10; r++)
            {
                R = (Excel.Range)((Excel.Worksheet)wb.Sheets[1]).Cells[r, 1]; //la colonna qui è unica, !! ci va una locazione relativa
                R.Formula = "=RAND()";
            }
        }

        public void setFormule()
        {
            Excel.Range R = (Excel.Range)((Excel.Worksheet)wb.Sheets[1]).Cells[1,3];
            R.Value2 = "Somma";

            R = (Excel.Range)((Excel.Worksheet)wb.Sheets[1]).Cells[2, 3];
            R.Formula = "=SUM(A1:A9)";

            R = (Excel.Range)((Excel.Worksheet)wb.Sheets[1]).Cells[1, 4];
            R.Value2 = "Media";

            R = (Excel.Range)((Excel.Worksheet)wb.Sheets[1]).Cells[2, 4];
            R.Formula = "=AVERAGE(A1:A9)";
        }

        public void AddGrafico(Excel.XlChartType type)
        {
            // The second argument places the chart sheet after the first sheet, so Sheets[1] stays
            // the worksheet that the cast below expects.
            Excel.Chart chart = (Excel.Chart)wb.Charts.Add(optional, wb.Sheets[1], optional, optional);

            Excel.Worksheet _excelWorkSheet = (Excel.Worksheet)wb.Sheets[1];
            Excel.Range xValues = _excelWorkSheet.get_Range("A1", "A9");

            chart.SetSourceData(xValues);

            // The name comes from the enum member, for example "Grafico xlPie", so the three calls
            // in Main get distinct sheet names.
            chart.Name = "Grafico " + type;
            chart.HasTitle = true;
            chart.ChartTitle.Text = type.ToString();
            chart.ChartType = type;
        }

        public void PrintChartTypes()
        {
            string[] tipi = Enum.GetNames(typeof(Excel.XlChartType));
            int numTipi = tipi.Length;
            Console.WriteLine("Tipi di Chart disponibili");
            for (int i = 0; i < numTipi; i++)
                Console.WriteLine("Nome: " + tipi[i]);
                
        }


        /// <summary>
        /// Runs the Excel COM calls on a single-threaded apartment thread.
        /// </summary>
        [STAThread]
        static void Main(string[] args)
        {
            EsempioFormule ew = new EsempioFormule();
            ew.SetCellValues();
            ew.setFormule();
            ew.PrintChartTypes();
            
            ew.AddGrafico(Excel.XlChartType.xl3DLine);
            ew.AddGrafico(Excel.XlChartType.xl3DArea);
            ew.AddGrafico(Excel.XlChartType.xlPie);
        }
    }
}
