' Runs a random draw over the Taktika and Anapliromatika candidate lists for a school year, then
' rewrites that year's praktiko rows in the database inside one OleDb transaction. ComputeKlirosi
' drives the sequence: load the existing repeated praktiko, draw each list in memory, delete the
' year's old draw rows, write each candidate's Klirothike flag, compute praktiko positions and
' insert them. Each helper shows an error box and returns False instead of throwing, and any False
' makes the caller roll back, so the earlier delete and updates are undone. Candidate and praktiko
' objects are shared by reference and changed along the way, so the helpers must run in this
' order.
Imports System.Data.OleDb
Imports System.Windows


Public Class clsKlirosiDB
	''' <summary>
	''' Returns 2 unless every step succeeds and the transaction commits; only then does it return 0
	''' and set the year's status to Completed. A list whose flag is off, or whose seat count is
	''' zero or less, is not drawn and counts as finished.
	''' </summary>
	Public Shared Function ComputeKlirosi(ByRef listYpopsifioiRepeateadKlirosiForTaktika As List(Of clsYpopsifiosRepeatedKlirosi), _
																				ByRef listYpopsifioiRepeateadKlirosiForAnapliromatika As List(Of clsYpopsifiosRepeatedKlirosi), _
																				ByVal strConn As String, _
																				ByVal sxolikoEtosID As Long, _
																				ByVal theseisGiaKlirosiForTaktika As Integer, _
																				ByVal theseisGiaKlirosiForAnapliromatika As Integer, _
																				ByVal hasTaktika As Boolean, _
																				ByVal hasAnapliromatika As Boolean) As Byte

		Dim listPrakticoRepeated As New List(Of clsPraktikoMelos)
		Dim listPraktikoKlirosi As New List(Of clsPraktikoMelos)
		Dim globalResults As Byte

		globalResults = 2

		listPrakticoRepeated = clsPraktikoMelosDB.GetPraktikoRepeatedOfSxolikoEtos(strConn, sxolikoEtosID)


		'--------------- Ξεκινάει η Φάση της Επεξεργασίας
		Dim finishedTaktika, finishedAnapliromatika As Boolean

		' A Nothing result skips all work, so the method returns 2 with nothing written.
		If (Not listPrakticoRepeated Is Nothing) Then

			finishedTaktika = True
			If (hasTaktika AndAlso theseisGiaKlirosiForTaktika > 0) Then
				finishedTaktika = MakeKlirosiToList(listYpopsifioiRepeateadKlirosiForTaktika, theseisGiaKlirosiForTaktika)
			End If

			finishedAnapliromatika = True
			If (hasAnapliromatika AndAlso theseisGiaKlirosiForAnapliromatika > 0) Then
				finishedAnapliromatika = MakeKlirosiToList(listYpopsifioiRepeateadKlirosiForAnapliromatika, theseisGiaKlirosiForAnapliromatika)
			End If
		
			' Both draws must succeed before the database is touched. A failed draw returns 2 with
			' no writes, though its list may already hold reset or partly drawn Klirothike values.
			If (finishedTaktika And finishedAnapliromatika) Then

				Dim conn As OleDbConnection
				Dim transaction As OleDbTransaction
				Dim cmdDeletePraktikoKlirosi As OleDbCommand
				Dim cmdsInsertYpopsifioiApotelesmaKlirosiTaktika() As OleDbCommand
				Dim cmdsInsertYpopsifioiApotelesmaKlirosiAnapliromatika() As OleDbCommand
				Dim cmdsInsertPraktikoKlirosi() As OleDbCommand
				Dim numOfYpopsifioi, numOfYpopsifioiAnapliromatiko As Integer
				Dim numOfInserts As Integer
				Dim Finish As Boolean

				conn = New OleDbConnection(strConn)

				Using conn
					' Open is outside any Try, so a connection failure propagates to the caller;
					' the Using block still disposes the connection.
					conn.Open()

					If conn.State = ConnectionState.Open Then

						transaction = conn.BeginTransaction()
						cmdDeletePraktikoKlirosi = conn.CreateCommand()

						'---- Οργανώνει τους Πίνακες για την Αποθήκευση (Διαγραφή Πρακτικού της Κλήρωσης)
						Finish = PrepareTablesForApotelesmaKlirosi(conn, transaction, cmdDeletePraktikoKlirosi, sxolikoEtosID)

						' The delete runs first inside the transaction, so the inserts below
						' replace the year's previous rows, and a later rollback restores the old
						' rows.
						If (Finish) Then
							' Empty arrays by default, and their counts stay 0, so the disposal
							' loops below do nothing for a list whose flag is off.
							ReDim cmdsInsertYpopsifioiApotelesmaKlirosiAnapliromatika(-1)
							ReDim cmdsInsertYpopsifioiApotelesmaKlirosiTaktika(-1)

							numOfYpopsifioi = 0
							numOfYpopsifioiAnapliromatiko = 0

							If (hasTaktika) Then
								numOfYpopsifioi = listYpopsifioiRepeateadKlirosiForTaktika.Count
								' One command per candidate, matched to the list by index in
								' SaveApotelesmaKlirosi; these counts must equal the ones that
								' method derives from the same flags.
								ReDim cmdsInsertYpopsifioiApotelesmaKlirosiTaktika(numOfYpopsifioi)
								For i As Integer = 0 To (numOfYpopsifioi - 1)
									cmdsInsertYpopsifioiApotelesmaKlirosiTaktika(i) = conn.CreateCommand()
								Next
							End If

							If (hasAnapliromatika) Then
								numOfYpopsifioiAnapliromatiko = listYpopsifioiRepeateadKlirosiForAnapliromatika.Count
								ReDim cmdsInsertYpopsifioiApotelesmaKlirosiAnapliromatika(numOfYpopsifioiAnapliromatiko)
								For i As Integer = 0 To (numOfYpopsifioiAnapliromatiko - 1)
									cmdsInsertYpopsifioiApotelesmaKlirosiAnapliromatika(i) = conn.CreateCommand()
								Next
							End If

							'---- Αποθηκεύει το Αποτέλεσμα της Κλήρωσης στη Βάση [Ενημερώνει το ΚΛΗΡΩΘΗΚΕ]
							Finish = SaveApotelesmaKlirosi(conn, transaction, sxolikoEtosID, listYpopsifioiRepeateadKlirosiForTaktika, listYpopsifioiRepeateadKlirosiForAnapliromatika, cmdsInsertYpopsifioiApotelesmaKlirosiTaktika, cmdsInsertYpopsifioiApotelesmaKlirosiAnapliromatika, hasTaktika, hasAnapliromatika)
							If (Finish) Then
								'---- Υπολογίζει τις Θέσεις του Πρακτικού για την Κλήρωση
								Finish = ComputeTheseisInPraktikoKlirosi(listYpopsifioiRepeateadKlirosiForTaktika, listYpopsifioiRepeateadKlirosiForAnapliromatika, listPrakticoRepeated, listPraktikoKlirosi, hasTaktika, hasAnapliromatika)

								If (Finish) Then
									numOfInserts = listPraktikoKlirosi.Count
									' One insert command per praktiko entry, used by index in
									' SavePraktikoKlirosi.
									ReDim cmdsInsertPraktikoKlirosi(numOfInserts)

									For i As Integer = 0 To (numOfInserts - 1)
										cmdsInsertPraktikoKlirosi(i) = conn.CreateCommand()
									Next

									'---- Αποθήκεύει το Πρακτικό της Κλήρωσης στη Βάση
									Finish = SavePraktikoKlirosi(conn, transaction, sxolikoEtosID, cmdsInsertPraktikoKlirosi, listPraktikoKlirosi)
									If Finish Then
										transaction.Commit()
										globalResults = 0
										' Runs only after Commit and takes the connection string
										' rather than this transaction, so the saved rows stand
										' whatever this call does.
										clsSxolikoEtosDB.SetStatusKlirosi(strConn, sxolikoEtosID, clsSxolikoEtos.StatusKlirosiEnum.Completed)
									Else
										transaction.Rollback()
									End If

									' Commands are disposed whether the transaction committed or
									' rolled back.
									For i As Integer = 0 To (numOfInserts - 1)
										cmdsInsertPraktikoKlirosi(i).Dispose()
									Next
								Else
									transaction.Rollback()
								End If
							Else
								transaction.Rollback()
							End If

							For i As Integer = 0 To (numOfYpopsifioi - 1)
								cmdsInsertYpopsifioiApotelesmaKlirosiTaktika(i).Dispose()
							Next

							For i As Integer = 0 To (numOfYpopsifioiAnapliromatiko - 1)
								cmdsInsertYpopsifioiApotelesmaKlirosiAnapliromatika(i).Dispose()
							Next
						End If

						cmdDeletePraktikoKlirosi.Dispose()
						transaction.Dispose()
					End If

					conn.Close()
				End Using
			End If

		End If

		' Only the local lists are cleared; the caller's candidate lists keep the Klirothike
		' values set by the draw.
		listPraktikoKlirosi.Clear()
		listPraktikoKlirosi = Nothing
		If (Not listPrakticoRepeated Is Nothing) Then
			listPrakticoRepeated.Clear()
		End If
		listPrakticoRepeated = Nothing

		Return (globalResults)
	End Function

	''' <summary>
	''' One generator for every draw, so two draws in a row do not start from the same seed.
	''' </summary>
	Private Shared ReadOnly _rnd As New Random

	''' <summary>
	''' Draws without replacement: each seat picks a random index in a shrinking pool of IDs, marks
	''' that candidate Klirothike = -1 and removes the ID, so no one is drawn twice. Example: 5
	''' candidates and 2 seats give Next(0,5), say 3, then Next(0,4) over the 4 left. If seats
	''' exceed candidates the pool empties, Next(0,0) returns 0 and indexing the empty list throws,
	''' so the catch reports it and returns False.
	''' </summary>
	Private Shared Function MakeKlirosiToList(ByRef listYpopsifioiForKlirosi As List(Of clsYpopsifiosRepeatedKlirosi), ByVal theseisGiaKlirosi As Integer) As Boolean
		Dim Ok As Boolean

    Try
      ' Resets every candidate to 0 so a rerun starts clean and those not picked end as 0.
      For Each ypops As clsYpopsifiosRepeatedKlirosi In listYpopsifioiForKlirosi
        ypops.Klirothike = 0
      Next

      Dim inWaitingYpopsifiousIDs As List(Of Long) = (From ypops In listYpopsifioiForKlirosi
                                                      Select ypops.YpopsifiosID).ToList
      Dim numOfYpopsifious, newIndexOfYpops As Integer
      Dim indexYpopsToKlirosei As Integer
      Dim ypopsID As Long

      numOfYpopsifious = inWaitingYpopsifiousIDs.Count

      ypopsID = -1
      For i As Integer = 0 To (theseisGiaKlirosi - 1)
        indexYpopsToKlirosei = _rnd.Next(0, numOfYpopsifious)
        ypopsID = inWaitingYpopsifiousIDs(indexYpopsToKlirosei)
        ' Pool indexes drift from list indexes once IDs are removed, so the candidate is found
        ' again by ID; with duplicate IDs the first match is marked.
        newIndexOfYpops = listYpopsifioiForKlirosi.FindIndex(Function(ypops As clsYpopsifiosRepeatedKlirosi) ypops.YpopsifiosID = ypopsID)
        listYpopsifioiForKlirosi(newIndexOfYpops).Klirothike = -1
        inWaitingYpopsifiousIDs.RemoveAt(indexYpopsToKlirosei)
        numOfYpopsifious -= 1
      Next

      Ok = True

    Catch ex As Exception
      Xceed.Wpf.Toolkit.MessageBox.Show("Πρόβλημα στην εκτέλεση της Κλήρωσης." & vbNewLine & ex.Message, "Κλήρωση", MessageBoxButton.OK, MessageBoxImage.Error)
      Ok = False
    End Try

		Return Ok
	End Function

	''' <summary>
	''' Deletes this year's rows from the draw praktiko table inside the caller's transaction; a
	''' year with no rows still returns True.
	''' </summary>
	Private Shared Function PrepareTablesForApotelesmaKlirosi(ByRef conn As OleDbConnection, ByRef transaction As OleDbTransaction, ByRef cmdDeletePraktikoKlirosi As OleDbCommand, ByVal sxolikoEtosID As Long) As Boolean
		Dim Ok As Boolean

		Try
			With cmdDeletePraktikoKlirosi
				.CommandText = "DELETE FROM ΠΡΑΚΤΙΚΟ_ΕΦΟΡΕΥΤΙΚΗΣ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ_ΚΛΗΡΩΣΗ WHERE ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID=?"
				.CommandType = CommandType.Text
				.Parameters.AddWithValue("ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID", sxolikoEtosID)
				.Transaction = transaction
				.ExecuteNonQuery()
			End With

			Ok = True

		Catch ex As Exception
			Xceed.Wpf.Toolkit.MessageBox.Show("Πρόβλημα στον μηδενισμό (προετοιμασία) των δεδομένων των πινάκων στη Βάση." & vbNewLine & ex.Message, "Κλήρωση", MessageBoxButton.OK, MessageBoxImage.Error)
			Ok = False
		End Try

		Return Ok
	End Function

	''' <summary>
	''' Writes each candidate's Klirothike (-1 drawn, 0 not) back to its row, keyed by year and
	''' candidate ID. Command i serves list item i, so the arrays need at least as many entries as
	''' the lists. The first failing row stops the loop and returns False, leaving the caller to
	''' roll back rows already updated.
	''' </summary>
	Private Shared Function SaveApotelesmaKlirosi(ByRef conn As OleDbConnection, ByRef transaction As OleDbTransaction, ByVal sxolikoEtosID As Long, ByRef listYpopsifioiRepeatedKlirosiForTaktika As List(Of clsYpopsifiosRepeatedKlirosi), ByRef listYpopsifioiRepeateadKlirosiForAnapliromatika As List(Of clsYpopsifiosRepeatedKlirosi), ByRef cmdYpopsifioiApotelesmaKlirosiForTaktika() As OleDbCommand, ByRef cmdYpopsifioiApotelesmaKlirosiForAnapliromatika() As OleDbCommand, ByVal hasTaktika As Boolean, ByVal hasAnapliromatika As Boolean) As Boolean
		Dim Ok As Boolean
		Dim numOfYpopsifioi, numOfYpopsifioiAnapliromatiko As Integer

		Try
			numOfYpopsifioi = If(hasTaktika, listYpopsifioiRepeatedKlirosiForTaktika.Count, 0)
			numOfYpopsifioiAnapliromatiko = If(hasAnapliromatika, listYpopsifioiRepeateadKlirosiForAnapliromatika.Count, 0)

			For i As Integer = 0 To (numOfYpopsifioi - 1)
				With cmdYpopsifioiApotelesmaKlirosiForTaktika(i)
					.CommandText = "UPDATE ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ_ΚΛΗΡΩΣΗ   SET ΚΛΗΡΩΘΗΚΕ=?   WHERE ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID=? AND ΥΠΟΨΗΦΙΟΣ_ΠΡΩΤΗΣ_ID=?"
					.CommandType = CommandType.Text
					.Parameters.AddWithValue("ΚΛΗΡΩΘΗΚΕ", listYpopsifioiRepeatedKlirosiForTaktika.Item(i).Klirothike)
					.Parameters.AddWithValue("ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID", sxolikoEtosID)
					.Parameters.AddWithValue("ΥΠΟΨΗΦΙΟΣ_ΠΡΩΤΗΣ_ID", listYpopsifioiRepeatedKlirosiForTaktika.Item(i).YpopsifiosID)

					.Transaction = transaction
					.ExecuteNonQuery()
				End With
			Next

			For i As Integer = 0 To (numOfYpopsifioiAnapliromatiko - 1)
				With cmdYpopsifioiApotelesmaKlirosiForAnapliromatika(i)
					.CommandText = "UPDATE ΥΠΟΨΗΦΙΟΙ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ_ΚΛΗΡΩΣΗ   SET ΚΛΗΡΩΘΗΚΕ=?   WHERE ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID=? AND ΥΠΟΨΗΦΙΟΣ_ΠΡΩΤΗΣ_ID=?"
					.CommandType = CommandType.Text
					.Parameters.AddWithValue("ΚΛΗΡΩΘΗΚΕ", listYpopsifioiRepeateadKlirosiForAnapliromatika.Item(i).Klirothike)
					.Parameters.AddWithValue("ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID", sxolikoEtosID)
					.Parameters.AddWithValue("ΥΠΟΨΗΦΙΟΣ_ΠΡΩΤΗΣ_ID", listYpopsifioiRepeateadKlirosiForAnapliromatika.Item(i).YpopsifiosID)

					.Transaction = transaction
					.ExecuteNonQuery()
				End With
			Next

			Ok = True

		Catch ex As Exception
			Xceed.Wpf.Toolkit.MessageBox.Show("Πρόβλημα στην εγγραφή του Αποτελέσματος της Κλήρωσης στη Βάση." & vbNewLine & ex.Message, "Κλήρωση", MessageBoxButton.OK, MessageBoxImage.Error)
			Ok = False
		End Try

		Return Ok
	End Function

	''' <summary>
	''' Fills listPraktikoKlirosi in a fixed order with a running position counter: type 1 members,
	''' type 2 members first typed 1, drawn then undrawn Taktika candidates, CATEGORY_MONIMOS
	''' members, CATEGORY_APPOINTED members, then drawn Anapliromatika candidates. Members with
	''' TeleytaiaThesiIsobathmos set are left out of the non-candidate groups. A candidate with no
	''' matching praktiko member makes Find return Nothing, the next property set throws and the
	''' method returns False.
	''' </summary>
	Private Shared Function ComputeTheseisInPraktikoKlirosi(ByRef listYpopsifioiRepeateadKlirosiForTaktika As List(Of clsYpopsifiosRepeatedKlirosi), ByRef listYpopsifioiRepeateadKlirosiForAnapliromatika As List(Of clsYpopsifiosRepeatedKlirosi), ByRef listPraktikoRepeated As List(Of clsPraktikoMelos), ByRef listPraktikoKlirosi As List(Of clsPraktikoMelos), ByVal hasTaktika As Boolean, ByVal hasAnapliromatika As Boolean) As Boolean
		Dim Ok As Boolean
		Dim currThesi As Integer

		Try
			currThesi = 0

			'Ερχονται αυτούσιοι από τα υπάρχονται πρακτικά όλοι αυτοί που εχει ο ιδιος τυπο μελους 1=ειδικης αγωγης, 2=υποχρεωτικιας εκπαιδευσης
			' και δεν έχουν κλιθεί ως υποψήφιοι σε αυτή την επαναληπτική κλήρωση.
			For Each praktMelos In (From pm In listPraktikoRepeated Where pm.TyposMelous = 1 And pm.TeleytaiaThesiIsobathmos = False)
				' Type 1 members advance the counter but keep their existing ThesiStoPraktiko;
				' with three of them, the next group starts at position 4.
				currThesi += 1
				listPraktikoKlirosi.Add(praktMelos)
			Next

			For Each praktMelos In (From pm In listPraktikoRepeated Where pm.TyposMelous = 2 And pm.TyposMelousArxika = 1 And pm.TeleytaiaThesiIsobathmos = False)
				currThesi += 1
				praktMelos.ThesiStoPraktiko = currThesi
				listPraktikoKlirosi.Add(praktMelos)
			Next

			'Πρώτα όσοι υποψηφιοι ειναι ειδικης αγωγης όσοι έχουν κληθεί ως υποψήφιοι σε αυτή την επαναληπτική κλήρωση.
			If (hasTaktika) Then
				' Each LINQ query is evaluated only when its loop starts, so it sees properties
				' changed by earlier loops.
				For Each ypops In (From yp In listYpopsifioiRepeateadKlirosiForTaktika Where yp.Klirothike = -1)
					' The ID is copied into a local so the Find lambda captures this iteration's
					' value.
					Dim ypopsIDCopy As Long = ypops.YpopsifiosID

					Dim ypopsPraktMelos = listPraktikoRepeated.Find(Function(prakMelos As clsPraktikoMelos) prakMelos.YpopsifiosID = ypopsIDCopy)
					' Setting Proeleysi to CATEGORY_YPOPSIFIWTEROS keeps this member out of the
					' CATEGORY_MONIMOS and CATEGORY_APPOINTED groups, whose queries run later.
					ypopsPraktMelos.Proeleysi = clsYpopsifiosRepeatedKlirosi.ProeleysiEnum.CATEGORY_YPOPSIFIWTEROS
					currThesi += 1
					ypopsPraktMelos.ThesiStoPraktiko = currThesi
					listPraktikoKlirosi.Add(ypopsPraktMelos)
				Next
				'Στη συνέχεια όσοι υποψηφιοι ειναι ειδικης αγωγης, όσοι δεν έχουν κληθεί ως υποψήφιοι σε αυτή την επαναληπτική κλήρωση.
				For Each ypops In (From yp In listYpopsifioiRepeateadKlirosiForTaktika Where yp.Klirothike = 0)
					Dim ypopsIDCopy As Long = ypops.YpopsifiosID

					Dim ypopsPraktMelos = listPraktikoRepeated.Find(Function(prakMelos As clsPraktikoMelos) prakMelos.YpopsifiosID = ypopsIDCopy)
					ypopsPraktMelos.Proeleysi = clsYpopsifiosRepeatedKlirosi.ProeleysiEnum.CATEGORY_YPOPSIFIWTEROS
					' Undrawn Taktika candidates become type 2 with TyposMelousArxika 1; the group
					' selecting that combination has already run, so they are not added twice.
					ypopsPraktMelos.TyposMelous = 2
					ypopsPraktMelos.TyposMelousArxika = 1
					currThesi += 1
					ypopsPraktMelos.ThesiStoPraktiko = currThesi
					listPraktikoKlirosi.Add(ypopsPraktMelos)
				Next
			End If


			For Each praktMelos In (From pm In listPraktikoRepeated Where pm.TyposMelous = 2 And pm.Proeleysi = clsYpopsifiosRepeatedKlirosi.ProeleysiEnum.CATEGORY_MONIMOS And pm.TeleytaiaThesiIsobathmos = False)
				currThesi += 1
				praktMelos.ThesiStoPraktiko = currThesi
				listPraktikoKlirosi.Add(praktMelos)
			Next


			' Members first elected regular (TyposMelousArxika 1) were placed above, so they are
			' left out here and each member is written once.
			For Each praktMelos In (From pm In listPraktikoRepeated Where pm.TyposMelous = 2 And pm.Proeleysi = clsYpopsifiosRepeatedKlirosi.ProeleysiEnum.CATEGORY_APPOINTED And pm.TyposMelousArxika <> 1 And pm.TeleytaiaThesiIsobathmos = False)
				currThesi += 1
				praktMelos.ThesiStoPraktiko = currThesi
				listPraktikoKlirosi.Add(praktMelos)
			Next

			If (hasAnapliromatika) Then
				' Only drawn Anapliromatika candidates are placed; undrawn ones get no praktiko
				' row.
				For Each ypops In (From yp In listYpopsifioiRepeateadKlirosiForAnapliromatika Where yp.Klirothike = -1)
					Dim ypopsIDCopy As Long = ypops.YpopsifiosID
					Dim ypopsPraktMelos = listPraktikoRepeated.Find(Function(prakMelos As clsPraktikoMelos) prakMelos.YpopsifiosID = ypopsIDCopy)
					ypopsPraktMelos.Proeleysi = clsYpopsifiosRepeatedKlirosi.ProeleysiEnum.CATEGORY_YPOPSIFIWTEROS
					currThesi += 1
					ypopsPraktMelos.ThesiStoPraktiko = currThesi
					listPraktikoKlirosi.Add(ypopsPraktMelos)
				Next
			End If

			Ok = True
		Catch ex As Exception
			Xceed.Wpf.Toolkit.MessageBox.Show("Πρόβλημα στον καθορισμό των θέσεων των Υποψηφίων της Κλήρωσης στο Πρακτικό." & vbNewLine & ex.Message, "Κλήρωση", MessageBoxButton.OK, MessageBoxImage.Error)
			Ok = False
		End Try

		Return (Ok)
	End Function

	''' <summary>
	''' Inserts one row per list entry with year, candidate ID, position, type and Proeleysi, using
	''' command i for entry i, so rows go in list order. The first failure returns False and the
	''' caller rolls back every insert.
	''' </summary>
	Private Shared Function SavePraktikoKlirosi(ByRef conn As OleDbConnection, ByRef transaction As OleDbTransaction, ByVal sxolikoEtosID As Long, ByRef cmdPraktikoKlirosi() As OleDbCommand, ByRef listPraktikoKlirosi As List(Of clsPraktikoMelos)) As Boolean
		Dim Ok As Boolean
		Dim numOfInserts As Integer

		Try
			numOfInserts = listPraktikoKlirosi.Count

			For i As Integer = 0 To numOfInserts - 1
				With cmdPraktikoKlirosi(i)
					.CommandText = "INSERT INTO ΠΡΑΚΤΙΚΟ_ΕΦΟΡΕΥΤΙΚΗΣ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ_ΚΛΗΡΩΣΗ (" & _
												 "ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID, " & _
												 "ΥΠΟΨΗΦΙΟΣ_ΠΡΩΤΗΣ_ID, " & _
												 "ΘΕΣΗ, " & _
												 "ΤΥΠΟΣ, " & _
												 "ΠΡΟΕΛΕΥΣΗ) VALUES (?,?,?,?,?)"

					.CommandType = CommandType.Text
					.Parameters.AddWithValue("ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID", sxolikoEtosID)
					.Parameters.AddWithValue("ΥΠΟΨΗΦΙΟΣ_ΠΡΩΤΗΣ_ID", listPraktikoKlirosi(i).YpopsifiosID)
					.Parameters.AddWithValue("ΘΕΣΗ", listPraktikoKlirosi(i).ThesiStoPraktiko)
					.Parameters.AddWithValue("ΤΥΠΟΣ", listPraktikoKlirosi(i).TyposMelous)
					.Parameters.AddWithValue("ΠΡΟΕΛΕΥΣΗ", listPraktikoKlirosi(i).Proeleysi)

					.Transaction = transaction
					.ExecuteNonQuery()
				End With
			Next

			Ok = True
		Catch ex As Exception
			Xceed.Wpf.Toolkit.MessageBox.Show("Πρόβλημα στην εγγραφή του Πρακτικού." & vbNewLine & ex.Message, "Κλήρωση", MessageBoxButton.OK, MessageBoxImage.Error)
			Ok = False
		End Try

		Return Ok
	End Function
End Class
