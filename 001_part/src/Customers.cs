using System;
using System.IO;
using System.Collections;

class Customers {

    static void Main(string[] args) {

	ArrayList CustomerList = new ArrayList();

	Console.Out.WriteLine ("6桁のID、氏名、年齢を入力してください。");
	Console.Out.WriteLine ("入力を終るときは quit[Enter]");

	for ( ; ; ) {
	    string sID, sName, sAge;  // 入力用変数
	    // 入力作業
	    Console.Out.Write ("ID >");
	    sID = Console.In.ReadLine ();
	    // Only an exact lowercase "quit" at the ID prompt, or the end of input, ends entry; at the
	    // name or age prompt "quit" is taken as data.
	    if (sID == null || sID.Equals ("quit")) break;
	    try {  // IDの妥当性検査と例外処理
		Customer.checkIDData (sID);
	    } catch (ArgumentException) {
		Console.Out.WriteLine ("IDは6桁の文字列にしてください。");
		continue;
	    }
	    Console.Out.Write ("氏名 >");
	    sName = Console.In.ReadLine();
	    // This loop asks again only for the age, so a bad age keeps the ID and name already typed.
	    for ( ; ; ) {
		Console.Out.Write ("年齢 >");
		sAge = Console.In.ReadLine();
		if (sAge == null) break;  // input ended: the outer loop then ends at the ID prompt
		int iAge;
		try {  // Age入力値の妥当性検査と例外処理
		    iAge = Int32.Parse (sAge);
		    Customer.checkAgeData (iAge);
		} catch (FormatException) {
		    Console.Out.WriteLine ("年齢は数字で入力してください。");
		    continue;
		} catch (OverflowException) {
		    Console.Out.WriteLine ("そんなトシはヘンだ！");
		    continue;
		} catch (ImpossibleAgeException e) {
		    Console.Out.WriteLine (e.Message);
		    continue;
		}
		// 格納
		Customer c = new Customer(sID, sName, iAge);
		CustomerList.Add (c);
		// This leaves only the age loop; the outer loop then asks for the next ID.
		break;  // break out of ’for ( ; ; )’ loop
	    }
	}
	// 入力済みデータを表示する
	for (int i = 0; i < CustomerList.Count; i++) {
	    Customer c = (Customer) CustomerList [i];
	    try {
		c.PrintData ();
	    } catch (IOException) {
		Console.Out.WriteLine ("IOエラー発生。");
		// After an output error, the remaining records are not printed.
		break;
	    }
	}
    }
}
