/// <summary>
/// Exception for a full Aula that keeps the seat count and appends it to the standard ToString
/// text.
/// </summary>
class AulaPienaException : System.Exception
{
  private int postiDisponibili;
  public  int PostiDisponibili { get => postiDisponibili; }

  public AulaPienaException (string message, int pd) : base(message)
  {
    postiDisponibili = pd;
  }

  public override string ToString()
    =>   base.ToString ()
       + $"\r\nPosti massimi disponibili: {postiDisponibili}"
       ;
}
