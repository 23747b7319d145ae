using System;
using System.Linq;
using Excel = Microsoft.Office.Interop.Excel;
using System.Reflection;

namespace OfficeXPPIA_2
{
    public class ExcelExample
    {
        object optional; // oggetto "opzionale"
        Excel.Application app;  //oggetto applicazione

        public ExcelExample()
        //costruttore
        {
            // Missing.Value stands in for COM optional arguments the caller leaves out, so Excel
            // uses its own default.
            optional = Missing.Value; // nessun valore
            app = new Excel.Application(); //nuova app
            app.Visible = true; //rendila visibile
        }
        /// <summary>
        /// The finalizer runs only when the garbage collector gets to it, so Excel may stay open
        /// well after Main returns.
        /// </summary>
        ~ExcelExample()
        //distruttore
        {
            app.Quit(); //esci
        }
        public string GetExcelVersion()
        //ritorna la versione dell'App
        {
            return this.app.Version;
        }
        public Excel.Workbook CreateNewWorkBook()
        //crea una nuova cartella di lavoro
        {
            return this.app.Workbooks.Add(optional);//restituisce la nuova cart. lav.
        }
        public void setCellValue(Excel.Workbook wb, int sheetIndex, string strCell, string val)
        //assegna val a wb[sheetIndex].strCell
        {
            Excel.Sheets sheets = wb.Sheets;

            // Excel sheet indices start at 1; if the index is past the last sheet, the call does
            // nothing.
            if (sheetIndex <= sheets.Count)//se ci sono abbastanza fogli
            {
                Excel.Worksheet currentSheet = (Excel.Worksheet)sheets.get_Item(sheetIndex);//prendi il foglio wb[sheetIndex]
                Excel.Range range = currentSheet.get_Range(strCell, strCell);//prendi la strCell
                range.set_Value(optional, val);//e valorizzala
            }
        }
        public void setCellValue2(Excel.Workbook wb, int sheetIndex, int cell1, int cell2, string val)
        //assegna val a wb[sheetIndex] cella di indice riga, colonna
        {

            Excel.Sheets sheets = wb.Sheets;

            if (sheetIndex <= sheets.Count)
            {
                Excel.Worksheet currentSheet = (Excel.Worksheet)sheets.get_Item(sheetIndex);//prendi il foglio wb[sheetIndex]
                // Cells takes the row first and the column second, both starting at 1, so (2, 2)
                // is B2.
                Excel.Range range = (Excel.Range)currentSheet.Cells[cell1, cell2];//prendi la cella di indice riga, colonna
                range.Value2 = val;//e valorizzala
            }
        }
        /// <summary>
        /// Office COM objects expect a single-threaded apartment.
        /// </summary>
        [STAThread]
        static void Main()
        {
            ExcelExample Esempio1 = new ExcelExample(); //definisce un nuovo oggetto ExcelExample

            Excel.Workbook wb1 = Esempio1.CreateNewWorkBook(); //definisce una nuova cartella di lavoro

            Esempio1.setCellValue(wb1, 1, "A1", "RivistaDemo"); // metti in cella A1 "RivistaDemo"
            Esempio1.setCellValue2(wb1, 1, 2, 2, "EditoreDemo"); //metti in cella 2,2 "EditoreDemo"

            Excel.Range range = ((Excel.Worksheet)wb1.Sheets[1]).get_Range("C3", "F10"); //Definisce un range 
            range.Select();//lo seleziona
            // After the merge, C3:F10 acts as one cell, so the value written below fills the whole
            // block.
            range.Merge(Type.Missing);//fonde le celle

            range.Font.Bold = true;
            // Excel reads colours as BGR, but white and black are the same either way: 0xFFFFFF is
            // white and 0x000000 is black.
            range.Font.Color = 0xFFFFFF; //definisce il colore del font=bianco
            range.Value2 = "Una cella colorata da C#";
            range.Interior.Color = 0x000000; //colore di sfondo nero
        }
    }
}
