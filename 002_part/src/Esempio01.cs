/// <summary>
/// Main throws a custom exception carrying a text, catches it, and prints that text.
/// </summary>
class MyException : System.Exception {
private string dettagli;
/// <summary>
/// The text is stored only here; the base Exception's Message is not set.
/// </summary>
public MyException(string s) {dettagli = s;}
public void dimmiDettagli() {
System.Console.WriteLine(dettagli);
}
}
class Test {
public static void Main ()
{
try {
throw (new MyException("Eccezione per prova"));
} catch (MyException ecc) {
ecc.dimmiDettagli();
}
}
}
