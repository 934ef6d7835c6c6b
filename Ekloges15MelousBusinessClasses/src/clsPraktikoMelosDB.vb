' Reads a school year's election committee record (praktiko) from an OLE DB database into lists of
' clsPraktikoMelos objects. It offers three views: the first round alone, the first round overlaid
' with the repeat round, and the first round overlaid with the repeat-round drawing. Both overlay
' functions first load the first-round list through GetPraktikoOfSxolikoEtos and mark tied type-2
' members with position 9999. They then read their own table, update matching members by candidate
' ID, and drop any member still at 9999. Each reader shows failures in a message box after
' restoring the cursor and returns Nothing, or -1 for the count.
Imports System.Data.OleDb
Imports Sellemex.WPF.Classes
Imports Xceed.Wpf.Toolkit

Public Class clsPraktikoMelosDB
#Region "Πρακτικό Εφορευτικής Επιτροπής"
    ''' <summary>
    ''' Returns one member per first-round row for the year, ordered by position and then by type.
    ''' It returns Nothing for ID -1 or on any error, and an empty list when the connection does not
    ''' report Open.
    ''' </summary>
    Public Shared Function GetPraktikoOfSxolikoEtos(strConn As String, sxolikoEtosID As Long) As List(Of clsPraktikoMelos)

        ' An ID of -1 makes the function return Nothing without touching the database, and the two
        ' overlay functions below use the same check.
        If sxolikoEtosID = -1 Then
            Return Nothing
        End If

        Dim sql As String

        Try
            ' Each column gets an alias made of a table prefix, a double underscore and the column
            ' name. SetPraktikoMelosObject reads the columns by exactly these aliases, so renaming
            ' one here needs the same change there. Because both joins are inner joins, a record
            ' row with no first-round result or candidate row is not returned.
            sql = "SELECT ΠΡΑΚΤΙΚΟ_ΕΦΟΡΕΥΤΙΚΗΣ.ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID AS ΠΡΑΚΤΙΚΟ__ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID, ΠΡΑΚΤΙΚΟ_ΕΦΟΡΕΥΤΙΚΗΣ.ΥΠΟΨΗΦΙΟΣ_ΠΡΩΤΗΣ_ID AS ΠΡΑΚΤΙΚΟ__ΥΠΟΨΗΦΙΟΣ_ΠΡΩΤΗΣ_ID, ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ.ΑΡΙΘΜΟΣ_ΥΠΟΨΗΦΙΟΥ AS ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ__ΑΡΙΘΜΟΣ_ΥΠΟΨΗΦΙΟΥ, ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ.ΕΠΩΝΥΜΟ AS ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ__ΕΠΩΝΥΜΟ, ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ.ΟΝΟΜΑ AS ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ__ΟΝΟΜΑ, ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ.ΤΜΗΜΑ AS ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ__ΤΜΗΜΑ, ΠΡΑΚΤΙΚΟ_ΕΦΟΡΕΥΤΙΚΗΣ.ΘΕΣΗ AS ΠΡΑΚΤΙΚΟ__ΘΕΣΗ, ΠΡΑΚΤΙΚΟ_ΕΦΟΡΕΥΤΙΚΗΣ.ΤΥΠΟΣ AS ΠΡΑΚΤΙΚΟ__ΤΥΠΟΣ, ΑΠΟΤΕΛΕΣΜΑ_ΠΡΩΤΗΣ.ΑΡΙΘΜΟΣ_ΨΗΦΩΝ AS ΑΠΟΤΕΛΕΣΜΑ_ΠΡΩΤΗΣ__ΑΡΙΘΜΟΣ_ΨΗΦΩΝ, ΠΡΑΚΤΙΚΟ_ΕΦΟΡΕΥΤΙΚΗΣ.ΤΕΛΕΥΤΑΙΑ_ΘΕΣΗ_ΙΣΟΒΑΘΜΟΣ AS ΠΡΑΚΤΙΚΟ__ΤΕΛΕΥΤΑΙΑ_ΘΕΣΗ_ΙΣΟΒΑΘΜΟΣ FROM (ΠΡΑΚΤΙΚΟ_ΕΦΟΡΕΥΤΙΚΗΣ INNER JOIN ΑΠΟΤΕΛΕΣΜΑ_ΠΡΩΤΗΣ ON ΠΡΑΚΤΙΚΟ_ΕΦΟΡΕΥΤΙΚΗΣ.ΥΠΟΨΗΦΙΟΣ_ΠΡΩΤΗΣ_ID = ΑΠΟΤΕΛΕΣΜΑ_ΠΡΩΤΗΣ.ΥΠΟΨΗΦΙΟΣ_ΠΡΩΤΗΣ_ID) INNER JOIN ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ ON ΑΠΟΤΕΛΕΣΜΑ_ΠΡΩΤΗΣ.ΥΠΟΨΗΦΙΟΣ_ΠΡΩΤΗΣ_ID = ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ.ID WHERE ΠΡΑΚΤΙΚΟ_ΕΦΟΡΕΥΤΙΚΗΣ.ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID=? ORDER BY ΠΡΑΚΤΙΚΟ_ΕΦΟΡΕΥΤΙΚΗΣ.ΘΕΣΗ, ΠΡΑΚΤΙΚΟ_ΕΦΟΡΕΥΤΙΚΗΣ.ΤΥΠΟΣ;"

            ' The Using blocks close the command and connection even when an exception leaves the
            ' block and reaches the Catch.
            Using conn As New OleDbConnection(strConn)
                Using cmd As New OleDbCommand(sql, conn)
                    cmd.CommandType = CommandType.Text

                    ' OLE DB binds the ? placeholder by position, so the parameter name is only a
                    ' label.
                    cmd.Parameters.AddWithValue("ΠΡΑΚΤΙΚΟ_ΕΦΟΡΕΥΤΙΚΗΣ.ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID", sxolikoEtosID)

                    Dim praktikoMelousOfSxolikoEtos As New List(Of clsPraktikoMelos)
                    Dim reader As OleDbDataReader
                    Dim praktikoMelos As clsPraktikoMelos

                    conn.Open()

                    If conn.State = ConnectionState.Open Then
                        reader = cmd.ExecuteReader()

                        While (reader.Read())
                            ' Each row gets a fresh object, so no two list entries share state.
                            praktikoMelos = New clsPraktikoMelos
                            SetPraktikoMelosObject(praktikoMelos, reader)

                            praktikoMelousOfSxolikoEtos.Add(praktikoMelos)
                        End While

                        reader.Close()
                        conn.Close()
                    End If

                    ' Assigning the function name sets the return value. An empty list here means
                    ' the year has no joined rows, which is different from Nothing.
                    GetPraktikoOfSxolikoEtos = praktikoMelousOfSxolikoEtos

                End Using
            End Using

        Catch ex As Exception
            ' Errors are shown to the user rather than rethrown, so callers must test the result
            ' for Nothing.
            clsWindowsTools.SetNormalCursor()
            MessageBox.Show("Σφάλμα στο διάβασμα του Πρακτικού από τη Βάση." & vbCrLf & ex.Message, "Ανάγνωση Πρακτικού", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Information)
            GetPraktikoOfSxolikoEtos = Nothing

        End Try

    End Function
#End Region

#Region "Πρακτικό Εφορευτικής Επιτροπής Επαναληπτικής"
    ''' <summary>
    ''' Builds the record after the repeat round. First-round members that have a repeat-round row
    ''' take that row's position, type, repeat votes and tie flag. It returns Nothing for ID -1,
    ''' when the first-round read fails, or on any error.
    ''' </summary>
    Public Shared Function GetPraktikoRepeatedOfSxolikoEtos(strConn As String, sxolikoEtosID As Long) As List(Of clsPraktikoMelos)

        If sxolikoEtosID = -1 Then
            Return Nothing
        End If

        Dim sql As String

        Try
            Dim listPraktikoMelosOfSxolikoEtos As List(Of clsPraktikoMelos) = GetPraktikoOfSxolikoEtos(strConn, sxolikoEtosID)
            ' If the first-round read returned Nothing, none of the code below runs and the
            ' function ends with its default result, Nothing.
            If listPraktikoMelosOfSxolikoEtos IsNot Nothing Then
                ' Prepares the first-round list before any repeat rows are applied. A type-2
                ' member tied for the last place gets position 9999 as a removal mark. For
                ' example, a type-2 member at position 5 with the tie flag becomes 9999, and it
                ' stays only if a repeat row later gives it a position such as 3. All tie flags
                ' are then cleared, so afterwards the flag reflects only repeat rows.
                For Each pracktikoMelos As clsPraktikoMelos In listPraktikoMelosOfSxolikoEtos

                    If pracktikoMelos.TyposMelous = 2 _
                        And pracktikoMelos.TeleytaiaThesiIsobathmos = True Then

                        pracktikoMelos.ThesiStoPraktiko = 9999
                    End If

                    If pracktikoMelos.TeleytaiaThesiIsobathmos = True Then
                        pracktikoMelos.TeleytaiaThesiIsobathmos = False
                    End If

                Next

                ' The rows come from the repeat record joined to the repeat results and the
                ' candidates, ordered by position and then type. Apart from ID -1, the year filter
                ' is the only restriction.
                sql = "SELECT ΠΡΑΚΤΙΚΟ_ΕΦΟΡΕΥΤΙΚΗΣ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ.ΥΠΟΨΗΦΙΟΣ_ΠΡΩΤΗΣ_ID AS ΠΡΑΚΤΙΚΟ_ΕΦΟΡΕΥΤΙΚΗΣ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ__ΥΠΟΨΗΦΙΟΣ_ΠΡΩΤΗΣ_ID, ΠΡΑΚΤΙΚΟ_ΕΦΟΡΕΥΤΙΚΗΣ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ.ΘΕΣΗ AS ΠΡΑΚΤΙΚΟ_ΕΦΟΡΕΥΤΙΚΗΣ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ__ΘΕΣΗ, ΠΡΑΚΤΙΚΟ_ΕΦΟΡΕΥΤΙΚΗΣ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ.ΤΥΠΟΣ AS ΠΡΑΚΤΙΚΟ_ΕΦΟΡΕΥΤΙΚΗΣ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ__ΤΥΠΟΣ, ΑΠΟΤΕΛΕΣΜΑ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ.ΑΡΙΘΜΟΣ_ΨΗΦΩΝ AS ΑΠΟΤΕΛΕΣΜΑ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ__ΑΡΙΘΜΟΣ_ΨΗΦΩΝ, ΠΡΑΚΤΙΚΟ_ΕΦΟΡΕΥΤΙΚΗΣ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ.ΤΕΛΕΥΤΑΙΑ_ΘΕΣΗ_ΙΣΟΒΑΘΜΟΣ AS ΠΡΑΚΤΙΚΟ_ΕΦΟΡΕΥΤΙΚΗΣ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ__ΤΕΛΕΥΤΑΙΑ_ΘΕΣΗ_ΙΣΟΒΑΘΜΟΣ FROM (ΠΡΑΚΤΙΚΟ_ΕΦΟΡΕΥΤΙΚΗΣ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ INNER JOIN ΑΠΟΤΕΛΕΣΜΑ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ ON ΠΡΑΚΤΙΚΟ_ΕΦΟΡΕΥΤΙΚΗΣ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ.ΥΠΟΨΗΦΙΟΣ_ΠΡΩΤΗΣ_ID = ΑΠΟΤΕΛΕΣΜΑ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ.ΥΠΟΨΗΦΙΟΣ_ΠΡΩΤΗΣ_ID) INNER JOIN ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ ON ΑΠΟΤΕΛΕΣΜΑ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ.ΥΠΟΨΗΦΙΟΣ_ΠΡΩΤΗΣ_ID = ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ.ID   WHERE ΠΡΑΚΤΙΚΟ_ΕΦΟΡΕΥΤΙΚΗΣ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ.ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID=? ORDER BY ΠΡΑΚΤΙΚΟ_ΕΦΟΡΕΥΤΙΚΗΣ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ.ΘΕΣΗ, ΠΡΑΚΤΙΚΟ_ΕΦΟΡΕΥΤΙΚΗΣ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ.ΤΥΠΟΣ;"

                Using conn As New OleDbConnection(strConn)
                    Using cmd As New OleDbCommand(sql, conn)
                        cmd.CommandType = CommandType.Text

                        cmd.Parameters.AddWithValue("ΠΡΑΚΤΙΚΟ_ΕΦΟΡΕΥΤΙΚΗΣ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ.ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID", sxolikoEtosID)

                        conn.Open()

                        ' When the connection does not report Open, no repeat rows are applied,
                        ' but the removal and type reset below still run on the prepared list.
                        If conn.State = ConnectionState.Open Then
                            Dim reader As OleDbDataReader = cmd.ExecuteReader()
                            ' Each row updates at most one member already in the list. A row for a
                            ' candidate missing from the first-round list changes nothing.
                            While (reader.Read())
                                'Get the additional Praktiko Repeated Records
                                SetPraktikoRepeatedMelosObject(listPraktikoMelosOfSxolikoEtos, reader)
                            End While

                            reader.Close()
                            conn.Close()
                        End If

                        'Πάρε τα μέλη που δεν προέρχονται από την επαναληπτική, αλλά ήταν στη θέση *ΑΠΟΥΣΙΑΖΕΙ*
                        listPraktikoMelosOfSxolikoEtos.RemoveAll(Function(praktMelos) praktMelos.ThesiStoPraktiko = 9999)

                        For Each praktikoMelos As clsPraktikoMelos In listPraktikoMelosOfSxolikoEtos
                            ' Members the repeat round did not touch are still MONIMOS with an
                            ' unchanged type, so all of them get TyposMelousArxika 0 here. Updated
                            ' members keep their first-round type.
                            If praktikoMelos.TyposMelous = praktikoMelos.TyposMelousArxika And praktikoMelos.Proeleysi = clsYpopsifiosRepeatedKlirosi.ProeleysiEnum.CATEGORY_MONIMOS Then
                                praktikoMelos.TyposMelousArxika = 0
                            End If
                        Next

                        'Επέστρεψε τη λίστα των μελών του Πρακτικού
                        Return listPraktikoMelosOfSxolikoEtos

                    End Using
                End Using
            End If

        Catch ex As Exception
            clsWindowsTools.SetNormalCursor()
            MessageBox.Show("Σφάλμα στο διάβασμα του Πρακτικού Επαναληπτικής από τη Βάση." & vbCrLf & ex.Message, "Ανάγνωση Πρακτικού Επαναληπτικής", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Information)
            GetPraktikoRepeatedOfSxolikoEtos = Nothing

        End Try

    End Function
#End Region

#Region "Πρακτικό Εφορευτικής Επιτροπής Επαναληπτικής μετά την Κλήρωση"
    ''' <summary>
    ''' Follows the same flow as GetPraktikoRepeatedOfSxolikoEtos, but the overriding rows come from
    ''' the drawing table, which also supplies each member's Proeleysi.
    ''' </summary>
    Public Shared Function GetPraktikoKlirosiSxolikoEtos(strConn As String, sxolikoEtosID As Long) As List(Of clsPraktikoMelos)

        If sxolikoEtosID = -1 Then
            Return Nothing
        End If

        Dim sql As String

        Try
            Dim listPraktikoMelosOfSxolikoEtos As List(Of clsPraktikoMelos) = GetPraktikoOfSxolikoEtos(strConn, sxolikoEtosID)
            If listPraktikoMelosOfSxolikoEtos IsNot Nothing Then
                For Each pracktikoMelos As clsPraktikoMelos In listPraktikoMelosOfSxolikoEtos

                    If pracktikoMelos.TyposMelous = 2 _
                        And pracktikoMelos.TeleytaiaThesiIsobathmos = True Then

                        pracktikoMelos.ThesiStoPraktiko = 9999
                    End If

                    If pracktikoMelos.TeleytaiaThesiIsobathmos = True Then
                        pracktikoMelos.TeleytaiaThesiIsobathmos = False
                    End If

                Next

                ' The drawing table is inner-joined to the repeat record, the repeat results and
                ' the candidates. A drawing row therefore appears only when its candidate also has
                ' rows in those tables. The tie flag is read from the repeat record row, not the
                ' drawing row, and the year filter applies to the drawing table only.
                sql = "SELECT ΠΡΑΚΤΙΚΟ_ΕΦΟΡΕΥΤΙΚΗΣ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ_ΚΛΗΡΩΣΗ.ΥΠΟΨΗΦΙΟΣ_ΠΡΩΤΗΣ_ID AS ΠΡΑΚΤΙΚΟ_ΕΦΟΡΕΥΤΙΚΗΣ_ΚΛΗΡΩΣΗ__ΥΠΟΨΗΦΙΟΣ_ΠΡΩΤΗΣ_ID, ΠΡΑΚΤΙΚΟ_ΕΦΟΡΕΥΤΙΚΗΣ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ_ΚΛΗΡΩΣΗ.ΘΕΣΗ AS ΠΡΑΚΤΙΚΟ_ΕΦΟΡΕΥΤΙΚΗΣ_ΚΛΗΡΩΣΗ__ΘΕΣΗ, ΠΡΑΚΤΙΚΟ_ΕΦΟΡΕΥΤΙΚΗΣ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ_ΚΛΗΡΩΣΗ.ΤΥΠΟΣ AS ΠΡΑΚΤΙΚΟ_ΕΦΟΡΕΥΤΙΚΗΣ_ΚΛΗΡΩΣΗ__ΤΥΠΟΣ, ΑΠΟΤΕΛΕΣΜΑ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ.ΑΡΙΘΜΟΣ_ΨΗΦΩΝ AS ΑΠΟΤΕΛΕΣΜΑ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ__ΑΡΙΘΜΟΣ_ΨΗΦΩΝ, ΠΡΑΚΤΙΚΟ_ΕΦΟΡΕΥΤΙΚΗΣ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ.ΤΕΛΕΥΤΑΙΑ_ΘΕΣΗ_ΙΣΟΒΑΘΜΟΣ AS ΠΡΑΚΤΙΚΟ_ΕΦΟΡΕΥΤΙΚΗΣ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ__ΤΕΛΕΥΤΑΙΑ_ΘΕΣΗ_ΙΣΟΒΑΘΜΟΣ, ΠΡΑΚΤΙΚΟ_ΕΦΟΡΕΥΤΙΚΗΣ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ_ΚΛΗΡΩΣΗ.ΠΡΟΕΛΕΥΣΗ AS ΠΡΑΚΤΙΚΟ_ΕΦΟΡΕΥΤΙΚΗΣ_ΚΛΗΡΩΣΗ__ΠΡΟΕΛΕΥΣΗ      FROM ΠΡΑΚΤΙΚΟ_ΕΦΟΡΕΥΤΙΚΗΣ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ_ΚΛΗΡΩΣΗ INNER JOIN ((ΠΡΑΚΤΙΚΟ_ΕΦΟΡΕΥΤΙΚΗΣ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ INNER JOIN ΑΠΟΤΕΛΕΣΜΑ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ ON ΠΡΑΚΤΙΚΟ_ΕΦΟΡΕΥΤΙΚΗΣ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ.ΥΠΟΨΗΦΙΟΣ_ΠΡΩΤΗΣ_ID = ΑΠΟΤΕΛΕΣΜΑ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ.ΥΠΟΨΗΦΙΟΣ_ΠΡΩΤΗΣ_ID) INNER JOIN ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ ON ΑΠΟΤΕΛΕΣΜΑ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ.ΥΠΟΨΗΦΙΟΣ_ΠΡΩΤΗΣ_ID = ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ.ID) ON ΠΡΑΚΤΙΚΟ_ΕΦΟΡΕΥΤΙΚΗΣ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ_ΚΛΗΡΩΣΗ.ΥΠΟΨΗΦΙΟΣ_ΠΡΩΤΗΣ_ID = ΠΡΑΚΤΙΚΟ_ΕΦΟΡΕΥΤΙΚΗΣ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ.ΥΠΟΨΗΦΙΟΣ_ΠΡΩΤΗΣ_ID    WHERE ΠΡΑΚΤΙΚΟ_ΕΦΟΡΕΥΤΙΚΗΣ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ_ΚΛΗΡΩΣΗ.ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID=?    ORDER BY ΠΡΑΚΤΙΚΟ_ΕΦΟΡΕΥΤΙΚΗΣ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ_ΚΛΗΡΩΣΗ.ΘΕΣΗ, ΠΡΑΚΤΙΚΟ_ΕΦΟΡΕΥΤΙΚΗΣ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ_ΚΛΗΡΩΣΗ.ΤΥΠΟΣ;"

                Using conn As New OleDbConnection(strConn)
                    Using cmd As New OleDbCommand(sql, conn)
                        cmd.CommandType = CommandType.Text

                        cmd.Parameters.AddWithValue("ΠΡΑΚΤΙΚΟ_ΕΦΟΡΕΥΤΙΚΗΣ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ_ΚΛΗΡΩΣΗ.ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID", sxolikoEtosID)

                        conn.Open()

                        ' When the connection does not report Open, the list keeps its prepared
                        ' first-round state and is still filtered and returned below.
                        If conn.State = ConnectionState.Open Then
                            Dim reader As OleDbDataReader = cmd.ExecuteReader()
                            While (reader.Read())
                                'Get the additional Praktiko Klirosi Records
                                SetPraktikoKlirosiMelosObject(listPraktikoMelosOfSxolikoEtos, reader)
                            End While

                            reader.Close()
                            conn.Close()
                        End If

                        'Πάρε τα μέλη που δεν προέρχονται από την επαναληπτική, αλλά ήταν στη θέση *ΑΠΟΥΣΙΑΖΕΙ*
                        listPraktikoMelosOfSxolikoEtos.RemoveAll(Function(praktMelos) praktMelos.ThesiStoPraktiko = 9999)

                        For Each praktikoMelos As clsPraktikoMelos In listPraktikoMelosOfSxolikoEtos
                            ' Here Proeleysi also comes from the drawing row. A drawing member
                            ' marked MONIMOS with an unchanged type gets TyposMelousArxika 0, as do
                            ' members absent from the drawing.
                            If praktikoMelos.TyposMelous = praktikoMelos.TyposMelousArxika And praktikoMelos.Proeleysi = clsYpopsifiosRepeatedKlirosi.ProeleysiEnum.CATEGORY_MONIMOS Then
                                praktikoMelos.TyposMelousArxika = 0
                            End If
                        Next

                        'Επέστρεψε τη λίστα των μελών του Πρακτικού
                        Return listPraktikoMelosOfSxolikoEtos

                    End Using
                End Using
            End If

        Catch ex As Exception
            clsWindowsTools.SetNormalCursor()
            MessageBox.Show("Σφάλμα στο διάβασμα του Πρακτικού Κλήρωσης από τη Βάση." & vbCrLf & ex.Message, "Ανάγνωση Πρακτικού Κλήρωσης", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Information)
            GetPraktikoKlirosiSxolikoEtos = Nothing

        End Try

    End Function
#End Region

    ''' <summary>
    ''' Counts the drawing rows stored for the year. It returns 0 when the connection does not
    ''' report Open and -1 after an error, so callers must check for -1 before treating the value as
    ''' a count.
    ''' </summary>
    Public Shared Function GetPlithosMeliInPraktikoKlirosisOfSxolikoEtos(strConn As String, sxolikoEtosID As Long) As Integer

        Try
            Dim count As Integer = 0
            Using conn As New OleDbConnection(strConn)
                Using cmd As New OleDbCommand("SELECT COUNT(*) FROM ΠΡΑΚΤΙΚΟ_ΕΦΟΡΕΥΤΙΚΗΣ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ_ΚΛΗΡΩΣΗ WHERE ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID=?", conn)
                    cmd.CommandType = CommandType.Text

                    cmd.Parameters.AddWithValue("ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID", sxolikoEtosID)

                    conn.Open()

                    If conn.State = ConnectionState.Open Then
                        ' COUNT(*) without grouping yields exactly one row, so ExecuteScalar
                        ' returns a number that CInt converts.
                        count = CInt(cmd.ExecuteScalar())
                    End If
                End Using
            End Using

            GetPlithosMeliInPraktikoKlirosisOfSxolikoEtos = count

        Catch ex As Exception
            clsWindowsTools.SetNormalCursor()
            MessageBox.Show("Σφάλμα στο διάβασμα του πλήθους των μελών του Πρακτικού Εφορευτικής μετά την Κλήρωση" & vbCrLf & ex.Message, "Πρακτικό Εφορευτικής μετά από Κλήρωση", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Information)
            GetPlithosMeliInPraktikoKlirosisOfSxolikoEtos = -1

        End Try

    End Function

    ''' <summary>
    ''' Creates a new member and transfers only the properties assigned below, so any other property
    ''' keeps the value a new clsPraktikoMelos starts with. It returns Nothing for a Nothing
    ''' argument or if an assignment throws. The parameter is ByRef but is never reassigned.
    ''' </summary>
    Public Shared Function CopyFrom(ByRef praktikoMelosFrom As clsPraktikoMelos) As clsPraktikoMelos
        Try
            If praktikoMelosFrom Is Nothing Then
                CopyFrom = Nothing
            Else
                Dim praktikoMelosTo As New clsPraktikoMelos
                With praktikoMelosFrom
                    praktikoMelosTo.ID = .ID
                    praktikoMelosTo.SxolikoEtosID = .SxolikoEtosID
                    praktikoMelosTo.YpopsifiosID = .YpopsifiosID
                    praktikoMelosTo.ArithmosYpopsifiou = .ArithmosYpopsifiou
                    praktikoMelosTo.Epwnymo = .Epwnymo
                    praktikoMelosTo.Onoma = .Onoma
                    praktikoMelosTo.Tmima = .Tmima
                    praktikoMelosTo.ArithmosPsifon = .ArithmosPsifon
                    praktikoMelosTo.ArithmosPsifonRepeated = .ArithmosPsifonRepeated
                    praktikoMelosTo.ThesiStoPraktiko = .ThesiStoPraktiko
                    praktikoMelosTo.TeleytaiaThesiIsobathmos = .TeleytaiaThesiIsobathmos
                    praktikoMelosTo.TyposMelous = .TyposMelous
                    praktikoMelosTo.TyposMelousArxika = .TyposMelousArxika
                    praktikoMelosTo.Status = .Status
                End With

                CopyFrom = praktikoMelosTo
            End If

        Catch ex As Exception
            CopyFrom = Nothing

        End Try
    End Function

#Region "Set PraktikoMelos"
    ''' <summary>
    ''' Maps one first-round reader row onto a member through the query aliases, with the
    ''' clsDataTools helpers converting numeric and boolean columns and ToString converting the text
    ''' columns.
    ''' </summary>
    Private Shared Sub SetPraktikoMelosObject(ByRef praktikoMelos As clsPraktikoMelos, ByRef reader As OleDbDataReader)
        With praktikoMelos
            .SxolikoEtosID = clsDataTools.GetDBValueLong(reader("ΠΡΑΚΤΙΚΟ__ΣΧΟΛΙΚΟ_ΕΤΟΣ_ID"))
            .YpopsifiosID = clsDataTools.GetDBValueLong(reader("ΠΡΑΚΤΙΚΟ__ΥΠΟΨΗΦΙΟΣ_ΠΡΩΤΗΣ_ID"))
            .ArithmosYpopsifiou = clsDataTools.GetDBValueInteger(reader("ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ__ΑΡΙΘΜΟΣ_ΥΠΟΨΗΦΙΟΥ"))
            .ThesiStoPraktiko = clsDataTools.GetDBValueInteger(reader("ΠΡΑΚΤΙΚΟ__ΘΕΣΗ"))
            .Epwnymo = reader("ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ__ΕΠΩΝΥΜΟ").ToString
            .Onoma = reader("ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ__ΟΝΟΜΑ").ToString
            .Tmima = reader("ΥΠΟΨΗΦΙΟΙ_ΠΡΩΤΗΣ__ΤΜΗΜΑ").ToString
            .ArithmosPsifon = clsDataTools.GetDBValueInteger(reader("ΑΠΟΤΕΛΕΣΜΑ_ΠΡΩΤΗΣ__ΑΡΙΘΜΟΣ_ΨΗΦΩΝ"))
            .TyposMelous = clsDataTools.GetDBValueByte(reader("ΠΡΑΚΤΙΚΟ__ΤΥΠΟΣ"))
            ' Keeps the first-round type so the overlay functions can compare it with the type
            ' after a repeat or drawing row and, if it is unchanged for a MONIMOS member, reset it
            ' to 0.
            .TyposMelousArxika = .TyposMelous
            ' A first-round member is MONIMOS. The repeat round sets APPOINTED and the drawing sets
            ' its own value.
            .Proeleysi = clsYpopsifiosRepeatedKlirosi.ProeleysiEnum.CATEGORY_MONIMOS
            .TeleytaiaThesiIsobathmos = clsDataTools.GetDBValueBoolean(reader("ΠΡΑΚΤΙΚΟ__ΤΕΛΕΥΤΑΙΑ_ΘΕΣΗ_ΙΣΟΒΑΘΜΟΣ"))
            .Status = clsPraktikoMelos.StatusEnum.Normal
        End With
    End Sub
#End Region

#Region "Set additional PraktikoRepeated"
    ''' <summary>
    ''' Applies one repeat-round row to the member with the same candidate ID. SingleOrDefault
    ''' returns Nothing when no member matches, and the row is then ignored. It throws when two
    ''' members share the ID, and the calling function catches that, shows a message and returns
    ''' Nothing.
    ''' </summary>
    Private Shared Sub SetPraktikoRepeatedMelosObject(ByRef listPraktikoRepeatedOfSxolikoEtos As List(Of clsPraktikoMelos), ByRef reader As OleDbDataReader)

        Dim ypopsifiosID As Long = clsDataTools.GetDBValueLong(reader("ΠΡΑΚΤΙΚΟ_ΕΦΟΡΕΥΤΙΚΗΣ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ__ΥΠΟΨΗΦΙΟΣ_ΠΡΩΤΗΣ_ID"))
        Dim thesiFromRepeated As Integer = clsDataTools.GetDBValueInteger(reader("ΠΡΑΚΤΙΚΟ_ΕΦΟΡΕΥΤΙΚΗΣ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ__ΘΕΣΗ"))
        Dim typosMelousFromRepeated As Byte = clsDataTools.GetDBValueByte(reader("ΠΡΑΚΤΙΚΟ_ΕΦΟΡΕΥΤΙΚΗΣ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ__ΤΥΠΟΣ"))
        Dim arithmosPsifonFromRepeated As Integer = clsDataTools.GetDBValueInteger(reader("ΑΠΟΤΕΛΕΣΜΑ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ__ΑΡΙΘΜΟΣ_ΨΗΦΩΝ"))
        Dim teleytaiaThesiIsobathmos As Boolean = clsDataTools.GetDBValueBoolean(reader("ΠΡΑΚΤΙΚΟ_ΕΦΟΡΕΥΤΙΚΗΣ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ__ΤΕΛΕΥΤΑΙΑ_ΘΕΣΗ_ΙΣΟΒΑΘΜΟΣ"))

        'Ψάξε και βρες το συγκεκριμένο *member* της συστοιχίας
        Dim praktikoMelos As clsPraktikoMelos = listPraktikoRepeatedOfSxolikoEtos.Where(Function(praktMelos) praktMelos.YpopsifiosID = ypopsifiosID).SingleOrDefault
        If praktikoMelos IsNot Nothing Then
            With praktikoMelos
                ' Setting the repeat position here replaces a 9999 mark and keeps the member out
                ' of the later RemoveAll.
                .ThesiStoPraktiko = thesiFromRepeated
                .TyposMelous = typosMelousFromRepeated
                ' Repeat votes go into their own property, so ArithmosPsifon still holds the
                ' first-round votes.
                .ArithmosPsifonRepeated = arithmosPsifonFromRepeated
                .TeleytaiaThesiIsobathmos = teleytaiaThesiIsobathmos
                .Proeleysi = clsYpopsifiosRepeatedKlirosi.ProeleysiEnum.CATEGORY_APPOINTED
            End With
        End If
    End Sub
#End Region

#Region "Set additional PraktikoKlirosi"
    ''' <summary>
    ''' Matches and applies a drawing row the same way as SetPraktikoRepeatedMelosObject. Position,
    ''' type and Proeleysi come from the drawing columns, while the votes and tie flag come from the
    ''' repeat-round columns of the same joined row.
    ''' </summary>
    Private Shared Sub SetPraktikoKlirosiMelosObject(ByRef listPraktikoRepeatedOfSxolikoEtos As List(Of clsPraktikoMelos), ByRef reader As OleDbDataReader)

        Dim ypopsifiosID As Long = clsDataTools.GetDBValueLong(reader("ΠΡΑΚΤΙΚΟ_ΕΦΟΡΕΥΤΙΚΗΣ_ΚΛΗΡΩΣΗ__ΥΠΟΨΗΦΙΟΣ_ΠΡΩΤΗΣ_ID"))
        Dim thesiFromRepeated As Integer = clsDataTools.GetDBValueInteger(reader("ΠΡΑΚΤΙΚΟ_ΕΦΟΡΕΥΤΙΚΗΣ_ΚΛΗΡΩΣΗ__ΘΕΣΗ"))
        Dim typosMelousFromRepeated As Byte = clsDataTools.GetDBValueByte(reader("ΠΡΑΚΤΙΚΟ_ΕΦΟΡΕΥΤΙΚΗΣ_ΚΛΗΡΩΣΗ__ΤΥΠΟΣ"))
        Dim arithmosPsifonFromRepeated As Integer = clsDataTools.GetDBValueInteger(reader("ΑΠΟΤΕΛΕΣΜΑ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ__ΑΡΙΘΜΟΣ_ΨΗΦΩΝ"))
        Dim teleytaiaThesiIsobathmos As Boolean = clsDataTools.GetDBValueBoolean(reader("ΠΡΑΚΤΙΚΟ_ΕΦΟΡΕΥΤΙΚΗΣ_ΕΠΑΝΑΛΗΠΤΙΚΗΣ__ΤΕΛΕΥΤΑΙΑ_ΘΕΣΗ_ΙΣΟΒΑΘΜΟΣ"))
        ' This byte is stored into Proeleysi below. The later reset compares it with
        ' CATEGORY_MONIMOS by numeric value, so the stored numbers must match the enum.
        Dim proeleysi As Byte = clsDataTools.GetDBValueByte(reader("ΠΡΑΚΤΙΚΟ_ΕΦΟΡΕΥΤΙΚΗΣ_ΚΛΗΡΩΣΗ__ΠΡΟΕΛΕΥΣΗ"))

        'Ψάξε και βρες το συγκεκριμένο *member* της συστοιχίας
        Dim praktikoMelos As clsPraktikoMelos = listPraktikoRepeatedOfSxolikoEtos.Where(Function(praktMelos) praktMelos.YpopsifiosID = ypopsifiosID).SingleOrDefault
        If praktikoMelos IsNot Nothing Then
            With praktikoMelos
                .ThesiStoPraktiko = thesiFromRepeated
                .TyposMelous = typosMelousFromRepeated
                .ArithmosPsifonRepeated = arithmosPsifonFromRepeated
                .TeleytaiaThesiIsobathmos = teleytaiaThesiIsobathmos
                ' Proeleysi is taken from the drawing row instead of a fixed APPOINTED.
                .Proeleysi = proeleysi
            End With
        End If
    End Sub
#End Region

End Class
