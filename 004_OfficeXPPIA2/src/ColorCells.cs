/*
 * Opens a visible Excel instance for a given workbook path, then calls LeggiColori on it; the
 * finalizer quits Excel.
 */
using System;
using Microsoft.Office.Interop.Excel;

namespace OfficeXPPIA_2 {
  public partial class ColorCell {
    public object optional = System.Reflection.Missing.Value;
    Application app;

    string strFile = "colori.xls";
    public ColorCell(string str) {
      strFile = str;
      app = new ApplicationClass();
      app.Visible = true;
    }
    ~ColorCell() { app.Quit(); }

    /// <summary>
    /// Office COM interop expects a single-threaded apartment.
    /// </summary>
    [STAThread()]
    private static void Main() {
      ColorCell a = new ColorCell(@"C:\temp\colori.xls");
      a.LeggiColori();
    }
  }
}
