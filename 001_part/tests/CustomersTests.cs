/*
 * Runs the built Customers program as a child process, feeds it input lines and checks what it
 * prints. Each test counts prompts and error messages and checks the final record listing at the
 * end of the output.
 */
using System.Diagnostics;
using System.Text;
using Xunit;

public class CustomersTests {
    const string IdError = "IDは6桁の文字列にしてください。";
    const string AgeFormatError = "年齢は数字で入力してください。";
    const string AgeRangeError = "そんなトシはヘンだ！";

    // Starts the built Customers program, types the lines at its prompts and returns what it printed.
    static string Run (params string[] lines) {
        var start = new ProcessStartInfo ("dotnet", typeof (ImpossibleAgeException).Assembly.Location) {
            RedirectStandardInput = true,
            RedirectStandardOutput = true,
            StandardInputEncoding = new UTF8Encoding (false),
            StandardOutputEncoding = Encoding.UTF8,
        };
        using var program = Process.Start (start);
        foreach (var line in lines)
            program.StandardInput.WriteLine (line);
        // Closing standard input ends the input, so the program cannot wait for more lines.
        program.StandardInput.Close ();
        // Output is read to its end before WaitForExit, so a full output pipe cannot stall the
        // child.
        var output = program.StandardOutput.ReadToEnd ();
        program.WaitForExit ();
        Assert.Equal (0, program.ExitCode);
        return output;
    }

    /// <summary>
    /// Splitting on the text yields one more piece than it has occurrences; "xAyA" split on "A"
    /// gives 3 pieces, so the count is 2.
    /// </summary>
    static int Count (string output, string text) => output.Split (text).Length - 1;

    [Fact]
    public void RecordsArePrintedInEntryOrderAfterQuit () {
        var output = Run ("A00001", "Sato", "42", "A00002", "Suzuki", "35", "quit");

        Assert.EndsWith ("ID >ID:A00001  氏名:Sato(42)\nID:A00002  氏名:Suzuki(35)\n", output);
    }

    [Fact]
    public void IdsOfOtherLengthsAreAskedAgain () {
        var output = Run ("A0001", "A000001", "", "A00001", "Sato", "42", "quit");

        Assert.Equal (3, Count (output, IdError));
        Assert.Equal (5, Count (output, "ID >"));
        Assert.Equal (1, Count (output, "氏名 >"));
        Assert.EndsWith ("ID:A00001  氏名:Sato(42)\n", output);
    }

    [Fact]
    public void BadAgesAreAskedAgainKeepingIdAndName () {
        // "quit" is accepted as a name, and "0" and "110" are accepted as ages. "abc" and "" give
        // format errors, while "111", "-1" and "99999999999" give range errors.
        var output = Run ("B00001", "quit", "abc", "", "111", "-1", "99999999999", "0", "C00002", "Old", "110", "quit");

        Assert.Equal (2, Count (output, AgeFormatError));
        Assert.Equal (3, Count (output, AgeRangeError));
        Assert.Equal (2, Count (output, "氏名 >"));
        Assert.Equal (7, Count (output, "年齢 >"));
        Assert.EndsWith ("ID >ID:B00001  氏名:quit(0)\nID:C00002  氏名:Old(110)\n", output);
    }
}
