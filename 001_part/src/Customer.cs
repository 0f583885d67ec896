/*
 * Holds one customer's ID, name and age and writes them as one console line. The constructor
 * rejects ages outside 0 to 110 with ImpossibleAgeException, but it does not check the ID:
 * checkIDData is a separate static check that callers must run themselves before constructing.
 */
using System;
using System.IO;

public class ImpossibleAgeException : ApplicationException {
    public ImpossibleAgeException(string Msg) : base(Msg) { }
}

class Customer {
    string CustomerID;
    string CustomerName;
    int CustomerAge;
    TextWriter IOTextWriter;

    Customer () {
	IOTextWriter = Console.Out;
    }
    /// <summary>
    /// Chains to the private constructor first so the writer is set, and the age check runs before
    /// any age is stored.
    /// </summary>
    public Customer (string ID, string Name, int Age) : this () {
	CustomerID = ID;
	CustomerName = Name;
	checkAgeData (Age);  // 年齢が妥当かどうかの検査
	CustomerAge = Age;
    }
    public static void checkIDData (string sID) {
	if (sID.Length != 6)
	    throw new ArgumentException ("CustomerID");
    }
    public static void checkAgeData (int age) {
	// Both ends are inclusive: 0 and 110 pass, while -1 and 111 throw.
	if (age < 0 || age > 110)
	    throw new ImpossibleAgeException ("そんなトシはヘンだ！");
    }

    public string ID {
	get { return CustomerID; }
	set { CustomerID = value; }
    }
    public string Name {
	get { return CustomerName; }
	set { CustomerName = value; }
    }
    public int Age {
	get { return CustomerAge; }
	set { CustomerAge = value; }
    }
    public void PrintData () {
	try {
	    IOTextWriter.Write ("ID:" + CustomerID);
	    IOTextWriter.Write ("  氏名:" + CustomerName);
	    IOTextWriter.WriteLine ("(" + CustomerAge + ")");
	} catch (IOException e) {
	    throw e;
	}
    }
}
