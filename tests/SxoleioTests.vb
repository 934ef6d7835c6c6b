Public Class SxoleioTests

    <Fact>
    Public Sub SavesSchoolsAndReadsThemBackByName()
        Using db As New TestDatabase
            Assert.True(clsSxoleioDB.SaveSxoleio(db.Conn, New clsSxoleio With {.OnomaSxoleiou = "Β Λύκειο"}, True))
            Assert.True(clsSxoleioDB.SaveSxoleio(db.Conn, New clsSxoleio With {.OnomaSxoleiou = "Α Λύκειο"}, True))

            Dim all = clsSxoleioDB.GetAllSxoleia(db.Conn)
            Assert.Equal({"Α Λύκειο", "Β Λύκειο"}, all.Select(Function(s) s.OnomaSxoleiou))
        End Using
    End Sub

End Class
