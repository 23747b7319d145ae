/*
 * Runs the Office examples and checks the text lines their Excel, Assistant and PowerPoint calls
 * write. The Excel programs run as separate processes through Programma.Esegui. The Assistant and
 * PowerPoint forms are hosted in the test process and driven through Finestre.Clicca.
 * Finestre.Console captures the console output of each click. Each assertion matches one printed
 * line, or part of one.
 */
using System.Linq;
using System.Windows.Forms;
using Xunit;

namespace Tests
{
    public class OfficeTests
    {
        [Fact]
        public void ExcelExample003_ScriveEColoraLeCelle()
        {
            string output = Programma.Esegui("ExcelExample.exe");
            Assert.Contains("Excel: visible", output);
            Assert.Contains("Excel: Foglio1!A1 = RivistaDemo", output);
            Assert.Contains("Excel: Foglio1!B2 = EditoreDemo", output);
            Assert.Contains("Excel: Foglio1!C3:F10 merged", output);
            Assert.Contains("Excel: Foglio1!C3:F10 font bold", output);
            // Colours are matched as the integers the output prints.
            Assert.Contains("Excel: Foglio1!C3:F10 font colour 16777215", output);
            Assert.Contains("Excel: Foglio1!C3:F10 = Una cella colorata da C#", output);
            Assert.Contains("Excel: Foglio1!C3:F10 fill colour 0", output);
        }

        [Fact]
        public void ColorCells004_LeggeLaTavolozzaESalva()
        {
            string output = Programma.Esegui("ColorCells.exe");
            // The newlines on both sides make this match only index 1, not lines such as 11: or
            // 21:.
            Assert.Contains("\n1: 0\n", output);
            Assert.Contains("\n2: 16777215\n", output);
            Assert.Contains("\n3: 255\n", output);
            // The palette is read up to index 56.
            Assert.Contains("\n56: 3355443\n", output);
            Assert.Contains("Excel: Foglio1!B3 = 255", output);
            Assert.Contains(@"saved as C:\temp\colori.xls", output);
        }

        [Fact]
        public void Formule009_FormuleETreGrafici()
        {
            string output = Programma.Esegui("Formule.exe");
            Assert.Contains("Excel: Foglio1!A9 formula =RAND()", output);
            Assert.Contains("Excel: Foglio1!C1 = Somma", output);
            Assert.Contains("Excel: Foglio1!C2 formula =SUM(A1:A9)", output);
            Assert.Contains("Excel: Foglio1!D2 formula =AVERAGE(A1:A9)", output);
            Assert.Contains("Nome: xlPie", output);
            // Each of the three chart types is renamed and titled after its own type name.
            foreach (string tipo in new[] { "xl3DLine", "xl3DArea", "xlPie" })
            {
                Assert.Contains("renamed Grafico " + tipo, output);
                Assert.Contains("Excel: chart Grafico " + tipo + " is " + tipo + ", title " + tipo, output);
            }
            // Exactly three printed lines end with the source range, one for each chart.
            Assert.Equal(3, output.Split('\n').Count(l => l.EndsWith("shows Foglio1!A1:A9")));
        }

        [Fact]
        public void Assistente007_MostraNascondeEAnima()
        {
            using (var form = new Assistente.Form1())
            {
                form.Show();
                // The list box is found by its empty text.
                var lista = Finestre.Control<ListBox>(form, "");
                // The list holds one entry for each MsoAnimationType value.
                Assert.Equal(System.Enum.GetValues(typeof(Microsoft.Office.Core.MsoAnimationType)).Length, lista.Items.Count);

                // Finestre.Console wraps the whole click, so what the button handler prints is
                // captured.
                string mostra = Finestre.Console(() => Finestre.Clicca(form, "Visualizza Assistente"));
                Assert.Contains("Assistant: visible", mostra);
                Assert.Contains("Assistant: on", mostra);
                string nascondi = Finestre.Console(() => Finestre.Clicca(form, "Nascondi Assistente"));
                Assert.Contains("Assistant: hidden", nascondi);

                // With nothing selected, no animation is played, but the balloon is still shown.
                string senzaScelta = Finestre.Console(() => Finestre.Clicca(form, "Animazione"));
                Assert.DoesNotContain("animation", senzaScelta);
                Assert.Contains("Balloon: Pubblicità (msoBalloonTypeBullets, msoIconTip, msoButtonSetOK)", senzaScelta);

                lista.SelectedItem = Microsoft.Office.Core.MsoAnimationType.msoAnimationGreeting;
                string anima = Finestre.Console(() => Finestre.Clicca(form, "Animazione"));
                // With a selection, the Assistant is moved and plays that animation, and the
                // balloon shows three lines.
                Assert.Contains("Assistant: moved to 300, 500", anima);
                Assert.Contains("Assistant: animation msoAnimationGreeting", anima);
                Assert.Contains("Balloon: - Per imparare a programmare...\nBalloon: - compra IoProgrammo...\nBalloon: - e leggilo", anima);
            }
        }

        [Fact]
        public void PowerPoint011_PresentazioneConTreFigure()
        {
            using (var form = new PowerPointCs.Form1())
            {
                form.Show();
                string output = Finestre.Console(() =>
                {
                    // Before PowerPoint, a presentation or a slide these buttons do nothing.
                    foreach (string presto in new[] { "Aggiungi Slide", "<-Esempio", "Run" })
                        Finestre.Clicca(form, presto);
                    // The second click must not start PowerPoint again; only one "started" line is
                    // allowed.
                    Finestre.Clicca(form, "Apri Powerpoint");
                    Finestre.Clicca(form, "Apri Powerpoint");
                    // Slides added before a new presentation exists do not count; the combo box
                    // ends with only the two slides added after it.
                    Finestre.Clicca(form, "Aggiungi Slide");
                    Finestre.Clicca(form, "Run");
                    Finestre.Clicca(form, "Nuova presentazione");
                    Finestre.Clicca(form, "Aggiungi Slide");
                    Finestre.Clicca(form, "Aggiungi Slide");
                    Finestre.Clicca(form, "<-Esempio");
                    Finestre.Clicca(form, "Run");
                    // The path box is found by its default text, and the save path is replaced.
                    Finestre.Control<TextBox>(form, @"c:\temp\presentazione.ppt").Text = "/tmp/prova.ppt";
                    Finestre.Clicca(form, "Salva...");
                    Finestre.Clicca(form, "Chiudi Powerpoint");
                });
                Assert.Equal(1, output.Split('\n').Count(l => l == "PowerPoint: started"));
                // The combo box is found by its current text and lists the two slides added to the
                // new presentation.
                Assert.Equal(new object[] { "Slide 1", "Slide 2" }, Finestre.Control<ComboBox>(form, "Slide 1").Items.Cast<object>().Select(o => o.ToString()));
                Assert.Contains("PowerPoint: slide show of Presentazione1, 2 slides", output);
                // The example puts three shapes on slide 1, each with its own path effect
                // triggered by a click on the shape.
                Assert.Contains("PowerPoint: Slide 1 shows msoShapeRectangle \"Cliccami\", msoAnimEffectPathStairsDown msoAnimTriggerOnShapeClick", output);
                Assert.Contains("PowerPoint: Slide 1 shows msoShapeRightTriangle \"No, clicca me\", msoAnimEffectPathHorizontalFigure8 msoAnimTriggerOnShapeClick", output);
                Assert.Contains("PowerPoint: Slide 1 shows msoShapeCube \" Io sono un cubo\", msoAnimEffectPathSwoosh msoAnimTriggerOnShapeClick", output);
                Assert.Contains("PowerPoint: presentation Presentazione1 saved as /tmp/prova.ppt", output);
                // Closing PowerPoint must be the last line printed.
                Assert.EndsWith("PowerPoint: closed\n", output);
            }
        }
    }
}
