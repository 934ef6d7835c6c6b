Imports System.Collections.ObjectModel

''' <summary>
''' Sets up what an election needs through the library's own calls, as the program does.
''' </summary>
Public Module Election

    Public Function NewSxolikoEtos(db As TestDatabase) As Long
        clsSxoleioDB.SaveSxoleio(db.Conn, New clsSxoleio With {.OnomaSxoleiou = "1ο Λύκειο"}, True)
        Dim sxoleioID = clsSxoleioDB.GetAllSxoleia(db.Conn).Single().ID
        clsSxolikoEtosDB.SaveSxolikoEtos(db.Conn, New clsSxolikoEtos With {.SxoleioID = sxoleioID, .Perigrafi = "2014-2015"}, True)
        Return clsSxolikoEtosDB.GetAllSxolikaEtiOfSxoleio(db.Conn, sxoleioID).Single().ID
    End Function

    ''' <summary>
    ''' Candidates numbered 1…N in the order of the surnames given.
    ''' </summary>
    Public Function AddYpopsifioi(db As TestDatabase, etosID As Long, ParamArray epwnyma As String()) As Long()
        Dim list As New ObservableCollection(Of clsYpopsifios)
        For i = 0 To epwnyma.Length - 1
            list.Add(New clsYpopsifios With {.Epwnymo = epwnyma(i), .Onoma = "Ν", .Tmima = "Α1", .ArithmosYpopsifiou = i + 1})
        Next
        Assert.Equal("", clsYpopsifiosDB.SaveChanges(db.Conn, etosID, list))
        Return clsYpopsifiosDB.GetAllYpopsifioiIDsOfSxolikoEtos(db.Conn, etosID)
    End Function

    Public Function AddMelos(db As TestDatabase, etosID As Long) As Long
        Dim list As New ObservableCollection(Of clsMelosEforeftiki) From {New clsMelosEforeftiki With {.Epwnymo = "Παππάς", .Onoma = "Γ", .Tmima = "Γ1"}}
        clsMelosEforeftikiDB.SaveChanges(db.Conn, etosID, list)
        Return clsMelosEforeftikiDB.GetAllMeliEforeftikiOfSxolikoEtos(db.Conn, etosID).First().ID
    End Function

    ''' <summary>
    ''' A valid first-round ballot for the candidate numbers given (up to seven), or a blank one.
    ''' </summary>
    Public Function AddPsifodeltio(db As TestDatabase, etosID As Long, melosID As Long, arithmos As Integer, ParamArray ypopsifioi As Integer()) As Long
        Dim slots = ypopsifioi.Concat(Enumerable.Repeat(-1, 7)).ToArray()
        Dim psifodeltio As New clsPsifodeltio With {.SxolikoEtosID = etosID, .MelosEforeftikiID = melosID, .Egyro = True, .ArithmosPsifodeltiou = arithmos,
            .KodikosPsifoforou = arithmos.ToString("0000"),
            .ArithmosYpopsifiou1 = slots(0), .ArithmosYpopsifiou2 = slots(1), .ArithmosYpopsifiou3 = slots(2), .ArithmosYpopsifiou4 = slots(3),
            .ArithmosYpopsifiou5 = slots(4), .ArithmosYpopsifiou6 = slots(5), .ArithmosYpopsifiou7 = slots(6)}
        Dim id As Long
        Assert.True(clsPsifodeltioDB.SavePsifodeltio(db.Conn, psifodeltio, True, id))
        Return id
    End Function

    ''' <summary>
    ''' Valid first-round ballots, up to seven names each, giving candidate number i + 1 votes(i)
    ''' votes.
    ''' </summary>
    Public Sub Vote(db As TestDatabase, etosID As Long, melosID As Long, ParamArray votes As Integer())
        Dim left = votes.ToArray(), arithmos = 0
        While left.Any(Function(v) v > 0)
            Dim names = Enumerable.Range(1, left.Length).Where(Function(n) left(n - 1) > 0).OrderByDescending(Function(n) left(n - 1)).Take(7).ToArray()
            For Each n In names
                left(n - 1) -= 1
            Next
            arithmos += 1
            AddPsifodeltio(db, etosID, melosID, arithmos, names)
        End While
    End Sub

    ''' <summary>
    ''' A valid runoff ballot for a regular and a substitute candidate number (-1 for none).
    ''' </summary>
    Public Sub VoteRepeated(db As TestDatabase, etosID As Long, melosID As Long, arithmos As Integer, taktiko As Integer, anapliromatiko As Integer)
        Dim psifodeltio As New clsPsifodeltioRepeated With {.SxolikoEtosID = etosID, .MelosEforeftikiID = melosID, .Egyro = True, .ArithmosPsifodeltiou = arithmos,
            .KodikosPsifoforou = arithmos.ToString("0000"), .ArithmosYpopsifiouForTaktika = taktiko, .ArithmosYpopsifiouForAnapliromatika = anapliromatiko}
        Assert.True(clsPsifodeltioRepeatedDB.SavePsifodeltioRepeated(db.Conn, psifodeltio, True, 0))
    End Sub

End Module
