Imports System.Collections.ObjectModel

''' <summary>
''' Every database test opens its own TestDatabase in a Using block and passes db.Conn to each
''' static DB method, so each test starts from a new instance and releases it when it ends.
''' </summary>
Public Class RecordTests

    <Fact>
    Public Sub SchoolYearsAreSavedSelectedAndCarryTheirStatus()
        Using db As New TestDatabase
            ' The ID returned here is the key for every later call in this test.
            Dim etosID = NewSxolikoEtos(db)
            Dim etos = clsSxolikoEtosDB.GetSxolikoEtos(db.Conn, etosID)
            etos.HmeromhniaEklogon = New Date(2014, 11, 7)
            etos.KleidomaAllagon = True
            Assert.True(clsSxolikoEtosDB.SaveSxolikoEtos(db.Conn, etos, False))
            clsSxolikoEtosDB.SaveSxolikoEtos(db.Conn, New clsSxolikoEtos With {.SxoleioID = etos.SxoleioID, .Perigrafi = "2013-2014"}, True)

            Dim read = clsSxolikoEtosDB.GetSxolikoEtos(db.Conn, etosID)
            Assert.Equal(New Date(2014, 11, 7), read.HmeromhniaEklogon.Value)
            Assert.True(read.KleidomaAllagon)
            ' The prefix passed in is put in front of the stored Perigrafi. So the first etos must
            ' carry "2014-2015", even though this test never sets it.
            Assert.Equal("Έτος: 2014-2015", clsSxolikoEtosDB.GetSxolikoEtosPerigrafi(db.Conn, etosID, "Έτος: "))
            ' The list comes back with "2013-2014" first, although that etos was inserted second,
            ' so the order is not insertion order.
            Assert.Equal({"2013-2014", "2014-2015"}, clsSxolikoEtosDB.GetAllSxolikaEtiOfSxoleio(db.Conn, etos.SxoleioID).Select(Function(e) e.Perigrafi))
            ' ExistsSxolikoEtos matches on both the school and the exact description. An unused
            ' description gives False.
            Assert.True(clsSxolikoEtosDB.ExistsSxolikoEtos(db.Conn, etos.SxoleioID, "2013-2014"))
            Assert.False(clsSxolikoEtosDB.ExistsSxolikoEtos(db.Conn, etos.SxoleioID, "2016-2017"))

            ' A new etos is not selected, so the getter returns Nothing until
            ' SetEpilegmenoSxolikoEtos is called, here with -1 as its second argument and the new
            ' etos ID as its third.
            Assert.Null(clsSxolikoEtosDB.GetEpilegmenoSxolikoEtos(db.Conn, etos.SxoleioID))
            Assert.True(clsSxolikoEtosDB.SetEpilegmenoSxolikoEtos(db.Conn, -1, etosID))
            Assert.Equal(etosID, clsSxolikoEtosDB.GetEpilegmenoSxolikoEtos(db.Conn, etos.SxoleioID).ID)

            Assert.True(clsSxolikoEtosDB.SetStatusPsifoforiaToCompleted(db.Conn, etosID, "First"))
            Assert.Equal(clsSxolikoEtos.StatusPsifoforiaRepeatedEnum.NotRequired, clsSxolikoEtosDB.GetStatusPsifoforiaRepeated(db.Conn, etosID))
            Assert.True(clsSxolikoEtosDB.SetStatusPsifoforiaRepeated(db.Conn, etosID, clsSxolikoEtos.StatusPsifoforiaRepeatedEnum.Pending))
            Assert.Equal(clsSxolikoEtos.StatusPsifoforiaRepeatedEnum.Pending, clsSxolikoEtosDB.GetStatusPsifoforiaRepeated(db.Conn, etosID))
            Assert.True(clsSxolikoEtosDB.SetStatusPsifoforiaToCompleted(db.Conn, etosID, "Repeated"))
            Assert.True(clsSxolikoEtosDB.SetStatusKlirosi(db.Conn, etosID, clsSxolikoEtos.StatusKlirosiEnum.Locked))
            ' ID -1 matches no etos, and the setter then returns False rather than throwing.
            Assert.False(clsSxolikoEtosDB.SetStatusKlirosi(db.Conn, -1, clsSxolikoEtos.StatusKlirosiEnum.Locked))
            read = clsSxolikoEtosDB.GetSxolikoEtos(db.Conn, etosID)
            Assert.Equal(clsSxolikoEtos.StatusPsifoforiaEnum.Completed, read.StatusPsifoforiaFirst)
            Assert.Equal(clsSxolikoEtos.StatusPsifoforiaRepeatedEnum.Completed, read.StatusPsifoforiaRepeated)
            Assert.Equal(clsSxolikoEtos.StatusKlirosiEnum.Locked, read.StatusKlirosi)
            ' Each Get...List is indexed by the enum value, so a stored status maps straight to
            ' its display label.
            Assert.Equal("Ολοκληρώθηκε", clsSxolikoEtosDB.GetStatusPsifoforiaList()(read.StatusPsifoforiaFirst))
            Assert.Equal("Ολοκληρώθηκε", clsSxolikoEtosDB.GetStatusPsifoforiaRepeatedList()(read.StatusPsifoforiaRepeated))
            Assert.Equal("Κλειδωμένη", clsSxolikoEtosDB.GetStatusKlirosiList()(read.StatusKlirosi))

            ' After a delete, GetSxolikoEtos returns Nothing for the old ID instead of throwing.
            Assert.True(clsSxolikoEtosDB.DeleteSxolikoEtos(db.Conn, etosID))
            Assert.Null(clsSxolikoEtosDB.GetSxolikoEtos(db.Conn, etosID))
        End Using
    End Sub

    <Fact>
    Public Sub DeletingAVoteClearsWhatItNames()
        Using db As New TestDatabase
            Dim etosID = NewSxolikoEtos(db)
            AddYpopsifioi(db, etosID, "Α", "Β")
            Dim melosID = AddMelos(db, etosID)
            AddPsifodeltio(db, etosID, melosID, 1, 1)
            Dim repeated As New clsPsifodeltioRepeated With {.SxolikoEtosID = etosID, .MelosEforeftikiID = melosID, .KodikosPsifoforou = "0001", .Egyro = True, .ArithmosPsifodeltiou = 1}
            clsPsifodeltioRepeatedDB.SavePsifodeltioRepeated(db.Conn, repeated, True, 0)

            Assert.True(clsSxolikoEtosDB.DeleteRepeatedPsifoforia(db.Conn, etosID, False))
            Assert.Empty(clsPsifodeltioRepeatedDB.GetAllPsifodeltiaRepeatedOfSxolikoEtos(db.Conn, etosID))
            Assert.Single(clsPsifodeltioDB.GetAllPsifodeltiaOfSxolikoEtos(db.Conn, etosID))
            ' DeleteKlirosi returns True even when no draw has been made for the etos.
            Assert.True(clsSxolikoEtosDB.DeleteKlirosi(db.Conn, etosID))

            ' Removing the first round also takes the candidates with it, as the count of 0 below
            ' shows, while the committee member stays.
            Assert.True(clsSxolikoEtosDB.DeleteFirstPsifoforia(db.Conn, etosID, False, True))
            Assert.Empty(clsPsifodeltioDB.GetAllPsifodeltiaOfSxolikoEtos(db.Conn, etosID))
            Assert.Equal(0, clsYpopsifiosDB.GetPlithosYpopsifioiOfSxolikoEtos(db.Conn, etosID))
            Assert.Single(clsMelosEforeftikiDB.GetAllMeliEforeftikiOfSxolikoEtos(db.Conn, etosID))
        End Using
    End Sub

    <Fact>
    Public Sub CommitteeMembersAreAddedEditedAndDeleted()
        Using db As New TestDatabase
            Dim etosID = NewSxolikoEtos(db)
            Dim list As New ObservableCollection(Of clsMelosEforeftiki) From {
                New clsMelosEforeftiki With {.Epwnymo = "Ζήσης", .Onoma = "Α", .Tmima = "Β1", .EntryCode = "11"},
                New clsMelosEforeftiki With {.Epwnymo = "Άλφας", .Onoma = "Β", .Tmima = "Α1", .EntryCode = "22"}}
            ' An empty string is what SaveChanges returns when every item in the list has been
            ' written.
            Assert.Equal("", clsMelosEforeftikiDB.SaveChanges(db.Conn, etosID, list))

            Dim saved = clsMelosEforeftikiDB.GetAllMeliEforeftikiOfSxolikoEtos(db.Conn, etosID)
            ' Members are read back with "Άλφας" before "Ζήσης", the reverse of the order they
            ' were added in.
            Assert.Equal({"Άλφας", "Ζήσης"}, saved.Select(Function(m) m.Epwnymo))
            saved(0).Epwnymo = "Βήτας"
            ' SaveChanges acts on each item's Status. The Edited member is updated and the Deleted
            ' one is removed, both in the same call.
            saved(0).Status = clsMelosEforeftiki.StatusEnum.Edited
            saved(1).Status = clsMelosEforeftiki.StatusEnum.Deleted
            Assert.Equal("", clsMelosEforeftikiDB.SaveChanges(db.Conn, etosID, saved))

            Dim melos = clsMelosEforeftikiDB.GetAllMeliEforeftikiOfSxolikoEtos(db.Conn, etosID).Single()
            Assert.Equal("Βήτας", melos.Epwnymo)
            ' Only Epwnymo was changed, so the updated member keeps EntryCode "22" from its
            ' insert.
            Assert.Equal("22", clsMelosEforeftikiDB.GetMelosEforeftiki(db.Conn, melos.ID).EntryCode)
        End Using
    End Sub

    <Fact>
    Public Sub CandidatesAreSavedRenumberedAndCounted()
        Using db As New TestDatabase
            Dim etosID = NewSxolikoEtos(db)
            Dim ids = AddYpopsifioi(db, etosID, "Γάμμας", "Άλφας", "Βήτας")
            Assert.Equal(3, clsYpopsifiosDB.GetPlithosYpopsifioiOfSxolikoEtos(db.Conn, etosID))
            Assert.Equal("Γάμμας", clsYpopsifiosDB.GetYpopsifios(db.Conn, ids(0)).Epwnymo)
            Assert.Equal({"Άλφας", "Βήτας", "Γάμμας"}, clsYpopsifiosDB.GetAllYpopsifioiOfSxolikoEtos(db.Conn, etosID).Select(Function(y) y.Epwnymo))

            Dim all = clsYpopsifiosDB.GetAllYpopsifioiOfSxolikoEtos(db.Conn, etosID)
            ' The list is alphabetical, so all(0) is Άλφας (ids(1)), all(1) is Βήτας (ids(2)) and
            ' all(2) is Γάμμας (ids(0)). Only Άλφας is marked Edited, while Γάμμας gets a number
            ' without any Status change.
            all(0).ArithmosYpopsifiou = 0
            all(0).Status = clsYpopsifios.StatusEnum.Edited
            all(1).Status = clsYpopsifios.StatusEnum.Deleted
            all(2).ArithmosYpopsifiou = 2
            Assert.Equal("", clsYpopsifiosDB.SaveChanges(db.Conn, etosID, all, True))
            ' With Βήτας deleted, this check on the remaining two returns 0.
            Assert.Equal(0, clsYpopsifiosDB.HasAllArithmousYpopsifion(db.Conn, etosID))
            Assert.Equal({ids(1), ids(0)}, clsYpopsifiosDB.GetAllYpopsifioiIDsOfSxolikoEtos(db.Conn, etosID))
            Assert.Equal({0, 2}, clsYpopsifiosDB.GetAllYpopsifioiForApotelesmaInProgress(db.Conn, etosID).Select(Function(y) y.ArithmosYpopsifiou))
        End Using
    End Sub

    <Fact>
    Public Sub VoterCodesAreCreatedAndSavedPerVotingType()
        Using db As New TestDatabase
            Dim etosID = NewSxolikoEtos(db)
            Dim random = clsPsifoforosDB.CreateKodikous(etosID, 1, 50)
            Assert.Equal(50, random.Select(Function(p) p.KodikosPsifoforou).Distinct().Count())
            Assert.All(random, Sub(p) Assert.Matches("^\d{4}$", p.KodikosPsifoforou))
            ' The range 7 to 9 is inclusive and consecutive, and each number is zero-padded to
            ' four digits.
            Assert.Equal({"0007", "0008", "0009"}, clsPsifoforosDB.CreateListKodikonPsifoforon(etosID, 2, 7, 9).Select(Function(p) p.KodikosPsifoforou))

            Assert.True(clsPsifoforosDB.SaveListKodikoiPsifoforon(db.Conn, random, etosID, 1))
            Assert.True(clsPsifoforosDB.SaveListKodikoiPsifoforon(db.Conn, clsPsifoforosDB.CreateListKodikonPsifoforon(etosID, 2, 7, 9), etosID, 2))
            ' Stored codes come back sorted by code, which is why the random list is ordered
            ' before comparing.
            Assert.Equal(random.Select(Function(p) p.KodikosPsifoforou).OrderBy(Function(k) k), clsPsifoforosDB.GetAllKodikoiPsifoforonOfSxolikoEtos(db.Conn, etosID, 1).Select(Function(p) p.KodikosPsifoforou))
            Assert.Equal({"0007", "0008", "0009"}, clsPsifoforosDB.GetAllKodikoiPsifoforonOfSxolikoEtos(db.Conn, etosID, 2).Select(Function(p) p.KodikosPsifoforou))
        End Using
    End Sub

    <Fact>
    Public Sub FirstRoundBallotsGetTheirIdAndUseTheirCode()
        Using db As New TestDatabase
            Dim etosID = NewSxolikoEtos(db)
            Dim melosID = AddMelos(db, etosID)
            ' This makes codes "0001" and "0002" for type 1. The test uses the second one, at
            ' index 1.
            clsPsifoforosDB.SaveListKodikoiPsifoforon(db.Conn, clsPsifoforosDB.CreateListKodikonPsifoforon(etosID, 1, 1, 2), etosID, 1)
            Dim code = clsPsifoforosDB.GetAllKodikoiPsifoforonOfSxolikoEtos(db.Conn, etosID, 1)(1)

            Dim first = AddPsifodeltio(db, etosID, melosID, 1, 3)
            Dim ballot As New clsPsifodeltio With {.SxolikoEtosID = etosID, .MelosEforeftikiID = melosID, .KodikosPsifoforou = code.KodikosPsifoforou, .Egyro = False, .ArithmosPsifodeltiou = 2}
            Dim id As Long
            Assert.True(clsPsifodeltioDB.SavePsifodeltio(db.Conn, ballot, code, True, id))
            ' The new ID is exactly one past the ballot added before it.
            Assert.Equal(first + 1, id)
            Assert.Equal({False, True}, clsPsifoforosDB.GetAllKodikoiPsifoforonOfSxolikoEtos(db.Conn, etosID, 1).Select(Function(p) p.Used))

            Assert.False(clsPsifodeltioDB.GetPsifodeltio(db.Conn, id).Egyro)
            ballot = clsPsifodeltioDB.GetAllPsifodeltiaMelousOfSxolikoEtos(db.Conn, etosID, melosID).Single(Function(p) p.ID = id)
            ballot.Egyro = True
            ballot.ArithmosYpopsifiou1 = 5
            ' This overload takes no code and is given False and 0. It updates the existing ballot
            ' in place, so no code's Used flag is touched.
            Assert.True(clsPsifodeltioDB.SavePsifodeltio(db.Conn, ballot, False, 0))
            Assert.Equal(5, clsPsifodeltioDB.GetPsifodeltio(db.Conn, id).ArithmosYpopsifiou1)
            ballot = clsPsifodeltioDB.GetPsifodeltio(db.Conn, id)
            ballot.ArithmosYpopsifiou2 = 6
            Assert.True(clsPsifodeltioDB.SavePsifodeltio(db.Conn, ballot, False, 0))
            ' The two updates did not add rows, so the etos still has exactly two ballots, and a
            ' different melos ID finds none.
            Assert.Equal(2, clsPsifodeltioDB.GetAllPsifodeltiaOfSxolikoEtos(db.Conn, etosID).Count)
            Assert.Equal(2, clsPsifodeltioDB.GetAllPsifodeltiaMelousOfSxolikoEtos(db.Conn, etosID, melosID).Count)
            Assert.Empty(clsPsifodeltioDB.GetAllPsifodeltiaMelousOfSxolikoEtos(db.Conn, etosID, melosID + 1))

            ' The check depends on all its arguments. (0, 2, True) and (2, 1, False) find a match,
            ' while (2, 2, False) does not.
            Assert.True(clsPsifodeltioDB.ExistsArithmosPsifodeltiouOfSxolikoEtos(db.Conn, etosID, 0, 2, True))
            Assert.False(clsPsifodeltioDB.ExistsArithmosPsifodeltiouOfSxolikoEtos(db.Conn, etosID, 2, 2, False))
            Assert.True(clsPsifodeltioDB.ExistsArithmosPsifodeltiouOfSxolikoEtos(db.Conn, etosID, 2, 1, False))
            ' DeletePsifodeltio removes by ID, and reading that ID afterwards gives Nothing.
            Assert.True(clsPsifodeltioDB.DeletePsifodeltio(db.Conn, first))
            Assert.Null(clsPsifodeltioDB.GetPsifodeltio(db.Conn, first))
        End Using
    End Sub

    <Fact>
    Public Sub RunoffBallotsGetTheirIdAndUseTheirCode()
        Using db As New TestDatabase
            Dim etosID = NewSxolikoEtos(db)
            Dim melosID = AddMelos(db, etosID)
            clsPsifoforosDB.SaveListKodikoiPsifoforon(db.Conn, clsPsifoforosDB.CreateListKodikonPsifoforon(etosID, 2, 1, 2), etosID, 2)
            ' The runoff codes are type 2, and this test uses the first one.
            Dim code = clsPsifoforosDB.GetAllKodikoiPsifoforonOfSxolikoEtos(db.Conn, etosID, 2)(0)

            Dim ballot As New clsPsifodeltioRepeated With {.SxolikoEtosID = etosID, .MelosEforeftikiID = melosID, .KodikosPsifoforou = code.KodikosPsifoforou, .Egyro = True, .ArithmosPsifodeltiou = 1, .ArithmosYpopsifiouForTaktika = 2}
            Dim id As Long
            ' As in the first round, the insert returns the new ID and marks only the code it was
            ' given as Used.
            Assert.True(clsPsifodeltioRepeatedDB.SavePsifodeltioRepeated(db.Conn, ballot, code, True, id))
            Assert.True(id > 0)
            Assert.Equal({True, False}, clsPsifoforosDB.GetAllKodikoiPsifoforonOfSxolikoEtos(db.Conn, etosID, 2).Select(Function(p) p.Used))
            Dim second As Long
            ' This insert passes no code object, and its ID again comes one past the previous one.
            clsPsifodeltioRepeatedDB.SavePsifodeltioRepeated(db.Conn, New clsPsifodeltioRepeated With {.SxolikoEtosID = etosID, .MelosEforeftikiID = melosID, .KodikosPsifoforou = "0002", .ArithmosPsifodeltiou = 2}, True, second)
            Assert.Equal(id + 1, second)

            Assert.Equal(2, clsPsifodeltioRepeatedDB.GetPsifodeltioRepeated(db.Conn, id).ArithmosYpopsifiouForTaktika)
            ballot = clsPsifodeltioRepeatedDB.GetAllPsifodeltiaRepeatedMelousOfSxolikoEtos(db.Conn, etosID, melosID).Single(Function(p) p.ID = id)
            ballot.ArithmosYpopsifiouForAnapliromatika = 4
            Assert.True(clsPsifodeltioRepeatedDB.SavePsifodeltioRepeated(db.Conn, ballot, False, 0))
            Assert.Equal(4, clsPsifodeltioRepeatedDB.GetPsifodeltioRepeated(db.Conn, id).ArithmosYpopsifiouForAnapliromatika)
            ballot = clsPsifodeltioRepeatedDB.GetPsifodeltioRepeated(db.Conn, id)
            ballot.ArithmosYpopsifiouForTaktika = 3
            Assert.True(clsPsifodeltioRepeatedDB.SavePsifodeltioRepeated(db.Conn, ballot, False, 0))
            Assert.Equal(2, clsPsifodeltioRepeatedDB.GetAllPsifodeltiaRepeatedOfSxolikoEtos(db.Conn, etosID).Count)
            Assert.Equal(2, clsPsifodeltioRepeatedDB.GetAllPsifodeltiaRepeatedMelousOfSxolikoEtos(db.Conn, etosID, melosID).Count)

            ' (0, 2, True) finds ballot number 2, while (1, 1, False) finds no match.
            Assert.True(clsPsifodeltioRepeatedDB.ExistsArithmosPsifodeltiouRepeatedOfSxolikoEtos(db.Conn, etosID, 0, 2, True))
            Assert.False(clsPsifodeltioRepeatedDB.ExistsArithmosPsifodeltiouRepeatedOfSxolikoEtos(db.Conn, etosID, 1, 1, False))
            ' After the delete, only the first runoff ballot is left.
            Assert.True(clsPsifodeltioRepeatedDB.DeletePsifodeltioRepeated(db.Conn, second))
            Assert.Single(clsPsifodeltioRepeatedDB.GetAllPsifodeltiaRepeatedOfSxolikoEtos(db.Conn, etosID))
        End Using
    End Sub

    <Fact>
    Public Sub PreferencesKeepTheAdminCodeHash()
        Using db As New TestDatabase
            ' A new TestDatabase already holds a preferences row with ID 1.
            Assert.Equal(1, clsPreferencesDB.GetPreferences(db.Conn).ID)
            ' The string is stored and read back unchanged, so any hashing has to happen before
            ' this call.
            Assert.True(clsPreferencesDB.SaveAdminCodeHash(db.Conn, "abc"))
            Assert.Equal("abc", clsPreferencesDB.GetAdminCodeHash(db.Conn))
            Dim preferences = clsPreferencesDB.GetPreferences(db.Conn)
            preferences.AdminCodeHash = "def"
            Assert.True(clsPreferencesDB.SavePreferences(db.Conn, preferences))
            Assert.Equal("def", clsPreferencesDB.GetPreferences(db.Conn).AdminCodeHash)
        End Using
    End Sub

    <Fact>
    Public Sub ACancelledEditRestoresTheValuesAndAnEndedOneKeepsThem()
        Dim ypopsifios As New clsYpopsifios With {.Epwnymo = "Άλφας"}
        ' BeginEdit takes a snapshot that CancelEdit restores. After EndEdit, a CancelEdit has
        ' nothing to restore, so "Βήτας" stays.
        ypopsifios.BeginEdit()
        ypopsifios.Epwnymo = "Βήτας"
        ypopsifios.CancelEdit()
        Assert.Equal("Άλφας", ypopsifios.Epwnymo)
        ypopsifios.BeginEdit()
        ypopsifios.Epwnymo = "Βήτας"
        ypopsifios.EndEdit()
        ypopsifios.CancelEdit()
        Assert.Equal("Βήτας", ypopsifios.Epwnymo)

        ' clsPsifodeltio behaves the same way for ArithmosYpopsifiou1. None of this touches a
        ' database.
        Dim psifodeltio As New clsPsifodeltio With {.ArithmosYpopsifiou1 = 3}
        psifodeltio.BeginEdit()
        psifodeltio.ArithmosYpopsifiou1 = 4
        psifodeltio.CancelEdit()
        Assert.Equal(3, psifodeltio.ArithmosYpopsifiou1)
    End Sub

End Class
