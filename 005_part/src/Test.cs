/*
 * Triggers an integer division by zero and prints the caught exception's text.
 */
using System;

class Test {

    public static void dividi(int a, int b) {
	// When b is 0, a / b throws before WriteLine runs, so nothing prints.
	System.Console.WriteLine(a + " / " + b + " = " + a / b);
    }

    public static void Main() {
	try {
	    dividi(5, 0);
	} catch (Exception e) {
	    System.Console.WriteLine(e.ToString());
	}
    }
}
