/*
 * Runs four of the console parts in their own process and checks the text they print; stdout and
 * stderr come back joined, so an unhandled exception's report counts as output.
 */
using Xunit;

namespace Tests
{
    public class ConsoleTests
    {
        [Fact]
        public void Aula001_QuartoStudenteFermaIlProgramma()
        {
            string output = Programma.Esegui("Part001.exe");
            // The exception text comes from stderr, which Programma.Esegui appends after stdout.
            Assert.Contains("AulaPienaException: L'aula è piena", output);
            Assert.Contains("Posti massimi disponibili: 3", output);
        }

        [Fact]
        public void Esempio002_StampaIDettagli()
        {
            // Trim drops the line break after the single printed line.
            Assert.Equal("Eccezione per prova", Programma.Esegui("Part002.exe").Trim());
        }

        [Fact]
        public void Test005_StampaLaDivisionePerZero()
        {
            string output = Programma.Esegui("Part005.exe");
            Assert.StartsWith("System.DivideByZeroException", output);
            Assert.Contains("Test.dividi", output);
        }

        [Fact]
        public void Aula008_RifiutaValoriEStudentiOltreIPosti()
        {
            string output = Programma.Esegui("Part008.exe",
                "0\nabc\n2\ns\nMario\nRossi\ns\nLuigi\nBianchi\nx\ns\nEnzo\nGrigi\nn\n");
            Assert.Contains("Introdurre un valore maggiore di zero.", output);
            Assert.Contains("Valore non valido...", output);
            // Splitting on the message gives one more piece than it has occurrences, so exactly
            // two students were added.
            Assert.Equal(2, output.Split(new[] { "Studente aggiunto!" }, System.StringSplitOptions.None).Length - 1);
            Assert.Contains("Impossibile aggiungere lo studente!", output);
            Assert.Contains("I 2 posti disponibili sono esauriti.", output);
            // The final answer n prints nothing after the prompt, and stderr stays empty.
            Assert.EndsWith("Vuoi aggiungere uno studente (s/n)? ", output);
        }
    }
}
