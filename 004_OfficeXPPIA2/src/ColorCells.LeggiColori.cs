using System;
using Microsoft.Office.Interop.Excel;

namespace OfficeXPPIA_2 {
  public partial class ColorCell {
    /// <summary>
    /// Colours A1 to A56 of the first sheet with the 56 colour indexes of Excel's palette, writes
    /// in column B the colour Excel reports for each, prints it and saves the workbook as strFile.
    /// </summary>
    public void LeggiColori() {
      Workbook wb = app.Workbooks.Add(optional);
      Worksheet sheet = (Worksheet)wb.Sheets[1];
      for (int i = 1; i <= 56; i++) {
        Range cell = sheet.get_Range("A" + i, optional);
        cell.Interior.ColorIndex = i;
        object colore = cell.Interior.Color;
        sheet.get_Range("B" + i, optional).Value2 = colore;
        Console.WriteLine(i + ": " + colore);
      }
      wb.SaveAs(strFile);
    }
  }
}
