''' <summary>
''' Runs the first-round and runoff counts end to end against a TestDatabase: candidates and ballots
''' are added, a Compute method writes the result, and the stored result, statistics and praktiko
''' are read back and checked. ResultTests covers a plain first round and the live in-progress view,
''' which fills lists in place without writing a result. RunoffTests builds all but one scenario on
''' FirstRoundWithTies, whose two ties straddle the cut-offs and so create runoff candidates. Runoff
''' ballots then go through ComputeRepeated, and a tie that survives the runoff goes to
''' ComputeKlirosi. The first-round compute must succeed before there are runoff candidates to vote
''' on.
''' </summary>
Public Class ResultTests

    <Fact>
    Public Sub FirstRoundResultCountsEveryCandidateAndWritesTheMinutes()
        Using db As New TestDatabase
            Dim etosID = NewSxolikoEtos(db)
            Dim ids = AddYpopsifioi(db, etosID, "Α", "Β", "Γ", "Δ", "Ε")
            Dim melosID = AddMelos(db, etosID)
            ' The assertions below show how these ballots are read: after the ballot number come
            ' candidate numbers. Candidate 5 is on four ballots, 4 on three, 3 on two, 1 on one
            ' and 2 on none, and ballot 5 names nobody.
            AddPsifodeltio(db, etosID, melosID, 1, 5, 4, 3, 1)
            AddPsifodeltio(db, etosID, melosID, 2, 5, 4, 3)
            AddPsifodeltio(db, etosID, melosID, 3, 5, 4)
            AddPsifodeltio(db, etosID, melosID, 4, 5)
            AddPsifodeltio(db, etosID, melosID, 5)

            ' A return of 0 means the compute succeeded. It takes the candidate IDs straight from
            ' GetAllYpopsifioiIDsOfSxolikoEtos.
            Assert.Equal(0, clsApotelesmaDB.ComputeApotelesmaPsifoforiaFirst(db.Conn, etosID, clsYpopsifiosDB.GetAllYpopsifioiIDsOfSxolikoEtos(db.Conn, etosID)))

            Dim result = clsApotelesmaDB.GetApotelesmaOfSxolikoEtos(db.Conn, etosID)
            ' The result runs by votes, highest first, and still lists Β with 0 votes.
            Assert.Equal({"Ε", "Δ", "Γ", "Α", "Β"}, result.Select(Function(a) a.Epwnymo))
            Assert.Equal({4, 3, 2, 1, 0}, result.Select(Function(a) a.ArithmosPsifon))
            Dim statistika = clsApotelesmaDB.GetStatistikaOfSxolikoEtos(db.Conn, etosID)
            ' The blank ballot counts as one of the five Egyra and also as the single Lefka, while
            ' Akyra stays 0.
            Assert.Equal({5, 0, 1}, {statistika.Egyra, statistika.Akyra, statistika.Lefka})
            Dim praktiko = clsPraktikoMelosDB.GetPraktikoOfSxolikoEtos(db.Conn, etosID)
            ' The praktiko follows the vote order with positions 1 to 5. No position is tied, so
            ' nothing is flagged, no runoff candidates are made, and the repeated status stays
            ' NotRequired.
            Assert.Equal({ids(4), ids(3), ids(2), ids(0), ids(1)}, praktiko.Select(Function(p) p.YpopsifiosID))
            Assert.Equal({1, 2, 3, 4, 5}, praktiko.Select(Function(p) p.ThesiStoPraktiko))
            Assert.DoesNotContain(praktiko, Function(p) p.TeleytaiaThesiIsobathmos)
            Assert.Empty(clsYpopsifiosRepeatedDB.GetAllYpopsifioiRepeatedOfSxolikoEtos(db.Conn, etosID))
            Assert.Equal(clsSxolikoEtos.StatusPsifoforiaRepeatedEnum.NotRequired, clsSxolikoEtosDB.GetStatusPsifoforiaRepeated(db.Conn, etosID))
        End Using
    End Sub

    <Fact>
    Public Sub LiveResultsShowVotesSharesAndRanksWithoutWriting()
        Using db As New TestDatabase
            Dim etosID = NewSxolikoEtos(db)
            AddYpopsifioi(db, etosID, "Α", "Β", "Γ")
            Dim melosID = AddMelos(db, etosID)
            AddPsifodeltio(db, etosID, melosID, 1, 2, 3)
            AddPsifodeltio(db, etosID, melosID, 2, 2)
            AddPsifodeltio(db, etosID, melosID, 3)

            Dim list = clsYpopsifiosDB.GetAllYpopsifioiForApotelesmaInProgress(db.Conn, etosID)
            Dim statistika As New clsStatistika, shown As List(Of clsApotelesmaInProgress) = Nothing
            Assert.True(clsApotelesmaInProgressDB.GetScreenshotApotelesmaFirst(db.Conn, etosID, 2, list, statistika, shown))
            ' ArithmosPsifon is set on each item in the list's own order: candidate 1 has 0 votes,
            ' candidate 2 has 2 and candidate 3 has 1.
            Assert.Equal({0, 2, 1}, list.Select(Function(y) y.ArithmosPsifon))
            Assert.Equal(2 / 3, list(1).PosostoPsifon, 6)
            ' shown ranks the candidates who got votes: 2 before 3, with AA 1 and 2. That is two
            ' entries, matching the 2 passed in.
            Assert.Equal({2, 3}, shown.Select(Function(y) y.ArithmosYpopsifiou))
            Assert.Equal({1, 2}, shown.Select(Function(y) y.AA))
            Assert.Equal({3, 1}, {statistika.Egyra, statistika.Lefka})
            Dim changed As New List(Of String)
            AddHandler statistika.PropertyChanged, Sub(sender, e) changed.Add(e.PropertyName)
            statistika.Akyra = 1
            ' Setting Akyra raises PropertyChanged for Akyra first, then for the total and all
            ' three percentages, in this order.
            Assert.Equal({"Akyra", "SynoloPsifodeltion", "EgyraPososto", "AkyraPososto", "LefkaPososto"}, changed)
            Assert.Empty(clsApotelesmaDB.GetApotelesmaOfSxolikoEtos(db.Conn, etosID))
        End Using
    End Sub

End Class

''' <summary>
''' The cut-offs come from FirstRoundWithTies: its regular tie is at candidates 15/16 and its
''' substitute tie at 20/21.
''' </summary>
Public Class RunoffTests

    ''' <summary>
    ''' 22 candidates: 1–14 on 39…26 votes, 15 and 16 tied on 20 across the regular cut-off,
    ''' 17–19 on 15…13, 20 and 21 tied on 10 across the substitute cut-off, 22 on 5.
    ''' </summary>
    Private Shared Function FirstRoundWithTies(db As TestDatabase, ByRef melosID As Long) As Long
        Dim etosID = NewSxolikoEtos(db)
        AddYpopsifioi(db, etosID, Enumerable.Range(1, 22).Select(Function(n) "Υ" & n.ToString("00")).ToArray())
        melosID = AddMelos(db, etosID)
        Vote(db, etosID, melosID, 39, 38, 37, 36, 35, 34, 33, 32, 31, 30, 29, 28, 27, 26, 20, 20, 15, 14, 13, 10, 10, 5)
        ' A failing first-round compute stops the test here, before any runoff step can run on a
        ' bad setup.
        Assert.Equal(0, clsApotelesmaDB.ComputeApotelesmaPsifoforiaFirst(db.Conn, etosID, clsYpopsifiosDB.GetAllYpopsifioiIDsOfSxolikoEtos(db.Conn, etosID)))
        Return etosID
    End Function

    <Fact>
    Public Sub TiesAcrossTheCutOffGoToTheRunoff()
        Using db As New TestDatabase
            Dim melosID As Long
            Dim etosID = FirstRoundWithTies(db, melosID)

            Dim praktiko = clsPraktikoMelosDB.GetPraktikoOfSxolikoEtos(db.Conn, etosID)
            ' Candidate 22, who is last on 5 votes, gets no praktiko row, leaving 21.
            Assert.Equal(21, praktiko.Count)
            Assert.Equal({15, 16}, praktiko.Where(Function(p) p.TeleytaiaThesiIsobathmos AndAlso p.TyposMelous = 1).Select(Function(p) p.ArithmosYpopsifiou))
            Assert.Equal({20, 21}, praktiko.Where(Function(p) p.TeleytaiaThesiIsobathmos AndAlso p.TyposMelous = 2).Select(Function(p) p.ArithmosYpopsifiou))
            Assert.Equal(clsSxolikoEtos.StatusPsifoforiaRepeatedEnum.Pending, clsSxolikoEtosDB.GetStatusPsifoforiaRepeated(db.Conn, etosID))

            ' Each tie puts both of its candidates into the runoff, two of type 1 and two of type
            ' 2.
            Assert.Equal(4, clsYpopsifiosRepeatedDB.GetAllYpopsifioiRepeatedOfSxolikoEtos(db.Conn, etosID).Count)
            Assert.Equal({15, 16}, clsYpopsifiosRepeatedDB.GetYpopsifioiRepeatedOfSxolikoEtos(db.Conn, etosID, 1).Select(Function(y) y.ArithmosYpopsifiou).OrderBy(Function(n) n))
            Dim ids = clsYpopsifiosRepeatedDB.GetIDsYpopsifionRepeatedOfSxolikoEtos(db.Conn, etosID, 2)
            Dim arithmoi = clsYpopsifiosRepeatedDB.GetArithmoiYpopsifionRepeatedOfSxolikoEtos(db.Conn, etosID, 2)
            ' The ID list and the number list are kept in the same order position by position,
            ' which ComputeRepeated relies on when it passes both.
            Assert.Equal(arithmoi, ids.Select(Function(id) clsYpopsifiosDB.GetYpopsifios(db.Conn, id).ArithmosYpopsifiou))
            Assert.Equal(2, clsYpopsifiosRepeatedDB.GetPlithosYpopsifionRepeatedOfSxolikoEtos(db.Conn, etosID, 2))
            Dim ypopsifios = clsYpopsifiosRepeatedDB.GetAllYpopsifioiRepeatedOfSxolikoEtos(db.Conn, etosID).First()
            ' The copy made by CopyFrom keeps the same YpopsifiosID.
            Assert.Equal(ypopsifios.YpopsifiosID, clsYpopsifiosRepeatedDB.CopyFrom(ypopsifios).YpopsifiosID)
        End Using
    End Sub

    <Fact>
    Public Sub RunoffResultLeavesATieToTheDrawAndCompletesWhenItIsBroken()
        Using db As New TestDatabase
            Dim melosID As Long
            Dim etosID = FirstRoundWithTies(db, melosID)
            ' The arguments are the ballot number, then the regular choice, then the substitute
            ' choice. Four ballots give 15 three votes, 16 one, and 20 and 21 two each.
            VoteRepeated(db, etosID, melosID, 1, 15, 20)
            VoteRepeated(db, etosID, melosID, 2, 15, 21)
            VoteRepeated(db, etosID, melosID, 3, 15, 20)
            VoteRepeated(db, etosID, melosID, 4, 16, 21)

            Assert.Equal(0, ComputeRepeated(db, etosID))
            ' The substitute tie survives the runoff, so the draw is set to Pending with 20 and 21
            ' in its list, and candidate 15 takes the last regular place.
            Assert.Equal({3, 1, 2, 2}, clsApotelesmaRepeatedDB.GetApotelesmaRepeatedOfSxolikoEtos(db.Conn, etosID).Select(Function(a) a.ArithmosPsifon))
            Assert.Equal(4, clsApotelesmaRepeatedDB.GetStatistikaRepeatedOfSxolikoEtos(db.Conn, etosID).Egyra)
            Dim praktiko = clsPraktikoMelosDB.GetPraktikoRepeatedOfSxolikoEtos(db.Conn, etosID)
            Assert.Equal(Enumerable.Range(1, 21), praktiko.Select(Function(p) p.ArithmosYpopsifiou))
            Assert.Equal(Enumerable.Range(1, 21), praktiko.Select(Function(p) p.ThesiStoPraktiko))
            Assert.Equal(15, praktiko.Where(Function(p) p.TyposMelous = 1).Count())
            Assert.Equal({20, 21}, praktiko.Where(Function(p) p.TeleytaiaThesiIsobathmos).Select(Function(p) p.ArithmosYpopsifiou))
            Assert.Equal(clsSxolikoEtos.StatusKlirosiEnum.Pending, clsSxolikoEtosDB.GetSxolikoEtos(db.Conn, etosID).StatusKlirosi)
            Assert.Equal({20, 21}, clsYpopsifiosRepeatedKlirosiDB.GetAllYpopsifioiRepeatedKlirosiOfSxolikoEtos(db.Conn, etosID).Select(Function(k) k.ArithmosYpopsifiou))

            ' This ballot names no regular candidate (-1) and gives 20 its third vote. The
            ' recompute breaks the tie, empties the draw list and completes the runoff.
            VoteRepeated(db, etosID, melosID, 5, -1, 20)
            Assert.Equal(0, ComputeRepeated(db, etosID))
            Assert.Equal(clsSxolikoEtos.StatusPsifoforiaRepeatedEnum.Completed, clsSxolikoEtosDB.GetStatusPsifoforiaRepeated(db.Conn, etosID))
            Assert.Empty(clsYpopsifiosRepeatedKlirosiDB.GetAllYpopsifioiRepeatedKlirosiOfSxolikoEtos(db.Conn, etosID))
            Assert.Equal(3, clsPraktikoMelosDB.GetPraktikoRepeatedOfSxolikoEtos(db.Conn, etosID).Single(Function(p) p.ArithmosYpopsifiou = 20).ArithmosPsifonRepeated)
        End Using
    End Sub

    <Fact>
    Public Sub ATieBrokenInTheRunoffLeavesNoOneToTheDraw()
        Using db As New TestDatabase
            Dim etosID = NewSxolikoEtos(db)
            AddYpopsifioi(db, etosID, "Α", "Β", "Γ", "Δ", "Ε")
            Dim melosID = AddMelos(db, etosID)
            ' Candidates 4 and 5 tie on 1 vote each.
            Vote(db, etosID, melosID, 4, 3, 2, 1, 1)
            Assert.Equal(0, clsApotelesmaDB.ComputeApotelesmaPsifoforiaFirst(db.Conn, etosID, clsYpopsifiosDB.GetAllYpopsifioiIDsOfSxolikoEtos(db.Conn, etosID)))
            ' The single runoff vote for candidate 4 breaks that tie, so nothing is left for a
            ' draw.
            VoteRepeated(db, etosID, melosID, 1, 4, -1)

            Assert.Equal(0, ComputeRepeated(db, etosID))
            Assert.Empty(clsYpopsifiosRepeatedKlirosiDB.GetAllYpopsifioiRepeatedKlirosiOfSxolikoEtos(db.Conn, etosID))
            Assert.Equal(clsSxolikoEtos.StatusPsifoforiaRepeatedEnum.Completed, clsSxolikoEtosDB.GetStatusPsifoforiaRepeated(db.Conn, etosID))
        End Using
    End Sub

    <Fact>
    Public Sub TheDrawFillsThePlaceOnceAndCompletes()
        Using db As New TestDatabase
            Dim melosID As Long
            Dim etosID = FirstRoundWithTies(db, melosID)
            VoteRepeated(db, etosID, melosID, 1, 15, 20)
            VoteRepeated(db, etosID, melosID, 2, 16, 21)
            ' 15 beats 16 by 2 to 1, while 20 and 21 stay level on one vote each, which sends the
            ' substitute place to the draw.
            VoteRepeated(db, etosID, melosID, 3, 15, -1)
            ComputeRepeated(db, etosID)

            Dim klirosi = clsYpopsifiosRepeatedKlirosiDB.GetAllYpopsifioiRepeatedKlirosiOfSxolikoEtos(db.Conn, etosID)
            Dim anapliromatika = klirosi.Where(Function(k) k.Typos = 2).ToList()
            Assert.Equal(2, anapliromatika.Count)
            ' The regular list passed in is empty and only the two tied substitutes go in. The
            ' method returns 0, and exactly one of the two ends with Klirothike -1.
            Assert.Equal(0, clsKlirosiDB.ComputeKlirosi(New List(Of clsYpopsifiosRepeatedKlirosi), anapliromatika, db.Conn, etosID, 0, 1, False, True))

            Dim drawn = anapliromatika.Single(Function(k) k.Klirothike = -1)
            ' The stored draw rows agree with the in-memory result: only the drawn candidate has a
            ' non-zero Klirothike.
            Assert.Equal({drawn.ArithmosYpopsifiou}, clsYpopsifiosRepeatedKlirosiDB.GetAllYpopsifioiRepeatedKlirosiOfSxolikoEtos(db.Conn, etosID).Where(Function(k) k.Klirothike <> 0).Select(Function(k) k.ArithmosYpopsifiou))
            Dim praktiko = clsPraktikoMelosDB.GetPraktikoKlirosiSxolikoEtos(db.Conn, etosID)
            Assert.Equal(Enumerable.Range(1, 20), praktiko.Select(Function(p) p.ThesiStoPraktiko))
            ' The draw praktiko has 20 places: candidates 1 to 19 in order, then the drawn one,
            ' while the other tied candidate drops out.
            Assert.Equal(Enumerable.Range(1, 19).Append(drawn.ArithmosYpopsifiou), praktiko.Select(Function(p) p.ArithmosYpopsifiou))
            Assert.Equal(20, clsPraktikoMelosDB.GetPlithosMeliInPraktikoKlirosisOfSxolikoEtos(db.Conn, etosID))
            Assert.Equal(clsSxolikoEtos.StatusKlirosiEnum.Completed, clsSxolikoEtosDB.GetSxolikoEtos(db.Conn, etosID).StatusKlirosi)

            Assert.True(clsSxolikoEtosDB.DeleteKlirosi(db.Conn, etosID))
            Assert.Equal(0, clsPraktikoMelosDB.GetPlithosMeliInPraktikoKlirosisOfSxolikoEtos(db.Conn, etosID))
            Assert.All(clsYpopsifiosRepeatedKlirosiDB.GetAllYpopsifioiRepeatedKlirosiOfSxolikoEtos(db.Conn, etosID), Sub(k) Assert.Equal(0, k.Klirothike))

            clsKlirosiDB.ComputeKlirosi(New List(Of clsYpopsifiosRepeatedKlirosi), anapliromatika, db.Conn, etosID, 0, 1, False, True)
            clsPsifoforosDB.SaveListKodikoiPsifoforon(db.Conn, clsPsifoforosDB.CreateListKodikonPsifoforon(etosID, 2, 1, 2), etosID, 2)
            ' Deleting the etos after a redrawn draw and saved runoff codes leaves
            ' RowsOfSxolikoEtos at 0.
            Assert.True(clsSxolikoEtosDB.DeleteSxolikoEtos(db.Conn, etosID))
            Assert.Equal(0, db.RowsOfSxolikoEtos(etosID))
        End Using
    End Sub

    <Fact>
    Public Sub LiveRunoffResultsShowVotesAndRanksWithoutWriting()
        Using db As New TestDatabase
            Dim melosID As Long
            Dim etosID = FirstRoundWithTies(db, melosID)
            ' 16 gets both regular votes and 21 the only substitute vote, so shownTaktika and
            ' shownAnapliromatika each run from most to fewest votes.
            VoteRepeated(db, etosID, melosID, 1, 16, 21)
            VoteRepeated(db, etosID, melosID, 2, 16, -1)

            Dim taktika = clsYpopsifiosRepeatedDB.GetAllYpopsifioiRepeatedForApotelesmaRepeatedInProgress(db.Conn, etosID, 1)
            Dim anapliromatika = clsYpopsifiosRepeatedDB.GetAllYpopsifioiRepeatedForApotelesmaRepeatedInProgress(db.Conn, etosID, 2)
            Dim statistika As New clsStatistika, shownTaktika As List(Of clsApotelesmaInProgress) = Nothing, shownAnapliromatika As List(Of clsApotelesmaInProgress) = Nothing
            ' The 5 passed in is larger than either runoff list, so all candidates appear. The
            ' live call reads ballots without storing a runoff result.
            Assert.True(clsApotelesmaRepeatedInProgressDB.GetScreenshotApotelesmaRepeated(db.Conn, etosID, 5, taktika, anapliromatika, statistika, shownTaktika, shownAnapliromatika))
            Assert.Equal({16, 15}, shownTaktika.Select(Function(y) y.ArithmosYpopsifiou))
            Assert.Equal({2, 0}, shownTaktika.Select(Function(y) y.ArithmosPsifon))
            Assert.Equal({21, 20}, shownAnapliromatika.Select(Function(y) y.ArithmosYpopsifiou))
            ' 1.0 means both of the two valid ballots chose 16.
            Assert.Equal(1.0, shownTaktika(0).PosostoPsifon)
            Assert.Equal(2, statistika.Egyra)
            Assert.Empty(clsApotelesmaRepeatedDB.GetApotelesmaRepeatedOfSxolikoEtos(db.Conn, etosID))
        End Using
    End Sub

    Private Shared Function ComputeRepeated(db As TestDatabase, etosID As Long) As Byte
        ' The IDs and numbers of regular (1) and substitute (2) runoff candidates are each read in
        ' matching order and passed as pairs. A 0 return is the success the tests expect.
        Return clsApotelesmaRepeatedDB.ComputeApotelesmaPsifoforiRepeated(db.Conn, etosID,
            clsYpopsifiosRepeatedDB.GetIDsYpopsifionRepeatedOfSxolikoEtos(db.Conn, etosID, 1), clsYpopsifiosRepeatedDB.GetArithmoiYpopsifionRepeatedOfSxolikoEtos(db.Conn, etosID, 1),
            clsYpopsifiosRepeatedDB.GetIDsYpopsifionRepeatedOfSxolikoEtos(db.Conn, etosID, 2), clsYpopsifiosRepeatedDB.GetArithmoiYpopsifionRepeatedOfSxolikoEtos(db.Conn, etosID, 2))
    End Function

End Class
