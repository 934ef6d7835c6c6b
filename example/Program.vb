Imports System.Collections.ObjectModel
Imports System.ComponentModel.Composition.Hosting
Imports System.Data.OleDb
Imports System.IO
Imports BusinessClasses
Imports Common
Imports Contracts

''' <summary>
''' Does the caller's part: composes the MEF container and prints the invoices, then runs a
''' small election on a fresh database and prints the result and the minutes.
''' Usage: dotnet run --project example [database file]
''' </summary>
Module Program

    Sub Main(args As String())
        ' The catalog takes the exports of both the assembly holding BizServiceFactory and the one
        ' holding Invoice, so a part exported by either can satisfy the request below.
        Dim container As New CompositionContainer(New AggregateCatalog(New AssemblyCatalog(GetType(BizServiceFactory).Assembly), New AssemblyCatalog(GetType(Invoice).Assembly)))
        ' GetExportedValue throws unless exactly one IBizServiceFactory export is found in those
        ' two assemblies.
        Dim service = container.GetExportedValue(Of IBizServiceFactory)().GetItem("Invoice")
        For Each invoice As Invoice In service.RetrieveList(Nothing)
            Console.WriteLine($"Invoice {invoice.CustomerId} {invoice.CustomerName} {invoice.InvoiceDate:d}")
            For Each item In invoice.LineItems
                ' Alignment widths keep the columns fixed, e.g. Count 2, Cost 3.5 and TotalCost 7
                ' print as "  2 x     3.50 =     7.00".
                Console.WriteLine($"  {item.ProductName,-12}{item.Count,3} x {item.Cost,8:0.00} = {item.TotalCost,8:0.00}")
            Next
        Next

        ' Without an argument, the database goes to a new temp file named by a GUID in "N" format
        ' (32 hex digits, no dashes), so each run gets its own file.
        Dim path = If(args.Length > 0, args(0), IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".db"))
        Dim conn = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & path
        ' Writing zero bytes creates the file, or empties one given as an argument. The
        ' OleDbConnection shown opens in ReadWrite mode and would fail on a missing file, and
        ' SQLite takes an empty file as a new database.
        File.WriteAllBytes(path, Array.Empty(Of Byte)())
        ' The whole script, read from beside the executable, is sent as one command text; the
        ' connection is disposed before the data calls below, which take the connection string
        ' instead.
        Using connection As New OleDbConnection(conn), schema As New OleDbCommand(File.ReadAllText(IO.Path.Combine(AppContext.BaseDirectory, "Ekloges15Melous.sql")), connection)
            connection.Open()
            schema.ExecuteNonQuery()
        End Using

        clsSxoleioDB.SaveSxoleio(conn, New clsSxoleio With {.OnomaSxoleiou = "1ο Γενικό Λύκειο"}, True)
        ' Single() throws unless exactly one row exists, which holds here only because the
        ' database was emptied above; the school year and committee member below are read back the
        ' same way to get their IDs.
        Dim sxoleio = clsSxoleioDB.GetAllSxoleia(conn).Single()
        clsSxolikoEtosDB.SaveSxolikoEtos(conn, New clsSxolikoEtos With {.SxoleioID = sxoleio.ID, .Perigrafi = "2014-2015", .HmeromhniaEklogon = Date.Today}, True)
        Dim etos = clsSxolikoEtosDB.GetAllSxolikaEtiOfSxoleio(conn, sxoleio.ID).Single()
        clsMelosEforeftikiDB.SaveChanges(conn, etos.ID, New ObservableCollection(Of clsMelosEforeftiki) From {New clsMelosEforeftiki With {.Epwnymo = "Παππάς", .Onoma = "Γιώργος", .Tmima = "Γ1"}})
        Dim melos = clsMelosEforeftikiDB.GetAllMeliEforeftikiOfSxolikoEtos(conn, etos.ID).Single()

        Dim ypopsifioi As New ObservableCollection(Of clsYpopsifios)
        For Each name In {"Αθανασίου", "Βασιλείου", "Γεωργίου", "Δημητρίου", "Ευαγγέλου", "Ζαχαρίου"}
            ' Count is read before Add, so the six candidates are numbered 1 to 6 in list order.
            ypopsifioi.Add(New clsYpopsifios With {.Epwnymo = name, .Onoma = "Μαρία", .Tmima = "Β2", .ArithmosYpopsifiou = ypopsifioi.Count + 1})
        Next
        clsYpopsifiosDB.SaveChanges(conn, etos.ID, ypopsifioi)

        ' The loop below reads codes(0) to codes(4), one per ballot, so this list must hold at
        ' least five codes.
        clsPsifoforosDB.SaveListKodikoiPsifoforon(conn, clsPsifoforosDB.CreateKodikous(etos.ID, 1, 5), etos.ID, 1)
        ' Five valid ballots, the last blank: candidates 1 and 2 get three votes each, 3 gets two,
        ' 4 and 5 get one, and 6 gets none.
        Dim ballots As Integer()() = {New Integer() {1, 2, 3}, New Integer() {1, 2, 4}, New Integer() {1, 5}, New Integer() {2, 3}, New Integer() {}}
        Dim codes = clsPsifoforosDB.GetAllKodikoiPsifoforonOfSxolikoEtos(conn, etos.ID, 1)
        For i = 0 To ballots.Length - 1
            ' Padding with -1 fills unused slots, e.g. {1, 5} becomes {1, 5, -1, ...}; only the
            ' first three slots are copied, so each ballot here names at most three candidates.
            Dim names = ballots(i).Concat(Enumerable.Repeat(-1, 7)).ToArray()
            Dim psifodeltio As New clsPsifodeltio With {.SxolikoEtosID = etos.ID, .MelosEforeftikiID = melos.ID, .KodikosPsifoforou = codes(i).KodikosPsifoforou,
                .Egyro = True, .ArithmosPsifodeltiou = i + 1, .ArithmosYpopsifiou1 = names(0), .ArithmosYpopsifiou2 = names(1), .ArithmosYpopsifiou3 = names(2)}
            clsPsifodeltioDB.SavePsifodeltio(conn, psifodeltio, codes(i), True, 0)
        Next

        clsApotelesmaDB.ComputeApotelesmaPsifoforiaFirst(conn, etos.ID, clsYpopsifiosDB.GetAllYpopsifioiIDsOfSxolikoEtos(conn, etos.ID))
        clsSxolikoEtosDB.SetStatusPsifoforiaToCompleted(conn, etos.ID, "First")

        Console.WriteLine()
        Console.WriteLine($"{sxoleio.OnomaSxoleiou}, {clsSxolikoEtosDB.GetSxolikoEtosPerigrafi(conn, etos.ID, "σχολικό έτος ")}")
        Dim statistika = clsApotelesmaDB.GetStatistikaOfSxolikoEtos(conn, etos.ID)
        Console.WriteLine($"Ψηφοδέλτια: έγκυρα {statistika.Egyra}, άκυρα {statistika.Akyra}, λευκά {statistika.Lefka}")
        Console.WriteLine("Αποτέλεσμα:")
        For Each apotelesma In clsApotelesmaDB.GetApotelesmaOfSxolikoEtos(conn, etos.ID)
            Console.WriteLine($"  {apotelesma.ArithmosYpopsifiou,2} {apotelesma.Epwnymo,-12}{apotelesma.ArithmosPsifon,3}")
        Next
        Console.WriteLine("Πρακτικό:")
        For Each melosPraktikou In clsPraktikoMelosDB.GetPraktikoOfSxolikoEtos(conn, etos.ID)
            ' TyposMelous 1 selects the first label and any other value the second; the tie note
            ' appears only when TeleytaiaThesiIsobathmos is True.
            Console.WriteLine($"  {melosPraktikou.ThesiStoPraktiko,2}. {melosPraktikou.Epwnymo,-12}{If(melosPraktikou.TyposMelous = 1, "τακτικό", "αναπληρωματικό")}{If(melosPraktikou.TeleytaiaThesiIsobathmos, " (ισοψηφία)", "")}")
        Next
        Dim epanaliptiki = clsSxolikoEtosDB.GetStatusPsifoforiaRepeated(conn, etos.ID)
        ' The status value indexes the list of labels, so it must lie within that list's range.
        Console.WriteLine($"Επαναληπτική: {clsSxolikoEtosDB.GetStatusPsifoforiaRepeatedList()(epanaliptiki)}")
        Console.WriteLine($"Database: {path}")
    End Sub

End Module
