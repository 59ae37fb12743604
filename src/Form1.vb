' Acts as a command-line bridge to a late-bound COM accounting component. Main first requires a
' remote endpoint to answer exactly "ok", then Run reads connection settings from CompInfo.json,
' creates the COM object from a ProgID built with busyversion, opens an Access or SQL database,
' and acts on the request type. Arguments are positional: args(1) is a mobile number, args(2) the
' request type and args(3) an extra value for some types. "warranty" and "getitems" finish before
' the number is looked up, while the remaining types first resolve the number to a master code.
' Results go out through stdout, and failures usually print "2" there with details on standard
' error.
Imports System.IO
Imports System.Net
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Public Class Form1
    ''' <summary>
    ''' Set in Main before anything is printed; once True, every stdout call is silent and only
    ''' standard error carries output.
    ''' </summary>
    Public Shared isConsole As Boolean = False

	Shared Sub Main()
        ' String.Contains is case-sensitive, so a title containing "CMD" leaves isConsole False.
        If Console.Title.Contains("cmd") Then
            isConsole = True
        End If

        'Check1
        Try
            Dim webClient As New System.Net.WebClient
            ' Any reply other than exactly "ok" stops with "Error" on standard error and no "2" on
            ' stdout, while a thrown exception takes the Catch path, which does print "2".
            If webClient.DownloadString("https://licensing.example/bsrr.php") <> "ok" Then
                Console.Error.WriteLine("Error")
                Exit Sub
            End If
        Catch ex As Exception
            Console.Error.WriteLine("Unable to Connect to Busy. Busy location or version might be incorrect.")
            Console.Error.WriteLine(ex.Message)
            stdout("2")
            Exit Sub
        End Try
        ' GetCommandLineArgs puts the executable path at index 0, so Run sees the first user
        ' argument at args(1).
        Run(Environment.GetCommandLineArgs())
    End Sub

    ''' <summary>
    ''' Reads settings, opens the database and answers one request. Branches that do not Exit Sub
    ''' fall through to the CloseDB at the end, and so does a type that matches no branch.
    ''' </summary>
    Friend Shared Sub Run(ByVal args() As String)
        Dim currentDirectory = Directory.GetCurrentDirectory()
		Dim tranBalance As Integer
        ' Used as the end date in the collections built for "ledger" and "br".
        Dim ledgerdate As Object = Date.Today
        ' Passed to GetItemClosingBals, but its value is never read back here.
        Dim closingBalance As Double
        ' These indexes sit outside any Try, so fewer than two user arguments raise an unhandled
        ' exception.
        Dim num As String = args(1)
        Dim type As String = args(2)
		' The path is relative, so CompInfo.json is read from the working directory, the same
		' folder that later receives generated files.
		Dim jo As JObject = JObject.Parse(File.ReadAllText("CompInfo.json"))
		Dim busyversion As String = jo.SelectToken("busyversion")
        Dim databaseType As String = jo.SelectToken("databasetype")
		' A busyversion of 21 puts 21 between the fixed prefix and ".CFixedInterface".
		Dim comp As String = ("Busy2L" + busyversion + ".CFixedInterface")

        ' Declared without a type, so every member call on it is resolved at run time.
        Dim objDMODUSER
        Try
            objDMODUSER = CreateObject(comp)
        Catch ex As Exception
            Console.Error.WriteLine("Unable to Connect to Busy. Busy location or version might be incorrect.")
            Console.Error.WriteLine(ex.Message)
            stdout("2")
            Exit Sub
        End Try
		
        ' Only the exact values "access" and "sql" open a database; any other value skips both
        ' opens and continues with the object as created.
        If databaseType = "access" Then
            Try
                ' A financialyear that is not numeric makes Convert.ToInt32 throw inside this Try,
                ' which then prints "2".
                objDMODUSER.OpenDBForYear(jo.SelectToken("busylocation"), jo.SelectToken("complocation"), jo.SelectToken("compcode"), Convert.ToInt32(jo.SelectToken("financialyear")))
            Catch ex As Exception
                Console.Error.WriteLine("Error in Opening Access Database")
                Console.Error.WriteLine(ex.Message)
                stdout("2")
                Exit Sub
            End Try
        ElseIf databaseType = "sql" Then
            Try
                objDMODUSER.OpenCSDBForYear(jo.SelectToken("busylocation"), jo.SelectToken("sqlservername"), jo.SelectToken("sqlusername"), jo.SelectToken("sqlpassword"), jo.SelectToken("compcode"), Convert.ToInt32(jo.SelectToken("financialyear")))
            Catch ex As Exception
                stdout("2")
                Console.Error.WriteLine("Error in Opening SQL Database")
                Console.Error.WriteLine(ex.Message)
                Exit Sub
            End Try
        End If

        If type = "warranty" Then
            If databaseType = "access" Then
                Dim vNumber As String
                Dim warrantyMonthAccess As Double
                Dim lastPurchaseDateAccess As Date
                Dim warrantyEndDateAccess As Date
                Try
                    vNumber = "                                                            "
                    vNumber = vNumber.Substring(0, vNumber.Length - args(3).Length) + args(3)

                    Dim varray
                    ' Access SQL uses * as the wildcard and the SQL branch uses %, so both match
                    ' serial numbers ending in args(3). Single quotes are doubled to keep the
                    ' literal intact, and TOP 1 with Date DESC picks the newest row with VchType
                    ' 9.
                    varray = objDMODUSER.GetRecordsetValuesConcatenated("Select TOP 1 * from ItemSerialNo where VchType=9 and SerialNo Like '*" & args(3).Replace("'", "''") & "' Order By Date DESC", 0, , "")

                    ' Columns 4 and 27 are taken by position from the comma-joined row, so a comma
                    ' inside any earlier column would shift them.
                    varray = Split(varray, ",")
                    lastPurchaseDateAccess = Date.Parse(varray(4))
                    warrantyMonthAccess = Convert.ToDouble(varray(27))
                    ' Month addition clamps to the month's length, so a purchase on the 31st plus
                    ' one month ends on the last day of a 30-day month.
                    warrantyEndDateAccess = DateAdd(DateInterval.Month, warrantyMonthAccess, lastPurchaseDateAccess)
                    ' CStr formats the dates with the current culture, so the output looks like
                    ' "purchase date,months,end date" in local form.
                    stdout(CStr(lastPurchaseDateAccess) + "," + CStr(warrantyMonthAccess) + "," + CStr(warrantyEndDateAccess))
                    objDMODUSER.CloseDB()
                    Exit Sub

                Catch ex As Exception
                    objDMODUSER.CloseDB()
                    stdout("2")
                    Console.Error.WriteLine("Error in retrieving Warranty Details")
                    Console.Error.WriteLine(ex.Message)
                    Exit Sub
                End Try
            ElseIf databaseType = "sql" Then
                Dim warrantyMonthSQL As Double
                Dim lastPurchaseDateSQL As Date
                Dim warrantyEndDateSQL As Date
                Try
                    Dim varray

                    varray = objDMODUSER.GetRecordsetValuesConcatenated("Select TOP 1 * from ItemSerialNo where VchType=9 and SerialNo Like '%" & args(3).Replace("'", "''") & "' Order By Date DESC", 0, , "")
                    varray = Split(varray, ",")
                    lastPurchaseDateSQL = Date.Parse(varray(4))
                    warrantyMonthSQL = Convert.ToDouble(varray(27))
                    warrantyEndDateSQL = DateAdd(DateInterval.Month, warrantyMonthSQL, lastPurchaseDateSQL)
                    stdout(CStr(lastPurchaseDateSQL) + "," + CStr(warrantyMonthSQL) + "," + CStr(warrantyEndDateSQL))
                    objDMODUSER.CloseDB()
                    Exit Sub

                Catch ex As Exception
                    objDMODUSER.CloseDB()
                    stdout("2")
                    Console.Error.WriteLine("Error in retrieving Warranty Details")
                    Console.Error.WriteLine(ex.Message)
                    Exit Sub
                End Try
            End If
        ElseIf type = "getitems" Then
            Dim itemList
            Try
                If databaseType = "access" Then
                    ' MasterType 6 rows whose Name contains args(3) anywhere, again with * for
                    ' Access and % otherwise.
                    itemList = objDMODUSER.GetRecordsetValuesConcatenated("SELECT Name,Code,D3,CM1 FROM MASTER1 where MasterType=6 and Name Like '*" & args(3).Replace("'", "''") & "*'")
                Else
                    itemList = objDMODUSER.GetRecordsetValuesConcatenated("SELECT Name,Code,D3,CM1 FROM MASTER1 where MasterType=6 and Name Like '%" & args(3).Replace("'", "''") & "%'")
                End If
                ' Rows are split on ";" and fields on ","; empty entries are skipped in both loops
                ' below.
                Dim itemRows = Split(itemList, ";")
                Dim warehouseCode_Fi = objDMODUSER.GetRecordsetValue("SELECT Code FROM MASTER1 where Name='11 Warehouse FI - For Sale'", True)
                Dim warehouseCode_Ni = objDMODUSER.GetRecordsetValue("SELECT Code FROM MASTER1 where Name='21 Warehouse Naza - For Sale'", True)
                For Each item As String In itemRows
                    If item <> "" Then
                        Dim fields = Split(item, ",")
                        ' The Code field is replaced by today's closing balance, so field 1 of
                        ' each output row is a stock figure rather than a code.
                        fields(1) = objDMODUSER.GetItemClosingBals(fields(1), Date.Today, closingBalance)
                        ' fields(3) still holds the CM1 value, which is used to look up a master
                        ' name.
                        Dim masterName = objDMODUSER.GetRecordsetValue("SELECT Name from Master1 where Code=" + fields(3), True)
                        ' IndexOf returns the first row still equal to the original text, and
                        ' earlier identical rows have already been rewritten, so duplicates are
                        ' replaced in turn. For example "Pen,12,5,40" becomes "Pen,<closing
                        ' balance>,5,<name of master 40>".
                        itemRows(Array.IndexOf(itemRows, item)) = fields(0) + "," + fields(1) + "," + fields(2) + "," + masterName
                    End If
                Next
                Dim vstr As String = ""
                For Each item As String In itemRows
                    If item <> "" Then
                        ' Each kept row gets a trailing ";", so the printed list always ends with
                        ' one unless it is empty.
                        vstr = vstr + item & ";"
                    End If
                Next
                stdout(vstr)
                objDMODUSER.CloseDB()
                Exit Sub
            Catch ex As Exception
                objDMODUSER.CloseDB()
                stdout("2")
                Console.Error.WriteLine("Error in retrieving Item List")
                Console.Error.WriteLine(ex.Message)
                Exit Sub
            End Try
        End If
        
        ' For num 12345 this matches a Mobile of "12345", "9112345" or "+9112345" and takes the
        ' first MasterCode found.
        Dim mastercode
        Try
            'Taken the First full mobile no without any substring and added it directly to msater code
            mastercode = objDMODUSER.GetRecordsetValue("Select TOP 1 MasterCode from MasterAddressInfo where Mobile='" & num.Replace("'", "''") & "' or Mobile='91" & num.Replace("'", "''") & "' or Mobile='+91" & num.Replace("'", "''") & "'", True)
        Catch ex As Exception
            Console.Error.WriteLine("Error in getting mastercode")
            Console.Error.WriteLine(ex.Message)
            objDMODUSER.CloseDB()
            stdout("2")
            Exit Sub
        End Try
        ' Only a Nothing result counts as not found; that path prints "2" and reaches the final
        ' CloseDB.
        If mastercode Is Nothing Then
            stdout("2")
            Console.Error.WriteLine("Number not present in master")
        Else
            If type = "balance" Then
                Try
                    Dim folioBalance
                    ' Sums Value1 over RecType 1 rows whose MasterCode1 is this master, restricted
                    ' to a MasterType 2 master.
                    tranBalance = objDMODUSER.GetRecordsetValue("Select (Select Sum(Value1) from Tran2 where RecType=1 and MasterCode1=M1.Code) FROM Master1 as M1 Where M1.MasterType=2 and M1.Code=" & mastercode & "", True)
                    ' tranBalance is an Integer, so both sums become whole numbers before they are
                    ' added. For example, 100.6 and 20.4 give 101 + 20 = 121. Halves round to even,
                    ' so 2.5 gives 2.
                    folioBalance = objDMODUSER.GetRecordsetValue("select Sum(d1) from folio1 where Mastercode=" & mastercode & "", True)
                    folioBalance = Convert.ToInt32(folioBalance)

                    ' Both values are whole numbers here, so for example 121 and -21 print 100.
                    stdout(tranBalance + folioBalance)
                Catch ex As Exception
                    objDMODUSER.CloseDB()
                    stdout("2")
                    Console.Error.WriteLine("Error in retrieving Party Balance")
                    Console.Error.WriteLine(ex.Message)
                End Try

            ElseIf type = "pdf" Then
                Try
                    Dim vchno
                    ' The newest RecType 1 voucher for this master, which is then rendered as a
                    ' PDF.
                    vchno = objDMODUSER.GetRecordsetValue("Select TOP 1 (VchCode) from Tran2 where RecType=1 and MasterCode1=" & mastercode & " Order By Date DESC", True)
                    ' The output file is named after the mobile number and placed in the working
                    ' directory.
                    Dim path As String = String.Format("{0}\{1}", currentDirectory, num)
                    objDMODUSER.GeneratePDFForInvoice(vchno, path)
                Catch ex As Exception
                    objDMODUSER.CloseDB()
                    stdout("2")
                    Console.Error.WriteLine("Error in retrieving Last Voucher")
                    Console.Error.WriteLine(ex.Message)
                End Try

            ElseIf type = "ledger" Then
                Try
                    Dim colobj As Object
                    colobj = objDMODUSER.GetCollectionObj
                    ' Items go in a fixed order: party name, start date, end date, with the query
                    ' id "19".
                    colobj.Add(objDMODUSER.MasterCode2Name(mastercode))
                    ' The start date is built from ledgerbasemonth and ledgerbaseyear in
                    ' CompInfo.json.
                    colobj.Add(objDMODUSER.Convert2Date("1", jo.SelectToken("ledgerbasemonth"), jo.SelectToken("ledgerbaseyear"), "1"))
                    colobj.Add(ledgerdate)
                    Dim filepath As String
                    filepath = String.Format("{0}\{1}", currentDirectory, num)
                    objDMODUSER.GetAttachmentPathForEmailQuery("19", colobj, filepath)

                Catch ex As Exception
                    objDMODUSER.CloseDB()
                    stdout("2")
                    Console.Error.WriteLine("Error in retrieving Ledger")
                    Console.Error.WriteLine(ex.Message)
                End Try

            ElseIf type = "br" Then
                Dim colobj As Object
                Try
                    colobj = objDMODUSER.GetCollectionObj
                    ' For "br" the order is 1, start date, end date, 1, party name, with the query
                    ' id "201". Its Catch prints "2" but writes nothing to standard error.
                    colobj.Add(1)
                    colobj.Add(objDMODUSER.Convert2Date("1", jo.SelectToken("ledgerbasemonth"), jo.SelectToken("ledgerbaseyear"), "1"))
                    colobj.Add(ledgerdate)
                    colobj.Add(1)
                    colobj.Add(objDMODUSER.MasterCode2Name(mastercode))
                    Dim filepath As String
                    filepath = String.Format("{0}\{1}", currentDirectory, num)
                    objDMODUSER.GetAttachmentPathForEmailQuery("201", colobj, filepath)
                Catch ex As Exception
                    objDMODUSER.CloseDB()
                    stdout("2")
                End Try

            ElseIf type = "listlastvch" Then
                Dim dataset
                Try
                    ' The ten newest VchType 9 vouchers for this master are printed as the raw
                    ' concatenated string of VchNo and Value1.
                    dataset = objDMODUSER.GetRecordsetValuesConcatenated("Select TOP 10 VchNo,Value1 from Tran2 where RecType=1 and VchType=9 and MasterCode1=" & mastercode & " Order By Date DESC")
                    stdout(dataset)
                    objDMODUSER.CloseDB()
                    Exit Sub
                Catch ex As Exception
                    objDMODUSER.CloseDB()
                    stdout("2")
                    Console.Error.WriteLine("Error in retrieving Last 10 Vch Details")
                    Console.Error.WriteLine(ex.Message)
                    Exit Sub
                End Try

            ElseIf type = "selectvch" Then
                Try
                    Dim arr
                    ' The same ten rows as "listlastvch" plus VchCode, so an index chosen from
                    ' that list points at the same voucher here.
                    arr = objDMODUSER.GetRecordsetValuesConcatenated("Select TOP 10 VchNo,Value1,VchCode from Tran2 where RecType=1 and VchType=9 and MasterCode1=" & mastercode & " Order By Date DESC")
                    arr = Split(arr, ";")
                    ' args(3) is a zero-based row index: "0" picks the newest voucher and "1" the
                    ' second newest. arr(2) is then that row's VchCode.
                    arr = Split(arr(args(3)), ",")

                    Dim path As String
                    path = String.Format("{0}\{1}", currentDirectory, num)
                    ' The VchCode is printed before PDF generation, so it appears on stdout even
                    ' if generation then fails and "2" follows.
                    stdout(arr(2))
                    objDMODUSER.GeneratePDFForInvoice(Convert.ToUInt64(arr(2)), path)
                    objDMODUSER.CloseDB()
                    Exit Sub
                Catch ex As Exception
                    objDMODUSER.CloseDB()
                    stdout("2")
                    Console.Error.WriteLine("Error in retrieving select vch Details")
                    Console.Error.WriteLine(ex.Message)
                    Exit Sub
                End Try
            End If
        End If
        ' Reached by the number-based branches that do not exit early, by a number that is not
        ' found, and by unknown request types.
        objDMODUSER.CloseDB()
    End Sub

    ''' <summary>
    ''' Writes only when the title check left isConsole False.
    ''' </summary>
    Shared Sub stdout(ByVal value)
        If Not isConsole Then
            Console.WriteLine(value)
        End If
    End Sub
End Class
