' Tallies the ballots of a repeated vote for one school year and turns them into ranked results
' for two candidate lists. The helper copies one reader row of candidate data into a result
' object. The main function reads every ballot row for the year and classifies it as valid, blank
' or invalid. It counts votes per candidate by matching the candidate numbers on each ballot
' against the supplied lists, and writes the totals into the statistics object. It then stores
' each candidate's votes and share, ranks each list by votes and returns the top entries of each.
Imports Sellemex.WPF.Classes

Public Class clsApotelesmaRepeatedInProgressDB

    ''' <summary>
    ''' Fills the given object from the current row of an open reader, so the reader must already be
    ''' positioned on a row that has these columns; Status is always reset to Normal.
    ''' </summary>
    Shared Sub SetYpopsifiosRepeatedForApotelesmaRepeatedInProgressObject(ByRef ypopsifiosRepeatedForApotelesmaRepeatedInProgress As clsApotelesmaInProgress, ByRef reader As OleDb.OleDbDataReader)

        With ypopsifiosRepeatedForApotelesmaRepeatedInProgress
            .YpopsifiosID = clsDataTools.GetDBValueLong(reader("ΥΠΟΨΗΦΙΟΣ_ΠΡΩΤΗΣ_ID"))
            .SxolikoEtosID = clsDataTools.GetDBValueLong(reader("ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID"))
            .ArithmosYpopsifiou = clsDataTools.GetDBValueInteger(reader("ΑΡΙΘΜΟΣ_ΥΠΟΨΗΦΙΟΥ"))
            .Epwnymo = reader("ΕΠΩΝΥΜΟ").ToString()
            .Onoma = reader("ΟΝΟΜΑ").ToString()
            .Tmima = reader("ΤΜΗΜΑ").ToString()
            .TyposYpopsifiou = clsDataTools.GetDBValueByte(reader("ΤΥΠΟΣ"))
            .Status = clsApotelesma.StatusEnum.Normal

        End With

    End Sub

    ''' <summary>
    ''' Changes the objects in both input lists in place, setting ArithmosPsifon, PosostoPsifon and
    ''' AA. Returns False if the connection is not open or any exception occurs, and in that case
    ''' some ByRef outputs may already be partly written.
    ''' </summary>
    Public Shared Function GetScreenshotApotelesmaRepeated(strConn As String, _
                                                           sxolikoEtosID As Long, _
                                                           nbrYpopsifioiRepeatedToShow As Integer, _
                                                           ByRef listYpopsifioiRepeatedForTaktikaForApotelesmaRepeatedInProgress As List(Of clsApotelesmaInProgress), _
                                                           ByRef listYpopsifioiRepeatedForAnapliromatikaForApotelesmaRepeatedInProgress As List(Of clsApotelesmaInProgress), _
                                                           ByRef statistika As clsStatistika, _
                                                           ByRef newListYpopsifioiRepeatedForTaktikaForApotelesmaRepeatedInProgressSortedByAAandFiltered As List(Of clsApotelesmaInProgress), _
                                                           ByRef newListYpopsifioiRepeatedForAnapliromatikaForApotelesmaRepeatedInProgressSortedByAAandFiltered As List(Of clsApotelesmaInProgress)) As Boolean


        Try
            Dim arithmosPsifodeltionRepeated As Integer = 0
            Dim arithmosPsifodeltionRepeatedEgyrwn As Integer = 0
            Dim arithmosPsifodeltionRepeatedLefkwn As Integer = 0
            Dim arithmosPsifodeltionRepeatedAkyrwn As Integer = 0

            Dim arithmosYpopsifiwnRepeatedTaktika As Integer = listYpopsifioiRepeatedForTaktikaForApotelesmaRepeatedInProgress.Count
            Dim arithmosYpopsifiwnRepeatedAnapliromatika As Integer = listYpopsifioiRepeatedForAnapliromatikaForApotelesmaRepeatedInProgress.Count

            ' Each array gets Count+1 slots because VB array bounds are upper indexes, and only
            ' slots 0 to Count-1 are used. Slot i holds the votes for the candidate at position i
            ' of the matching list.
            Dim arrayArithmosPsifonTaktikonRepeated(arithmosYpopsifiwnRepeatedTaktika) As Integer
            Dim arrayArithmosPsifonAnapliromatikonRepeated(arithmosYpopsifiwnRepeatedAnapliromatika) As Integer

            ' Candidate numbers are taken in list order so that IndexOf returns the candidate's
            ' tally slot. If a number appears twice, IndexOf finds only the first, so all its
            ' votes go to that entry.
            Dim listArithmoiYpopsifiwnForTaktikaForApotelesmaRepeatedInProgress As List(Of Integer) = listYpopsifioiRepeatedForTaktikaForApotelesmaRepeatedInProgress.Select(Function(ypopsRepeated) ypopsRepeated.ArithmosYpopsifiou).ToList()
            Dim listArithmoiYpopsifiwnForAnapliromatikaForApotelesmaRepeatedInProgress As List(Of Integer) = listYpopsifioiRepeatedForAnapliromatikaForApotelesmaRepeatedInProgress.Select(Function(ypopsRepeated) ypopsRepeated.ArithmosYpopsifiou).ToList()

            Using con = New OleDb.OleDbConnection(strConn)
                con.Open()
                If con.State = ConnectionState.Open Then
                    ' OleDb binds the ? placeholder by position, so the parameter name added below
                    ' does not affect the binding.
                    Using cmd = New OleDb.OleDbCommand("SELECT * FROM ΨΗΦΟΔΕΛΤΙΑ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ WHERE ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID=? ", con)
                        cmd.CommandType = CommandType.Text


                        cmd.Parameters.AddWithValue("ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID", sxolikoEtosID)

                        Dim reader As OleDb.OleDbDataReader = cmd.ExecuteReader()
                        Dim indexArithmouYpopsifiou As Integer = 0
                        Dim indexArithmouYpopsifiouAnapliromatiko As Integer = 0

                        ' Each row is one ballot; the ballot total is counted here but is not
                        ' copied into statistika.
                        While reader.Read()

                            arithmosPsifodeltionRepeated += 1

                            Dim psifodeltioRepeated As New clsPsifodeltioRepeated
                            clsPsifodeltioRepeatedDB.SetPsifodeltioRepeatedObject(psifodeltioRepeated, reader)

                            With psifodeltioRepeated
                                ' An invalid ballot is counted only as Akyra and its candidate
                                ' numbers are ignored.
                                If .Egyro = True Then

                                    arithmosPsifodeltionRepeatedEgyrwn += 1

                                    ' A valid ballot is blank only when neither side names a
                                    ' positive candidate number. For example, Taktika 0 and
                                    ' Anapliromatika 5 is not blank, and it gives one vote to the
                                    ' candidate numbered 5 in the second list.
                                    If .ArithmosYpopsifiouForTaktika <= 0 And .ArithmosYpopsifiouForAnapliromatika <= 0 Then
                                        arithmosPsifodeltionRepeatedLefkwn += 1
                                    Else
                                        Dim arithmosYpopsifiouTaktikon As Integer = .ArithmosYpopsifiouForTaktika
                                        If arithmosYpopsifiouTaktikon > 0 Then
                                            indexArithmouYpopsifiou = listArithmoiYpopsifiwnForTaktikaForApotelesmaRepeatedInProgress.IndexOf(arithmosYpopsifiouTaktikon)
                                            ' A number not found in the list gives IndexOf -1 and
                                            ' adds no vote, yet the ballot is still counted as
                                            ' valid.
                                            If indexArithmouYpopsifiou >= 0 Then
                                                arrayArithmosPsifonTaktikonRepeated(indexArithmouYpopsifiou) += 1
                                            End If
                                        End If
                                        arithmosYpopsifiouTaktikon = Nothing

                                        Dim arithmosYpopsifiouAnapliromatikon As Integer = .ArithmosYpopsifiouForAnapliromatika
                                        ' The two sides are tallied separately, so one ballot can
                                        ' add a vote in both lists.
                                        If arithmosYpopsifiouAnapliromatikon > 0 Then
                                            indexArithmouYpopsifiouAnapliromatiko = listArithmoiYpopsifiwnForAnapliromatikaForApotelesmaRepeatedInProgress.IndexOf(arithmosYpopsifiouAnapliromatikon)
                                            If indexArithmouYpopsifiouAnapliromatiko >= 0 Then
                                                arrayArithmosPsifonAnapliromatikonRepeated(indexArithmouYpopsifiouAnapliromatiko) += 1
                                            End If
                                        End If
                                        arithmosYpopsifiouAnapliromatikon = Nothing
                                    End If

                                Else
                                    arithmosPsifodeltionRepeatedAkyrwn += 1
                                End If
                            End With

                        End While


                        con.Close()

                        ' Only the valid, invalid and blank counts are written; the shares below
                        ' rely on statistika.SynoloPsifodeltion as clsStatistika reports it after
                        ' these assignments.
                        With statistika
                            .SxolikoEtosID = sxolikoEtosID
                            .Egyra = arithmosPsifodeltionRepeatedEgyrwn
                            .Akyra = arithmosPsifodeltionRepeatedAkyrwn
                            .Lefka = arithmosPsifodeltionRepeatedLefkwn
                        End With

                        ' The index starts at -1 and is raised before use, so the first candidate
                        ' reads slot 0 and stays aligned with the IndexOf positions used above.
                        Dim indexYpopsRepeated = -1

                        For Each ypops In listYpopsifioiRepeatedForTaktikaForApotelesmaRepeatedInProgress
                            indexYpopsRepeated += 1
                            With ypops
                                .ArithmosPsifon = arrayArithmosPsifonTaktikonRepeated(indexYpopsRepeated)
                                ' The share is a fraction, not a percent. For example, 30 votes
                                ' out of a total of 120 gives 0.25, and a total of zero or less
                                ' gives 0.0 instead of dividing by zero.
                                .PosostoPsifon = If(statistika.SynoloPsifodeltion > 0, .ArithmosPsifon / statistika.SynoloPsifodeltion, 0.0)
                            End With
                        Next

                        indexYpopsRepeated = -1

                        For Each ypops In listYpopsifioiRepeatedForAnapliromatikaForApotelesmaRepeatedInProgress
                            indexYpopsRepeated += 1
                            With ypops
                                .ArithmosPsifon = arrayArithmosPsifonAnapliromatikonRepeated(indexYpopsRepeated)
                                .PosostoPsifon = If(statistika.SynoloPsifodeltion > 0, .ArithmosPsifon / statistika.SynoloPsifodeltion, 0.0)
                            End With
                        Next

                        ' OrderByDescending is a stable sort, so tied candidates keep their
                        ' original list order. AA then becomes the rank from 1 to n, written onto
                        ' the same objects held by the input list.
                        Dim newListYpopsifioiRepeatedForTaktikaForApotelesmaRepeatedInProgress As List(Of clsApotelesmaInProgress) = listYpopsifioiRepeatedForTaktikaForApotelesmaRepeatedInProgress.OrderByDescending(Function(ypops) ypops.ArithmosPsifon).ToList()

                        Dim indexYpopsAA As Integer = 0

                        For Each ypops In newListYpopsifioiRepeatedForTaktikaForApotelesmaRepeatedInProgress
                            indexYpopsAA += 1
                            With ypops
                                .AA = indexYpopsAA
                            End With
                        Next

                        ' Keeps the ranks from 1 up to nbrYpopsifioiRepeatedToShow, so a value of
                        ' zero or less gives an empty list. Ties do not share a rank, so exactly
                        ' min(n, limit) entries are kept.
                        newListYpopsifioiRepeatedForTaktikaForApotelesmaRepeatedInProgressSortedByAAandFiltered = newListYpopsifioiRepeatedForTaktikaForApotelesmaRepeatedInProgress.OrderBy(Function(ypops) ypops.AA).Where(Function(ypops) ypops.AA <= nbrYpopsifioiRepeatedToShow).ToList()

                        ' The second list is ranked the same way, with its own AA sequence that
                        ' starts again at 1.
                        Dim newListYpopsifioiRepeatedForAnapliromatikaForApotelesmaRepeatedInProgress As List(Of clsApotelesmaInProgress) = listYpopsifioiRepeatedForAnapliromatikaForApotelesmaRepeatedInProgress.OrderByDescending(Function(ypops) ypops.ArithmosPsifon).ToList()

                        indexYpopsAA = 0

                        For Each ypops In newListYpopsifioiRepeatedForAnapliromatikaForApotelesmaRepeatedInProgress
                            indexYpopsAA += 1
                            With ypops
                                .AA = indexYpopsAA
                            End With
                        Next

                        newListYpopsifioiRepeatedForAnapliromatikaForApotelesmaRepeatedInProgressSortedByAAandFiltered = newListYpopsifioiRepeatedForAnapliromatikaForApotelesmaRepeatedInProgress.OrderBy(Function(ypops) ypops.AA).Where(Function(ypops) ypops.AA <= nbrYpopsifioiRepeatedToShow).ToList()

                    End Using

                Else
                    ' Reached only when Open returns without error but the state is not Open; no
                    ' outputs have been written at this point.
                    Return False

                End If

            End Using

            Return True

        Catch ex As Exception
            ' Database, parameter and conversion errors are all reduced to False with no detail
            ' kept, so callers cannot tell which step failed.
            Return False
        End Try


    End Function

End Class
