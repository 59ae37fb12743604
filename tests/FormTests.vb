<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' Each test runs the program in a temporary working directory holding CompInfo.json and a company
' file made from stubs/schema.sql with these rows. Party 1 is found by the mobile number 9876543210.
Public Class FormTests
    Implements IDisposable

    ''' <summary>
    ''' Party 1's stored number carries a 91 prefix. Its RecType 1 rows give the balance test's
    ''' 100.6 (100.25 + 0.35 + 0); party 2's 50 is left out. Item 10's RecType 2 values give the 3
    ''' that GetItems expects (5 − 2), without the row dated 2099.
    ''' </summary>
    Const Rows = "
INSERT INTO Master1 VALUES (1, 'Ravi Traders', 2, NULL, NULL), (2, 'Other Party', 2, NULL, NULL),
  (10, 'Cable Red', 6, 5.5, 20), (11, 'Cable Blue', 6, 7, 21), (12, 'Plug', 6, 1, 20), (20, 'Wires', 5, NULL, NULL), (21, 'Spares', 5, NULL, NULL);
INSERT INTO MasterAddressInfo VALUES (1, '919876543210'), (2, '5550001111');
INSERT INTO Tran2 VALUES (101, 1, 9, 'S1', '2026-05-01', 1, 100.25), (102, 1, 9, 'S2', '2026-06-01', 1, 0.35),
  (103, 1, 2, 'R1', '2026-07-01', 1, 0), (104, 1, 9, 'S3', '2026-08-01', 2, 50),
  (101, 2, 9, 'S1', '2026-01-01', 10, 5), (102, 2, 9, 'S2', '2026-02-01', 10, -2), (105, 2, 9, 'S4', '2099-01-01', 10, 100),
  (106, 2, 9, 'S5', '2026-02-01', 11, 4);
INSERT INTO Folio1 VALUES (1, 20.6), (2, 1000);
INSERT INTO ItemSerialNo (VchCode, VchType, SerialNo, Date, WarrantyMonths) VALUES
  (100, 9, 'SN-9912345', '2025-01-31', 12), (101, 9, 'SN-0012345', '2026-01-31', 1), (105, 2, 'XX12345', '2026-11-01', 24);"

    ''' <summary>
    ''' Captured before the constructor changes directory, so schema.sql can still be found and
    ''' Dispose can return here.
    ''' </summary>
    Private ReadOnly home As String = Directory.GetCurrentDirectory()
    Private ReadOnly dir As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Private ReadOnly output As New StringWriter, errors As New StringWriter
    ''' <summary>
    ''' Field initializers run before the constructor body, so this reads CompInfo.json from the
    ''' original directory, not the temporary one.
    ''' </summary>
    Private ReadOnly config As JObject = JObject.Parse(File.ReadAllText("CompInfo.json"))

    Public Sub New()
        Directory.CreateDirectory(dir)
        Directory.SetCurrentDirectory(dir)
        ' Opening a missing file creates it, here inside the temporary directory.
        Using connection As New SqliteConnection("Data Source=comp.db")
            connection.Open()
            ' One command runs the whole schema script followed by the test rows.
            Call New SqliteCommand(File.ReadAllText(Path.Combine(home, "schema.sql")) & Rows, connection).ExecuteNonQuery()
        End Using
        ' Console is redirected only after setup, so each test's output and errors start empty.
        Console.SetOut(output)
        Console.SetError(errors)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Reconnects the real streams so the next test's redirection starts from a clean console.
        Console.SetOut(New StreamWriter(Console.OpenStandardOutput()) With {.AutoFlush = True})
        Console.SetError(New StreamWriter(Console.OpenStandardError()) With {.AutoFlush = True})
        Directory.SetCurrentDirectory(home)
        Directory.Delete(dir, True)
    End Sub

    ' Runs a command as Main does once the licence check has passed; returns standard output.
    Private Function Run(ByVal ParamArray args() As String) As String
        ' Rewritten on every call, so a test that edits config before Run reaches the program.
        File.WriteAllText("CompInfo.json", config.ToString())
        ' The program name goes first, where the program expects it.
        Form1.Run({"WindowsApplication1.exe"}.Concat(args).ToArray())
        ' The writer keeps everything since construction, so a second Run in one test also returns
        ' the first run's output unless the buffer is cleared.
        Return output.ToString().TrimEnd()
    End Function

    Private Function Written() As String()
        ' The stub's invoice and report writers use the phone number as the output file name.
        Return File.ReadAllLines(Path.Combine(dir, "9876543210"))
    End Function

    <Fact>
    Public Sub StartEndsAtTheLicenceCheck()
        Form1.Main()
        Assert.Equal("2", output.ToString().TrimEnd())
        Assert.Contains("Unable to Connect", errors.ToString())
    End Sub

    <Fact>
    Public Sub Balance()
        ' 100.6 rounds to 101 and 20.6 to 21: each sum is rounded before they are added.
        Assert.Equal("122", Run("9876543210", "balance"))
    End Sub

    <Fact>
    Public Sub Pdf()
        ' 103 is party 1's latest row by date.
        Run("9876543210", "pdf")
        Assert.Equal({"Voucher 103"}, Written())
    End Sub

    <Fact>
    Public Sub Ledger()
        Run("9876543210", "ledger")
        Assert.Equal({"19", "Ravi Traders", CStr(New Date(2026, 4, 1)), CStr(Date.Today)}, Written())
    End Sub

    <Fact>
    Public Sub Br()
        Run("9876543210", "br")
        Assert.Equal({"201", "1", CStr(New Date(2026, 4, 1)), CStr(Date.Today), "1", "Ravi Traders"}, Written())
    End Sub

    <Fact>
    Public Sub ListLastVch()
        ' Newest first; the expected result holds only party 1's type 9 rows.
        Assert.Equal("S2,0.35;S1,100.25;", Run("9876543210", "listlastvch"))
    End Sub

    <Fact>
    Public Sub SelectVch()
        ' Index 1 selects S1 (101) from the list above, counting S2 as 0.
        Assert.Equal("101", Run("9876543210", "selectvch", "1"))
        Assert.Equal({"Voucher 101"}, Written())
    End Sub

    <Fact>
    Public Sub Warranty()
        ' The newest sale of a serial ending in 12345; one month after 31 January ends on 28 February.
        Assert.Equal(CStr(New Date(2026, 1, 31)) & ",1," & CStr(New Date(2026, 2, 28)), Run("", "warranty", "12345"))
    End Sub

    <Fact>
    Public Sub GetItems()
        ' Plug does not match; 5.5 and 7 are each item's fourth column, and Wires and Spares are
        ' the names of the codes in the fifth.
        Assert.Equal("Cable Red,3,5.5,Wires;Cable Blue,4,7,Spares;", Run("", "getitems", "Cable"))
    End Sub

    <Fact>
    Public Sub WarrantyInTheSqlDialect()
        ' The stub then opens without the access dialect and leaves LIKE patterns as written, yet
        ' the result must match.
        config("databasetype") = "sql"
        Assert.Equal(CStr(New Date(2026, 1, 31)) & ",1," & CStr(New Date(2026, 2, 28)), Run("", "warranty", "12345"))
    End Sub

    <Fact>
    Public Sub UnknownNumber()
        Assert.Equal("2", Run("1234567890", "balance"))
        Assert.Contains("Number not present in master", errors.ToString())
        ' A company file without the address table: the lookup itself throws.
        Using connection As New SqliteConnection("Data Source=comp.db")
            connection.Open()
            Call New SqliteCommand("DROP TABLE MasterAddressInfo", connection).ExecuteNonQuery()
        End Using
        ' Only output is cleared; errors still hold the first run's text.
        output.GetStringBuilder().Clear()
        Assert.Equal("2", Run("9876543210", "balance"))
        Assert.Contains("Error in getting mastercode", errors.ToString())
    End Sub

    <Fact>
    Public Sub VersionWithNoClass()
        ' No class has a ProgID for this version, so CreateObject fails.
        config("busyversion") = "99"
        Assert.Equal("2", Run("9876543210", "balance"))
    End Sub

    <Fact>
    Public Sub MissingCompanyFile()
        config("compcode") = "none"
        Assert.Equal("2", Run("9876543210", "balance"))
        Assert.Contains("Error in Opening Access Database", errors.ToString())
        ' The failed open must not leave an empty company file behind.
        Assert.False(File.Exists("none.db"))
    End Sub

    <Fact>
    Public Sub SelectVchWithAnIndexThatIsNoNumber()
        Assert.Equal("2", Run("9876543210", "selectvch", "x"))
    End Sub
End Class
