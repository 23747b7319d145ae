/// <summary>
/// Student holding a first and last name, set once by the constructor and only readable afterwards.
/// </summary>
class Studente
{
  private string nome;
  private string cognome;

  public string Nome      { get => nome; }
  public string Cognome   { get => cognome; }

  public Studente(string n, string c)
  {
    nome    = n;
    cognome = c;
  }
}
