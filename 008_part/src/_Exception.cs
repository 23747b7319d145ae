/*
 * Fills a fixed-size classroom with students in arrival order and reports a full room through a
 * custom exception that carries the room size. Main first asks until it parses a positive seat
 * count, then builds the room with it. After that it keeps offering to add students. Each accepted
 * student takes the next free seat until aggiungiStudente throws; Main catches that throw, prints
 * a message and keeps asking.
 */
using System;

// Quando si lanciano eccezioni conviene estendere Exception
class AulaPienaException: Exception
{
    private int postiDisponibili; // dato da aggiungere rispetto
    // all'eccezione base
    public int PostiDisponibili
    {
        get {return postiDisponibili;}  
    }
    public AulaPienaException(string message,  int pd):base(message)
    {
        postiDisponibili=pd;
    }    
    public override string ToString()
    {
        // Adds the stored seat count on a new line after the base exception text.
        return base.ToString() + "\r\n" +
            "Posti massimi disponibili: "+postiDisponibili;
    }
}

class Aula
{
    private Studente[] posti;
    /// <summary>
    /// Index of the next free seat, and also the number of seats taken; with 2 seats, the third
    /// call finds 2 == 2 and throws before writing.
    /// </summary>
    private int prossimoPosto=0;
    public Aula(int quantiPosti)
    {
        posti=new Studente[quantiPosti];
    }
    public void aggiungiStudente(Studente s)
    {
        if (prossimoPosto==posti.Length)
            throw new AulaPienaException( "L'aula è piena",posti.Length );
        //Assegnazione con riferimento base.
        posti[prossimoPosto++]=s;
    }
}

class Test
{
    public static void Main()
    {
        int q=0;
		   do
		   {
			   try
			   {
                Console.Write("Quanti posti nell'aula? ");
				   q = int.Parse(Console.ReadLine());
				   // A failed parse leaves q at its earlier value, which is at most zero, so the
				   // loop asks again.
				   if (q<=0) Console.WriteLine("Introdurre un valore maggiore di zero.");
			   }
			   catch(Exception e) when (e is FormatException || e is OverflowException)
			   {
				   Console.WriteLine("Valore non valido...");
			   }
			   catch(ArgumentNullException)
			   {
				   // The input ended before a count was given.
				   return;
			   }
		   } while(q<=0);

        Aula a=new Aula( q );
        while(true)
        {
            Console.Write("Vuoi aggiungere uno studente (s/n)? ");
            string r=Console.ReadLine();
            // Only exact lowercase "s" or "n" counts; any other reply asks again. The end of the
            // input ends the program like "n".
            if (r=="n" || r==null) return;
            if (r=="s")
            {
                Console.Write("Nome: ");
                string n=Console.ReadLine();
                Console.Write("Cognome: ");
                string c=Console.ReadLine();
                try
                {        
                    a.aggiungiStudente(new Studente( n,c ));
                    Console.WriteLine("Studente aggiunto!");
                }
                catch(AulaPienaException e)
                {
                 Console.WriteLine("Impossibile aggiungere lo studente!");
                 // The exception holds posti.Length, the room's total size, so this prints the
                 // full capacity.
                 Console.WriteLine("I "+ e.PostiDisponibili+
                                    " posti disponibili sono esauriti.");
                }
            }
        }
    }
}
