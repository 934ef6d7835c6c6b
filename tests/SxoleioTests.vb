''' <summary>
''' Runs the school data-access calls end to end against a throwaway database from TestDatabase,
''' then checks that each call returns its failure value when the database file cannot be opened.
''' The first test's steps depend on one another, since later asserts reuse IDs and the selection
''' set by earlier ones.
''' </summary>
Public Class SxoleioTests

    <Fact>
    Public Sub SavesUpdatesSelectsAndDeletesSchools()
        Using db As New TestDatabase
            Assert.True(clsSxoleioDB.SaveSxoleio(db.Conn, New clsSxoleio With {.OnomaSxoleiou = "Β Λύκειο"}, True))
            Assert.True(clsSxoleioDB.SaveSxoleio(db.Conn, New clsSxoleio With {.OnomaSxoleiou = "Α Λύκειο"}, True))

            Dim all = clsSxoleioDB.GetAllSxoleia(db.Conn)
            ' The schools were inserted as Β then Α but are expected back as Α first, so the
            ' listing comes in name order and all(1) is the Β school.
            Assert.Equal({"Α Λύκειο", "Β Λύκειο"}, all.Select(Function(s) s.OnomaSxoleiou))
            Dim b = all(1)
            b.OnomaSxoleiou = "Γ Λύκειο"
            Assert.True(clsSxoleioDB.SaveSxoleio(db.Conn, b, False))
            Assert.Equal("Γ Λύκειο", clsSxoleioDB.GetSxoleio(db.Conn, b.ID).OnomaSxoleiou)
            Assert.Equal("Γ Λύκειο", clsSxoleioDB.GetSxoleioName(db.Conn, b.ID))
            Assert.True(clsSxoleioDB.ExistsSxoleio(db.Conn, "Α Λύκειο"))
            ' After the rename, no row still carries the old name.
            Assert.False(clsSxoleioDB.ExistsSxoleio(db.Conn, "Β Λύκειο"))

            ' The first selection passes -1 as the previous school, and the second passes the
            ' currently selected one.
            Assert.True(clsSxoleioDB.SetEpilegmenoSxoleio(db.Conn, -1, all(0).ID))
            Assert.Equal(all(0).ID, clsSxoleioDB.GetEpilegmenoSxoleio(db.Conn).ID)
            Assert.True(clsSxoleioDB.SetEpilegmenoSxoleio(db.Conn, all(0).ID, b.ID))
            Assert.Equal(b.ID, clsSxoleioDB.GetEpilegmenoSxoleio(db.Conn).ID)

            clsSxolikoEtosDB.SaveSxolikoEtos(db.Conn, New clsSxolikoEtos With {.SxoleioID = b.ID, .Perigrafi = "2014-2015"}, True)
            clsSxolikoEtosDB.SaveSxolikoEtos(db.Conn, New clsSxolikoEtos With {.SxoleioID = b.ID, .Perigrafi = "2015-2016"}, True)
            ' Deleting the school must also remove its two school years, as the empty list below
            ' checks.
            Assert.True(clsSxoleioDB.DeleteSxoleio(db.Conn, b.ID))
            Assert.Empty(clsSxolikoEtosDB.GetAllSxolikaEtiOfSxoleio(db.Conn, b.ID))
            Assert.Equal({"Α Λύκειο"}, clsSxoleioDB.GetAllSxoleia(db.Conn).Select(Function(s) s.OnomaSxoleiou))
        End Using
    End Sub

    <Fact>
    Public Sub ACallOnAMissingDatabaseReturnsItsFailureValue()
        ' The file sits in a random folder that is never created, so opening it fails.
        Dim conn = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N"), "none.db")
        Dim messages As New IO.StringWriter, original = Console.Error
        ' Error output goes to a writer so the logged failure message can be checked, and it is
        ' restored at the end.
        Console.SetError(messages)
        Assert.Null(clsSxoleioDB.GetAllSxoleia(conn))
        Assert.Contains("Εύρεση Σχολείων", messages.ToString)
        Assert.False(clsSxoleioDB.SaveSxoleio(conn, New clsSxoleio With {.OnomaSxoleiou = "Α"}, True))
        Assert.Null(clsSxolikoEtosDB.GetSxolikoEtos(conn, 1))
        Assert.Null(clsPreferencesDB.GetPreferences(conn))
        Console.SetError(original)
    End Sub

End Class
