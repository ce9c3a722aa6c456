''' <summary>
''' Estimates the final score of a Go position held in the shared finale grid (1 and -1 for the two
''' colours, 0 for empty, indexed 0 to N1). CalcolaScore first fills ko points, then repeats a
''' round: build strings (CalcolaStringhe), join them into groups (CalcolaGruppi), rate every string
''' with a status (CalcolaStati, CercaSnapBack, CercaSeki), and take off the strings in the highest
''' status tier, until a round removes nothing. The cleaned board feeds Bouzy, which spreads and
''' erodes the integer intensity map and credits empty points to the side whose influence covers
''' them. Further passes on restored copies of the position replay ataris, ko fills, one-liberty
''' points and seki, adjusting counters before area and territory scores are combined with komi.
''' Almost every helper reads and writes the module arrays finale, ID, IDGR, intensity, stringhe and
''' Gruppi, and many place a trial stone in finale and take it back, so the order of calls matters.
''' </summary>
Public Module modScore
    ''' <summary>
    ''' Bouzy saves finale here before Dilata and Cancella paint influence colours into it, and
    ''' copies it back once erosion is done.
    ''' </summary>
    Private backup_goban(0 To 18, 0 To 18) As Integer
    Private backup_intensity(0 To 18, 0 To 18) As Integer
    ''' <summary>
    ''' Flags indexed by string index, set by RiempieKO for the string standing on a second filled
    ''' ko point; AnalizzaStringa adds half a liberty to a flagged string. CalcolaScore clears
    ''' indexes 1 to 100 before RiempieKO runs.
    ''' </summary>
    Private bonus(0 To 100) As Boolean

    ''' <summary>
    ''' Snapshots taken at the start of every Dilata and Cancella pass. Each point reads its
    ''' neighbours from these copies, so a point changed earlier in the same pass does not spread
    ''' again within that pass and the result does not depend on scan order.
    ''' </summary>
    Private buffer_goban(0 To 18, 0 To 18) As Integer
    Private buffer_intensity(0 To 18, 0 To 18) As Integer
    ''' <summary>
    ''' Board after CalcolaScore's removal loop has taken off the strings it rated for removal;
    ''' CalcolaScore copies it back before adding the one-liberty, ko and seki stones.
    ''' </summary>
    Private clean_goban(0 To 18, 0 To 18) As Integer

    ''' <summary>
    ''' A set of strings joined by CalcolaGruppi. element is 1-based and holds copies of stringa
    ''' records taken when the group was built; being a structure, the scalar fields are copied
    ''' while the ArrayList fields still point at the same lists, so code reads element(k).id and
    ''' goes back to stringhe for current values. size counts member strings, pietre their stones,
    ''' and occhi, similocchi, occhispeciali and liberta collect points merged from the members
    ''' without duplicates.
    ''' </summary>
    Private Structure group
        Dim id, size, pietre, colore As Integer
        Dim occhi As ArrayList
        Dim eyes As Integer
        Dim similocchi As ArrayList
        Dim occhispeciali As ArrayList
        Dim element() As stringa
        Dim territory As Integer
        Dim liberta As ArrayList
    End Structure

    ''' <summary>
    ''' Gruppi is used from index 1 up to the count CalcolaGruppi returns. Gruppo is scratch space
    ''' for LibGruppo: 1 marks a stone of the flood-filled group and 2 a liberty already counted;
    ''' CheckCatture reads the 1 marks right after a LibGruppo call to know which stones to lift.
    ''' </summary>
    Private Gruppi(0 To 70) As group
    Private Gruppo(0 To 18, 0 To 18) As Integer

    ''' <summary>
    ''' ID maps each stone to its index in stringhe and is 0 on empty points; IDGR maps stones to
    ''' their index in Gruppi. Some routines briefly set ID on an empty point so ContaElementi
    ''' counts a trial stone as part of a string, then set it back to 0.
    ''' </summary>
    Private ID(0 To 18, 0 To 18) As Integer
    Private IDGR(0 To 18, 0 To 18) As Integer

    ''' <summary>
    ''' Influence map: Bouzy and CalcolaTerritorio seed stones with 64 for colour 1 and -64 for
    ''' colour -1, then dilation and erosion spread and wear it down. The scoring code reads only
    ''' its sign: positive leans to colour 1, negative to colour -1, and 0 is neutral.
    ''' </summary>
    Private intensity(0 To 18, 0 To 18) As Integer
    ''' <summary>
    ''' Points that Killing stored around strings it found enclosed, in slots 0 and 2; slot 1 is not
    ''' created. Killing writes slot 2 - (colore + 1) while Occhio2 and Occhio3 read slot colore +
    ''' 1, so liberties stored for a colour-1 string (slot 0) are read when judging eyes of colour
    ''' -1 strings, and the reverse.
    ''' </summary>
    Private killingeyes(0 To 2) As ArrayList

    ''' <summary>
    ''' Points filled by RiempieKO, 1-based up to the count it returns and encoded as its own
    ''' comment describes; CalcolaScore decodes them at the end to decide which filled points keep a
    ''' stone.
    ''' </summary>
    Private KOPoint(0 To 10) As Drawing.Point

    ''' <summary>
    ''' A maximal set of orthogonally connected stones of one colour, built by CalcolaStringhe. p is
    ''' 1-based with room for 150 stones. liberties is a Double because AnalizzaStringa adds
    ''' fractional bonuses to the plain count. adiacenze lists the empty points among the eight
    ''' neighbours of its stones, adiacenti every on-board point among them, this string's own
    ''' stones included. status is the rating from CalcolaStati and later passes; CalcolaScore
    ''' removes strings tier by tier from 520 down to 500.
    ''' </summary>
    Private Structure stringa
        Dim id, size, colore As Integer
        Dim p() As Drawing.Point
        Dim status As Integer
        Dim liberta As ArrayList
        Dim liberties As Double
        Dim occhi As ArrayList
        Dim eyes As Integer
        Dim similocchi As ArrayList
        Dim eyeLikes As Integer
        Dim occhispeciali As ArrayList
        Dim specialEyes As Integer
        Dim groupTerritory As Integer
        Dim group As Integer
        Dim adiacenze As ArrayList
        Dim adiacenti As ArrayList
    End Structure

    ''' <summary>
    ''' String table used from index 1; CalcolaStringhe starts its search for a free slot at 1.
    ''' Entries with size 0 are free and get reused, so an index names a string only until the next
    ''' rebuild.
    ''' </summary>
    Private stringhe(0 To 100) As stringa
    ''' <summary>
    ''' areabianca and areanera count stones plus territory, territoriobianco and territorionero
    ''' count empty points only. Bouzy resets all four on each call.
    ''' </summary>
    Private areabianca, areanera, territoriobianco, territorionero As Double
    ''' <summary>
    ''' Set in CalcolaScore as moves played minus stones counted on the board.
    ''' </summary>
    Private catturebianche, catturenere As Integer
    Private checkspecial As Boolean
    ''' <summary>
    ''' N1 is the highest board index, copied from CalcolaScore's argument; every board loop runs
    ''' from 0 to N1 and Interno uses it as the bound. NS and NG hold the last string and group
    ''' counts, lf the number of linkforti entries, and gr the group AnalizzaStringa is working on.
    ''' </summary>
    Private gr, lf, N1, NG, NS As Integer
    ''' <summary>
    ''' Working board shared by every routine: colour 1 is black and -1 white, matching the KOPoint
    ''' and seki encodings, and 0 is empty. CalcolaScore overwrites it many times and on return it
    ''' holds an adjusted board rather than the position the caller placed in it.
    ''' </summary>
    Public finale(0 To 18, 0 To 18) As Integer
    ''' <summary>
    ''' Pairs of string indices, in columns 1 and 2, that CalcolaGruppi found joined through
    ''' FullConnection, 1-based up to lf. CalcolaStati gives each string the lower of its own status
    ''' and its partner's.
    ''' </summary>
    Private linkforti(0 To 100, 0 To 2) As Integer
    ''' <summary>
    ''' Start colour and liberty total carried between the recursive calls of LibGruppo; each
    ''' top-level call resets them.
    ''' </summary>
    Private LGColore, LGTotl As Integer
    ''' <summary>
    ''' Stones of each colour counted by Bouzy. Bouzy only adds to these, so CalcolaScore zeroes
    ''' them at the start and saves and restores them around its second Bouzy call.
    ''' </summary>
    Private pietrebianche, pietrenere As Integer
    ''' <summary>
    ''' Copy of the position as CalcolaScore found it, taken before ko points are filled; it is
    ''' copied back into finale before each later pass so each pass starts from the given stones.
    ''' </summary>
    Private posizione(0 To 18, 0 To 18) As Integer
    Private ricalcola As Boolean
    ''' <summary>
    ''' Stones CercaSeki placed in seki, 1-based up to its return value, using the KOPoint encoding;
    ''' unused slots hold (99, 99).
    ''' </summary>
    Private seki(0 To 100) As Drawing.Point

    ''' <summary>
    ''' A point counts as friendly to colore when it is off the board, or on the board, free of an
    ''' opponent stone and not a point where a colore stone would stand in atari. AndAlso binds
    ''' tighter than OrElse, so the off-board test stands alone. An own stone passes because InAtari
    ''' returns False for occupied points.
    ''' </summary>
    Private Function Amico(ByVal x As Integer, ByVal y As Integer, ByVal colore As Integer) As Boolean
        If Interno(x, y) AndAlso finale(x, y) <> -colore AndAlso Not InAtari(x, y, colore) OrElse Not Interno(x, y) Then
            Amico = True
        Else
            Amico = False
        End If
    End Function

    ''' <summary>
    ''' Fills the rating inputs of string S: liberties with fractional bonuses, eye counts, special
    ''' eyes, eye-like points and its group's territory. It reads ID and finale as CalcolaStringhe
    ''' left them, and the eye tests read the group's occhi and killingeyes, so results depend on
    ''' what strings handled earlier in CalcolaStati's loop stored there.
    ''' </summary>
    Private Sub AnalizzaStringa(ByVal S As Integer)
        Dim a, b, CL As Integer
        Dim V As Drawing.Point
        ' gr also selects the group whose territory is measured at the end.
        gr = stringhe(S).group
        For a = 1 To Gruppi(gr).size
            For b = 1 To Gruppi(gr).element(a).size
                Dim x As Integer = Gruppi(gr).element(a).p(b).X
                Dim y As Integer = Gruppi(gr).element(a).p(b).Y
            Next
        Next
        ' ContaElementi only appends to liberta, so the list is cleared first to hold just current
        ' liberties.
        stringhe(S).liberta.Clear()
        ' Plain count of empty orthogonal neighbours; CL keeps this integer before any bonus is
        ' added.
        stringhe(S).liberties = ContaElementi(S, "LS")
        CL = CInt(stringhe(S).liberties)
        For Each Punto As Drawing.Point In stringhe(S).liberta
            ' One extra liberty for each liberty where an opponent stone would stand in atari, but
            ' only when S already has more than one liberty.
            If InAtari(Punto.X, Punto.Y, -stringhe(S).colore) AndAlso stringhe(S).liberties > 1 Then stringhe(S).liberties += 1
            ' A trial stone of S's colour on the liberty lets LibGruppo measure how many liberties
            ' that extension would have; it is taken off again below so the board is unchanged
            ' after the loop.
            finale(Punto.X, Punto.Y) = stringhe(S).colore
            V = Punto
            Dim L As Integer = LibGruppo(V.X, V.Y)
            ' An extension that loses no liberties is worth 1/3, and one that gains at least two
            ' is worth a further 1/2. Example: CL = 2 and the extension has 4 liberties, so 4 >= 2
            ' adds 1/3 and 4 > 3 adds 1/2, and this liberty raises the score by 5/6.
            If L >= CL And CL > 1 Then stringhe(S).liberties += 1 / 3
            If L > CL + 1 And CL > 1 Then stringhe(S).liberties += 1 / 2
            finale(Punto.X, Punto.Y) = 0
        Next
        ' Any bonus at all adds another 1/6. Example: CL = 2 with one 5/6 extension gives 2 + 5/6
        ' + 1/6 = 3.
        If stringhe(S).liberties - CL > 0 Then stringhe(S).liberties += 1 / 6
        If bonus(S) Then stringhe(S).liberties += 1 / 2
        ' Each ContaElementi eye call also adds the points it finds to S's occhi, and Occhio2 and
        ' Occhio3 read that list, so E1 must run before E2 and E2 before E3.
        stringhe(S).eyes = ContaElementi(S, "E1")
        stringhe(S).eyes += ContaElementi(S, "E2")
        stringhe(S).eyes += ContaElementi(S, "E3")
        ' SE skips points already in occhi, so it depends on the eye calls above.
        stringhe(S).specialEyes = ContaElementi(S, "SE")
        stringhe(S).eyeLikes = ContaElementi(S, "EL")
        ' Territory is measured for the whole group on a board CalcolaTerritorio restores, so
        ' strings of the same group get the same value within one pass.
        stringhe(S).groupTerritory = CalcolaTerritorio(gr)
    End Sub

    ''' <summary>
    ''' Builds the influence map for the whole board and turns it into area and territory counts.
    ''' Stones seed the map, 8 Dilata passes spread it, 21 Cancella passes wear it back, and finale
    ''' is then restored so only intensity carries the result. CalcolaScore reads intensity after
    ''' each call, so the fringe points zeroed here also affect its later passes.
    ''' </summary>
    Private Sub Bouzy()
        Dim w, k, x, y, TX, TY As Integer
        Dim istanzaI, istanzaJ As Integer
        Dim tentativi, istanze As Integer

        Dim Punto As Drawing.Point
        Dim checklist As ArrayList
        checklist = New ArrayList
        Dim numero_repetita As Integer = 8
        Dim numero_erosioni As Integer = 21
        tentativi = numero_repetita
        istanze = numero_erosioni
        areabianca = 0
        areanera = 0
        territoriobianco = 0
        territorionero = 0
        ' Dilata and Cancella colour empty points in finale as influence spreads, so the board is
        ' saved here and copied back after erosion.
        Array.Copy(finale, backup_goban, 361)

        For I = 0 To N1
            For J = 0 To N1
                intensity(I, J) = 0
            Next J
        Next I

        ' Every stone starts at full strength, +64 for colour 1 and -64 for colour -1; empty
        ' points start at 0.
        For I = 0 To N1
            For J = 0 To N1
                intensity(I, J) = 0
                If finale(I, J) = 1 Then intensity(I, J) = 64
                If finale(I, J) = -1 Then intensity(I, J) = -64
            Next J
        Next I

        For istanzaI = 1 To tentativi
            Dilata()
        Next istanzaI

        For istanzaJ = 1 To istanze
            Cancella()
        Next istanzaJ


        Array.Copy(backup_goban, finale, 361)

        ' Finds empty influenced points on the fringe of a region: w counts empty uninfluenced
        ' orthogonal neighbours, k empty influenced ones, and a point with w > 0 and k < 2 is
        ' dropped. Example: the tip of a one-point-wide tongue of influence has w = 1 and k = 1
        ' and is dropped; a point with k = 3 is kept even when it touches a neutral point.
        For I = 0 To N1
            For J = 0 To N1
                k = 0
                w = 0
                If intensity(I, J) <> 0 AndAlso finale(I, J) = 0 Then
                    If Interno(I + 1, J) Then If finale(I + 1, J) = 0 AndAlso intensity(I + 1, J) = 0 Then w = w + 1
                    If Interno(I + 1, J) Then If finale(I + 1, J) = 0 AndAlso intensity(I + 1, J) <> 0 Then k = k + 1
                    If Interno(I - 1, J) Then If finale(I - 1, J) = 0 AndAlso intensity(I - 1, J) = 0 Then w = w + 1
                    If Interno(I - 1, J) Then If finale(I - 1, J) = 0 AndAlso intensity(I - 1, J) <> 0 Then k = k + 1
                    If Interno(I, J + 1) Then If finale(I, J + 1) = 0 AndAlso intensity(I, J + 1) = 0 Then w = w + 1
                    If Interno(I, J + 1) Then If finale(I, J + 1) = 0 AndAlso intensity(I, J + 1) <> 0 Then k = k + 1
                    If Interno(I, J - 1) Then If finale(I, J - 1) = 0 AndAlso intensity(I, J - 1) = 0 Then w = w + 1
                    If Interno(I, J - 1) Then If finale(I, J - 1) = 0 AndAlso intensity(I, J - 1) <> 0 Then k = k + 1

                End If
                ' w and k stay 0 unless the test above passed, so only empty influenced points can
                ' be listed here.
                If w > 0 And k < 2 AndAlso Not checklist.Contains(New Drawing.Point(I, J)) Then checklist.Add(New Drawing.Point(I, J))
            Next J
        Next I

        For Each Punto In checklist
            TX = Punto.X
            TY = Punto.Y
            ' Dropped points become neutral in intensity too, and CalcolaScore's later passes see
            ' them that way.
            intensity(TX, TY) = 0
        Next

        ' Area counts stones plus territory; territory counts empty points whose influence sign is
        ' 1 (areanera) or -1 (areabianca), skipping dropped points. The stone counters are added
        ' to here but never reset by Bouzy.
        For I = 0 To N1
            For J = 0 To N1
                If finale(I, J) = -1 Then areabianca = areabianca + 1 : pietrebianche += 1
                If finale(I, J) = 1 Then areanera = areanera + 1 : pietrenere += 1
                If finale(I, J) = 0 AndAlso intensity(I, J) < 0 AndAlso Not checklist.Contains(New Drawing.Point(I, J)) Then
                    areabianca = areabianca + 1 : territoriobianco = territoriobianco + 1
                End If
                If finale(I, J) = 0 AndAlso intensity(I, J) > 0 AndAlso Not checklist.Contains(New Drawing.Point(I, J)) Then
                    areanera = areanera + 1 : territorionero = territorionero + 1
                End If
            Next J
        Next I

    End Sub

    ''' <summary>
    ''' One erosion pass; every point reads the snapshot taken here, so the pass does not depend on
    ''' scan order.
    ''' </summary>
    Private Sub Cancella()

        Array.Copy(finale, buffer_goban, 361)
        Array.Copy(intensity, buffer_intensity, 361)
        For I = 0 To N1
            For J = 0 To N1
                Cancella_elemento(I, J)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Weakens a coloured point, stone or point painted by Dilata, by one unit toward zero for each
    ''' on-board orthogonal neighbour whose snapshot colour differs, empty included; when intensity
    ''' reaches 0 the colour is cleared and the loop stops. Off-board neighbours do not weaken it.
    ''' Example: a colour-1 point with intensity 2 and two differing neighbours drops to 1, then 0,
    ''' and is cleared; with intensity 3 it ends at 1 and keeps its colour.
    ''' </summary>
    Private Sub Cancella_elemento(ByVal i As Integer, ByVal j As Integer)
        Dim r As Integer
        Dim x As Integer
        Dim ELEMENTO As Integer
        Dim y As Integer
        ELEMENTO = buffer_goban(i, j)
        If ELEMENTO <> 0 Then
            For r = 1 To 4
                x = Vicino(r, i, j).X
                y = Vicino(r, i, j).Y
                If Interno(x, y) AndAlso buffer_goban(x, y) <> ELEMENTO Then intensity(i, j) = intensity(i, j) - Math.Sign(ELEMENTO)
                If Interno(x, y) AndAlso intensity(i, j) = 0 Then
                    finale(i, j) = 0
                    Exit For
                End If
            Next r
        End If


    End Sub

    ''' <summary>
    ''' Returns the score with colour 1 counted positive: the area result areanera - areabianca -
    ''' komi, or, when regole equals what modPhotoKifu.D returns for ("Japanese", -1), the territory
    ''' result with captures. NN1 is the highest board index; pietreh is taken from colour 1's
    ''' stones and added to colour -1's area; the move counts minus stones on the board give
    ''' captures. Returns 1000 instead when 60 or more empty points stay neutral after the influence
    ''' pass.
    ''' </summary>
    Public Function CalcolaScore(ByVal NN1 As Integer, ByVal regole As String, ByVal komi As Double, ByVal pietreh As Integer, ByVal mossebianche As Integer, ByVal mossenere As Integer) As Double
        Dim I, J, II, kocalc, sekicalc As Integer
        Dim vuoti As Integer
        Dim vuotiarr(0 To 18, 0 To 18) As Integer
        Dim statiarr(0 To 18, 0 To 18) As Integer
        Dim scoreinternazionale, scorejapanese As Double
        Dim pietrebianchebackup, pietrenerebackup As Integer
        Dim intem As Boolean
        Dim Punto As Drawing.Point
        N1 = NN1
        pietrebianche = 0
        pietrenere = 0
        killingeyes(0) = New ArrayList
        killingeyes(2) = New ArrayList
        ' Snapshot before RiempieKO changes the board; later passes copy it back into finale.
        Array.Copy(finale, posizione, 361)

        For I = 1 To 100
            bonus(I) = False
        Next
        scoreinternazionale = 0
        scorejapanese = 0
        ' Ko points are filled first so the string analysis sees them occupied; kocalc is how many
        ' KOPoint entries were written.
        kocalc = RiempieKO()
        ' checkspecial lets CalcolaStati use Killing; the removal loop switches it off when it
        ' first reaches the 500 tier.
        checkspecial = True
        Do
            ' Setting records to Nothing drops their lists; CalcolaStringhe allocates fresh lists
            ' for each string it creates and CalcolaGruppi for each group it builds.
            For I = 1 To 100
                stringhe(I) = Nothing
            Next
            For I = 1 To 50
                Gruppi(I) = Nothing
            Next

            ' Order matters: groups are built from strings, statuses need groups and eye data, and
            ' CercaSnapBack and CercaSeki then overwrite the statuses of the strings they match.
            NS = CalcolaStringhe()
            NG = CalcolaGruppi()
            CalcolaStati()
            CercaSnapBack()
            sekicalc = CercaSeki()
            ' Only the highest status tier present is removed in a round: strings at 520 if any,
            ' otherwise 519, and so on down to 500. After a removal everything is rebuilt, because
            ' lifting stones changes liberties, eyes and territory around them. Example: with
            ' strings at 515 and 503, the 515 string goes this round and the 503 string is rated
            ' again next round. Strings below 500, those at 100 included, are not removed by this
            ' loop.
            vuoti = 0
            For I = 1 To 100
                If stringhe(I).status = 520 Then
                    ' rigioca liberta autosnap-back
                    RimuoveStringa(I) : vuoti += 1
                End If
            Next
            If vuoti = 0 Then
                For I = 1 To 100
                    If stringhe(I).status = 519 Then
                        ' rigioca liberta autosnap-back
                        RimuoveStringa(I) : vuoti += 1
                    End If
                Next
            End If
            If vuoti = 0 Then
                For I = 1 To 100
                    If stringhe(I).status = 518 Then
                        ' rigioca liberta autosnap-back
                        RimuoveStringa(I) : vuoti += 1
                    End If
                Next
            End If
            If vuoti = 0 Then
                For I = 1 To 100
                    If stringhe(I).status = 517 Then
                        ' rigioca liberta autosnap-back
                        RimuoveStringa(I) : vuoti += 1
                    End If
                Next
            End If

            If vuoti = 0 Then
                For I = 1 To 100
                    If stringhe(I).status = 516 Then
                        ' rigioca liberta autosnap-back
                        RimuoveStringa(I) : vuoti += 1
                    End If
                Next
            End If

            If vuoti = 0 Then
                For I = 1 To 100
                    If stringhe(I).status = 515 Then
                        ' cattura inevitabile
                        RimuoveStringa(I) : vuoti += 1
                    End If
                Next
            End If
            If vuoti = 0 Then
                For I = 1 To 100
                    If stringhe(I).status = 514 Then
                        ' probabile cattura
                        RimuoveStringa(I) : vuoti += 1
                    End If
                Next
            End If

            If vuoti = 0 Then
                For I = 1 To 100
                    If stringhe(I).status = 513 Then
                        ' cattura possibile
                        RimuoveStringa(I) : vuoti += 1
                    End If
                Next
            End If
            If vuoti = 0 Then
                For I = 1 To 100
                    If stringhe(I).status = 512 Then
                        ' cattura probabile con molte liberta' in comune
                        RimuoveStringa(I) : vuoti += 1
                    End If
                Next
            End If

            If vuoti = 0 Then
                For I = 1 To 100
                    If stringhe(I).status = 511 Then
                        ' cattura probabile con liberta' in comune
                        RimuoveStringa(I) : vuoti += 1
                    End If
                Next
            End If
            If vuoti = 0 Then
                For I = 1 To 100
                    If stringhe(I).status = 510 Then
                        'cattura ridotta con liberta' in comune
                        RimuoveStringa(I) : vuoti += 1
                    End If
                Next
            End If
            If vuoti = 0 Then
                For I = 1 To 100
                    If stringhe(I).status = 509 Then
                        'cattura ancora piu piccola?
                        RimuoveStringa(I) : vuoti += 1
                    End If
                Next
            End If

            If vuoti = 0 Then
                For I = 1 To 100
                    If stringhe(I).status = 508 Then
                        'cattura molto improbabile
                        RimuoveStringa(I) : vuoti += 1
                    End If
                Next
            End If
            If vuoti = 0 Then
                For I = 1 To 100
                    If stringhe(I).status = 507 Then
                        ' cattura eventuale ma con gruppo efficace
                        RimuoveStringa(I) : vuoti += 1
                    End If
                Next
            End If

            If vuoti = 0 Then
                For I = 1 To 100
                    If stringhe(I).status = 506 Then
                        ' cattura ma gruppo rimane piu' formato
                        RimuoveStringa(I) : vuoti += 1
                    End If
                Next
            End If
            If vuoti = 0 Then
                For I = 1 To 100
                    If stringhe(I).status = 505 Then
                        ' probabile cattura ma gruppo rimane piu' formato
                        RimuoveStringa(I) : vuoti += 1
                    End If
                Next
            End If
            If vuoti = 0 Then
                For I = 1 To 100
                    If stringhe(I).status = 504 Then
                        ' possibile cattura ma gruppo rimane piu' formato
                        RimuoveStringa(I) : vuoti += 1
                    End If
                Next
            End If
            If vuoti = 0 Then
                For I = 1 To 100
                    If stringhe(I).status = 503 Then
                        ' possibile cattura ma gruppo rimane piu' formato
                        RimuoveStringa(I) : vuoti += 1
                    End If
                Next
            End If
            If vuoti = 0 Then
                For I = 1 To 100
                    If stringhe(I).status = 502 Then
                        ' possibile cattura ma gruppo e' ottimo
                        RimuoveStringa(I) : vuoti += 1
                    End If
                Next
            End If
            If vuoti = 0 Then
                For I = 1 To 100
                    If stringhe(I).status = 501 Then
                        '  cattura improbabile
                        RimuoveStringa(I) : vuoti += 1
                    End If
                Next
            End If
            If vuoti = 0 Then
                For I = 1 To 100
                    If stringhe(I).status = 500 Then
                        ' in teoria cattura senza problemi ma ultimo check
                        RimuoveStringa(I) : vuoti += 1
                    End If
                Next
                ' Reached only when no tier from 520 to 501 removed anything. The first time,
                ' checkspecial is cleared and the loop runs again even if the 500 tier was empty,
                ' so the next ratings skip Killing; after that the loop ends at the first round
                ' that removes nothing at all.
                If vuoti = 0 And Not checkspecial Then
                    Exit Do
                Else
                    checkspecial = False
                End If
            End If
            ' Lets the application process pending window messages between rounds.
            Application.DoEvents()
        Loop

        Array.Copy(finale, clean_goban, 361)
        ' statiarr keeps the last status of each remaining stone; points of removed strings stay 0
        ' because RimuoveStringa cleared their ID.
        For I = 0 To N1
            For J = 0 To N1
                If ID(I, J) <> 0 Then
                    statiarr(I, J) = stringhe(ID(I, J)).status
                End If
            Next J
        Next I

        ' Influence of the cleaned board. The stone counters used in the final score come from
        ' this call, and its intensity is the map all later passes read.
        Bouzy()

        Dim checklist As New ArrayList
        Dim alternatewhite As New ArrayList

        ' The given stones go back, including those just removed, while intensity still describes
        ' the cleaned board, so removed stones now sit inside the other colour's influence.
        Array.Copy(posizione, finale, 361)

        Array.Copy(intensity, backup_intensity, 361)
        NS = CalcolaStringhe()

        ' vuotiarr holds 2 for empty points and, for a stone, its string's liberty count in the
        ' given position. Stones of removed strings get status 500, so the K1 < 500 tests below
        ' pass over them.
        For I = 0 To N1
            For J = 0 To N1
                vuotiarr(I, J) = 2
                If finale(I, J) <> 0 AndAlso ID(I, J) = 0 Then
                    vuotiarr(I, J) = 1
                End If
                If finale(I, J) <> 0 AndAlso ID(I, J) <> 0 Then
                    vuotiarr(I, J) = ContaElementi(ID(I, J), "LS")
                End If
                If finale(I, J) <> 0 AndAlso statiarr(I, J) = 0 Then
                    statiarr(I, J) = 500
                End If
            Next J
        Next I

        vuoti = 0

        ' Neutral empty points are filled with colour 1 for the first replay pass; their number
        ' decides the early exit.
        For I = 0 To N1
            For J = 0 To N1
                If finale(I, J) = 0 AndAlso intensity(I, J) = 0 Then
                    finale(I, J) = 1
                    vuoti = vuoti + 1
                End If
            Next J
        Next I

        ' With 60 or more neutral points no further scoring is done and 1000 is returned.
        If vuoti >= 60 Then
            CalcolaScore = 1000
        Else
            ' Strings and groups are rebuilt on the filled board and liberties reset to plain
            ' counts, without AnalizzaStringa's bonuses.
            NS = CalcolaStringhe()
            NG = CalcolaGruppi()
            For II = 1 To 100
                If stringhe(II).size > 0 Then
                    stringhe(II).liberties = ContaElementi(II, "LS")
                End If
            Next II
            ' Each round looks for a string with at most one liberty, not from a removed string
            ' (K1 < 500), and with poss > size; poss sums vuotiarr over its stones, so it equals
            ' size when every stone stood in a one-liberty string originally. The first such
            ' string gets one move, all tables are rebuilt and the scan restarts; the loop ends
            ' when a full scan plays no new point.
            Do
                intem = False

                For I = 1 To 100
                    If stringhe(I).size > 0 Then
                        Dim poss As Integer
                        Dim K1, K2, K3 As Integer
                        Dim R As Drawing.Point
                        poss = 0
                        For II = 1 To stringhe(I).size
                            poss += vuotiarr(stringhe(I).p(II).X, stringhe(I).p(II).Y)
                        Next II
                        K1 = statiarr(stringhe(I).p(1).X, stringhe(I).p(1).Y)
                        K2 = CInt(stringhe(I).liberties)

                        If stringhe(I).liberties <= 1 AndAlso poss > stringhe(I).size AndAlso K1 < 500 Then

                            ' RimuoveAtari returns the first same-colour influenced point whose
                            ' play raises the string's liberties; X = 99 means none was found, and
                            ' the string's first listed liberty is tried instead.
                            R = RimuoveAtari(I, K2)
                            K3 = R.X
                            Dim K4 As Integer = R.Y

                            If K3 = 99 AndAlso stringhe(I).liberta.Count > 0 Then
                                R = CType(stringhe(I).liberta(0), Drawing.Point)
                                K3 = R.X
                                K4 = R.Y
                            End If

                            ' Each point is played at most once in this pass, which bounds the
                            ' restarts by the number of board points.
                            If K3 <> 99 And Not alternatewhite.Contains(R) Then
                                alternatewhite.Add(R)
                                finale(K3, K4) = stringhe(I).colore
                                CheckCatture(K3, K4)
                                NS = CalcolaStringhe()
                                NG = CalcolaGruppi()
                                For II = 1 To 100
                                    If stringhe(II).size > 0 Then
                                        stringhe(II).liberties = ContaElementi(II, "LS")
                                    End If
                                Next II
                                intem = True
                            ElseIf stringhe(I).liberties = 0 Then
                                For Each pu As Drawing.Point In stringhe(I).adiacenti
                                    If intensity(pu.X, pu.Y) = 0 And finale(pu.X, pu.Y) = -stringhe(I).colore Then
                                        finale(pu.X, pu.Y) = stringhe(I).colore
                                        If LibGruppo(pu.X, pu.Y) > 0 Then Exit For
                                    End If
                                Next
                            End If

                        End If
                    End If

                    If intem Then Exit For
                Next I
                Application.DoEvents()
            Loop While intem

            ' Second replay pass: the same procedure with neutral points filled with colour -1 and
            ' moves kept in checklist.
            Array.Copy(posizione, finale, 361)

            ' The influence of the cleaned board, saved before the first pass, is put back.
            Array.Copy(backup_intensity, intensity, 361)

            For I = 0 To N1
                For J = 0 To N1
                    If finale(I, J) = 0 AndAlso intensity(I, J) = 0 Then
                        finale(I, J) = -1
                    End If
                Next J
            Next I

            NS = CalcolaStringhe()
            NG = CalcolaGruppi()

            For II = 1 To 100
                If stringhe(II).size > 0 Then
                    stringhe(II).liberties = ContaElementi(II, "LS")
                End If
            Next II


            Do
                intem = False

                For I = 1 To 100
                    If stringhe(I).size > 0 Then
                        Dim poss As Integer
                        Dim K1, K2, K3 As Integer
                        Dim R As Drawing.Point
                        poss = 0
                        For II = 1 To stringhe(I).size
                            poss += vuotiarr(stringhe(I).p(II).X, stringhe(I).p(II).Y)
                        Next II
                        K1 = statiarr(stringhe(I).p(1).X, stringhe(I).p(1).Y)
                        K2 = CInt(stringhe(I).liberties)

                        If stringhe(I).liberties <= 1 AndAlso poss > stringhe(I).size AndAlso K1 < 500 Then

                            R = RimuoveAtari(I, K2)
                            K3 = R.X
                            Dim K4 As Integer = R.Y

                            If K3 = 99 AndAlso stringhe(I).liberta.Count > 0 Then
                                R = CType(stringhe(I).liberta(0), Drawing.Point)
                                K3 = R.X
                                K4 = R.Y
                            End If

                            If K3 <> 99 And Not checklist.Contains(R) Then
                                checklist.Add(R)
                                finale(K3, K4) = stringhe(I).colore
                                CheckCatture(K3, K4)
                                NS = CalcolaStringhe()
                                NG = CalcolaGruppi()
                                For II = 1 To 100
                                    If stringhe(II).size > 0 Then
                                        stringhe(II).liberties = ContaElementi(II, "LS")
                                    End If
                                Next II
                                intem = True
                            ElseIf stringhe(I).liberties = 0 Then
                                For Each pu As Drawing.Point In stringhe(I).adiacenti
                                    If intensity(pu.X, pu.Y) = 0 And finale(pu.X, pu.Y) = -stringhe(I).colore Then
                                        finale(pu.X, pu.Y) = stringhe(I).colore
                                        If LibGruppo(pu.X, pu.Y) > 0 Then Exit For
                                    End If
                                Next
                            End If

                        End If
                    End If

                    If intem Then Exit For
                Next I
                Application.DoEvents()
            Loop While intem

            ' Point corrections: whitepic is later taken from territorionero and added to
            ' areabianca, blackpic taken from territoriobianco and added to areanera.
            Dim whitepic, blackpic As Integer

            whitepic = 0 : blackpic = 0

            ' A point played in both replay passes adds one to whitepic when its influence is
            ' positive and to blackpic otherwise, and captures around it are resolved on the
            ' current board.
            For Each Punto In alternatewhite
                Dim CX, CY As Integer
                CX = Punto.X : CY = Punto.Y
                If checklist.Contains(Punto) Then
                    If System.Math.Sign(intensity(CX, CY)) > 0 Then whitepic += 1 Else blackpic += 1
                    CheckCatture(CX, CY)
                End If
            Next

            ' Groups, ratings and seki are recomputed on the board left by the second pass; the
            ' seki stones found here are applied after the ko points.
            CalcolaGruppi()
            CalcolaStati()
            sekicalc = CercaSeki()

            Array.Copy(posizione, finale, 361)

            NS = CalcolaStringhe()

            ' For each stone in neutral influence whose string has one liberty, that liberty is
            ' tested once with a trial stone of the string's colour. kobackup keeps the colour the
            ' point will get: the string's colour if the extension has two or more liberties, else
            ' the opponent's, which also adds one to whitepic for a colour-1 string or to blackpic
            ' for a colour -1 string. kobackup is sized to the board, so points not set read 0.
            Dim finecheck As New ArrayList
            Dim kobackup(0 To N1, 0 To N1) As Integer
            For I = 0 To N1
                For J = 0 To N1
                    If intensity(I, J) = 0 AndAlso finale(I, J) <> 0 Then
                        II = ID(I, J)
                        If ContaElementi(II, "LS") = 1 Then
                            Punto = CType(stringhe(II).liberta(0), Drawing.Point)
                            If Not finecheck.Contains(Punto) Then
                                finecheck.Add(Punto)
                                kobackup(Punto.X, Punto.Y) = stringhe(II).colore
                                finale(Punto.X, Punto.Y) = stringhe(II).colore
                                If LibGruppo(Punto.X, Punto.Y) <= 1 Then
                                    kobackup(Punto.X, Punto.Y) = -stringhe(II).colore
                                    If stringhe(II).colore = 1 Then whitepic += 1 Else blackpic += 1
                                End If
                                finale(Punto.X, Punto.Y) = 0
                            End If
                        End If
                    End If
                Next
            Next

            ' The stones recorded above go onto the cleaned board with captures resolved, each
            ' adding one to whitepic when colour 1 and to blackpic otherwise. Example: a colour-1
            ' string whose extension would have one liberty gets a colour -1 stone, adding one to
            ' whitepic above and one to blackpic here.
            Array.Copy(clean_goban, finale, 361)

            For Each Punto In finecheck
                Dim K1, K2 As Integer
                K1 = Punto.X : K2 = Punto.Y
                finale(K1, K2) = kobackup(K1, K2)
                If finale(K1, K2) = 1 Then whitepic += 1 Else blackpic += 1
                CheckCatture(K1, K2)
            Next

            ' A ko fill is kept only where the cleaned board's influence has the filling colour's
            ' sign. Example: entry (-5, -8) decodes to point (4, 7) and colour -1; if intensity
            ' there is negative a colour -1 stone is placed and blackpic grows by one.
            For I = 1 To kocalc
                Dim koI As Integer = Math.Abs(KOPoint(I).X) - 1
                Dim koJ As Integer = Math.Abs(KOPoint(I).Y) - 1
                If Math.Sign(intensity(koI, koJ)) = Math.Sign(KOPoint(I).X) Then
                    finale(koI, koJ) = Math.Sign(KOPoint(I).X)
                    If finale(koI, koJ) = 1 Then whitepic += 1 Else blackpic += 1
                End If
            Next
            ' Seki stones are put back with their stored colour; when the point was empty yet
            ' influenced, the stone counter of that colour grows by one.
            For I = 1 To sekicalc
                Dim pi As Integer = Math.Abs(seki(I).X) - 1
                Dim pj As Integer = Math.Abs(seki(I).Y) - 1
                If finale(pi, pj) = 0 And intensity(pi, pj) <> 0 Then
                    'non previsti
                    If System.Math.Sign(Math.Sign(seki(I).X)) > 0 Then
                        pietrenere += 1
                    Else
                        pietrebianche += 1
                    End If
                End If
                finale(pi, pj) = Math.Sign(seki(I).X)
            Next

            ' Bouzy adds to the stone counters again, so they are saved and restored; only its
            ' area and territory totals are kept.
            pietrebianchebackup = pietrebianche
            pietrenerebackup = pietrenere
            Bouzy()

            pietrebianche = pietrebianchebackup
            pietrenere = pietrenerebackup
            ' pietreh leaves colour 1's stone count here and is added to colour -1's area below.
            pietrenere -= pietreh
            If ricalcola Then CalcolaStringhe() : CalcolaGruppi()
            ' Captures are moves minus stones left. Example: mossenere 120 with 110 colour-1
            ' stones counted gives catturenere 10.
            catturenere = mossenere - pietrenere
            catturebianche = mossebianche - pietrebianche


            territorionero -= whitepic
            territoriobianco -= blackpic
            areabianca += whitepic
            areanera += blackpic
            areabianca = areabianca + pietreh

            ' Area score example: areanera 185, areabianca 176 and komi 6.5 give 2.5 in favour of
            ' colour 1.
            scoreinternazionale = areanera - areabianca - komi

            ' Territory score example: territorionero 60, catturebianche 5, territoriobianco 55,
            ' catturenere 3 and komi 6.5 give 0.5.
            scorejapanese = territorionero + catturebianche - territoriobianco - catturenere - komi

            ' Only a regole equal to modPhotoKifu.D's result for these arguments selects the
            ' territory score; any other string gets the area score.
            If regole <> modPhotoKifu.D("Japanese", -1) Then CalcolaScore = scoreinternazionale Else CalcolaScore = scorejapanese

        End If
    End Function

    ''' <summary>
    ''' Rates every string and merges eye data into groups. For each group it re-analyses the member
    ''' strings until the group's eye count stops changing, then a second pass passes statuses along
    ''' strong links and sets strings of groups with enough eyes or territory to 100, a status the
    ''' removal loop in CalcolaScore leaves alone.
    ''' </summary>
    Private Sub CalcolaStati()
        Dim indGruppo, indStringa, indElemento, statoLink, q1, q2, q3 As Integer
        Dim idStringa As Integer
        Dim candidati As New ArrayList
        Dim collegati As New ArrayList
        Dim contatti As Integer
        Dim p1, p2, p3, pc As Drawing.Point
        Dim x1, y1, x2, y2, x3, y3 As Integer
        Dim dist12, dist13, dist23 As Integer
        Dim trovato, vicini As Boolean
        Dim occhiPrima As Integer

        ' intensity is restored at the end so the rating pass leaves the influence map as it found
        ' it.
        Array.Copy(intensity, backup_intensity, 361)

        For indGruppo = 1 To 70
            If Gruppi(indGruppo).size > 0 Then
                Gruppi(indGruppo).occhi.Clear()
                Gruppi(indGruppo).similocchi.Clear()
                Gruppi(indGruppo).occhispeciali.Clear()
                Gruppi(indGruppo).pietre = 0
                occhiPrima = 0
                ' Repeats while a pass changes the group's eye count, since new points in the
                ' group's occhi change what Occhio2 and Occhio3 find for the members.
                Do
                    occhiPrima = Gruppi(indGruppo).eyes
                    Gruppi(indGruppo).pietre = 0
                    For indElemento = 1 To Gruppi(indGruppo).size
                        idStringa = Gruppi(indGruppo).element(indElemento).id
                        If idStringa > 0 AndAlso stringhe(idStringa).size > 0 Then
                            AnalizzaStringa(idStringa)
                            ' Status falls as eyes, liberties and territory grow: 520 -
                            ' Round(eyes/2 + 2*liberties + territory/2), and Math.Round rounds
                            ' halves to even. Example: eyes 0, liberties 2 and territory 1 give
                            ' 4.5, rounded to 4, so status 516.
                            stringhe(idStringa).status = CInt(520 - Math.Round(stringhe(idStringa).eyes / 2 + stringhe(idStringa).liberties * 2 + stringhe(idStringa).groupTerritory / 2))
                        End If
                    Next

                    ' Member points are merged into the group lists without duplicates; eyes grows
                    ' by one per new eye point and pietre sums the member stones.
                    For indElemento = 1 To Gruppi(indGruppo).size
                        idStringa = Gruppi(indGruppo).element(indElemento).id
                        If idStringa > 0 AndAlso stringhe(idStringa).size > 0 Then
                            For Each punto As Drawing.Point In stringhe(idStringa).occhi
                                If Not Gruppi(indGruppo).occhi.Contains(punto) Then
                                    Gruppi(indGruppo).occhi.Add(punto)
                                    Gruppi(indGruppo).eyes += 1
                                End If
                            Next
                            For Each punto As Drawing.Point In stringhe(idStringa).similocchi
                                If Not Gruppi(indGruppo).similocchi.Contains(punto) Then Gruppi(indGruppo).similocchi.Add(punto)
                            Next
                            For Each punto As Drawing.Point In stringhe(idStringa).occhispeciali
                                If Not Gruppi(indGruppo).occhispeciali.Contains(punto) Then Gruppi(indGruppo).occhispeciali.Add(punto)
                            Next
                            For Each punto As Drawing.Point In stringhe(idStringa).liberta
                                If Not Gruppi(indGruppo).liberta.Contains(punto) Then Gruppi(indGruppo).liberta.Add(punto)
                            Next
                            Gruppi(indGruppo).pietre += stringhe(idStringa).size
                        End If
                    Next
                    ' Each member measured territory for this same group, so the last member
                    ' visited supplies the value.
                    Gruppi(indGruppo).territory = stringhe(idStringa).groupTerritory

                    ' Candidates are the special eyes plus the eye-like points not among them, the
                    ' latter marked by adding 100 to X. A pair is a contact when the two points
                    ' are orthogonally adjacent and at least one is a special eye. Example:
                    ' special eye (3, 4) and eye-like (3, 5), stored as (103, 5), give one contact
                    ' and collegati {(3, 4), (3, 5)}.
                    candidati.Clear()
                    For Each punto As Drawing.Point In Gruppi(indGruppo).occhispeciali
                        candidati.Add(punto)
                    Next
                    For Each punto As Drawing.Point In Gruppi(indGruppo).similocchi
                        If Not candidati.Contains(punto) Then candidati.Add(New Drawing.Point(100 + punto.X, punto.Y))
                    Next

                    contatti = 0
                    collegati.Clear()
                    If candidati.Count > 1 Then
                        trovato = False
                        For q1 = 0 To candidati.Count - 2
                            pc = CType(candidati(q1), Drawing.Point)
                            If pc.X >= 100 Then x1 = pc.X - 100 Else x1 = pc.X
                            y1 = pc.Y
                            For q2 = q1 + 1 To candidati.Count - 1
                                pc = CType(candidati(q2), Drawing.Point)
                                If pc.X >= 100 Then x2 = pc.X - 100 Else x2 = pc.X
                                y2 = pc.Y
                                vicini = (x1 = x2 And Math.Abs(y1 - y2) = 1 Or y1 = y2 And Math.Abs(x1 - x2) = 1)
                                If vicini And (CType(candidati(q1), Drawing.Point).X < 100 Or CType(candidati(q2), Drawing.Point).X < 100) Then
                                    contatti += 1
                                    If Not collegati.Contains(New Drawing.Point(x1, y1)) Then collegati.Add(New Drawing.Point(x1, y1))
                                    If Not collegati.Contains(New Drawing.Point(x2, y2)) Then collegati.Add(New Drawing.Point(x2, y2))
                                End If
                            Next
                        Next
                    End If

                    ' One contact turns the two points into one eye and takes them off the other
                    ' lists. Two contacts over three points likewise form one eye; two contacts
                    ' over four points give the group two eyes when its territory exceeds 2, and
                    ' more than two contacts do so when it exceeds 3. An eye is added only if p1
                    ' is not in occhi yet, so repeats of the outer loop do not add it again.
                    Select Case contatti
                        Case 1
                            p1 = CType(collegati(0), Drawing.Point)
                            p2 = CType(collegati(1), Drawing.Point)
                            If Not Gruppi(indGruppo).occhi.Contains(p1) Then
                                Gruppi(indGruppo).occhi.Add(p1)
                                Gruppi(indGruppo).occhi.Add(p2)
                                Gruppi(indGruppo).eyes += 1
                            End If
                            If Gruppi(indGruppo).similocchi.Contains(p1) Then Gruppi(indGruppo).similocchi.Remove(p1)
                            If Gruppi(indGruppo).similocchi.Contains(p2) Then Gruppi(indGruppo).similocchi.Remove(p2)
                            If Gruppi(indGruppo).occhispeciali.Contains(p1) Then Gruppi(indGruppo).occhispeciali.Remove(p1)
                            If Gruppi(indGruppo).occhispeciali.Contains(p2) Then Gruppi(indGruppo).occhispeciali.Remove(p2)
                        Case 2
                            If collegati.Count = 3 Then
                                p1 = CType(collegati(0), Drawing.Point)
                                p2 = CType(collegati(1), Drawing.Point)
                                p3 = CType(collegati(2), Drawing.Point)
                                If Not Gruppi(indGruppo).occhi.Contains(p1) Then
                                    Gruppi(indGruppo).occhi.Add(p1)
                                    Gruppi(indGruppo).occhi.Add(p2)
                                    Gruppi(indGruppo).occhi.Add(p3)
                                    Gruppi(indGruppo).eyes += 1
                                    If Gruppi(indGruppo).similocchi.Contains(p1) Then Gruppi(indGruppo).similocchi.Remove(p1)
                                    If Gruppi(indGruppo).similocchi.Contains(p2) Then Gruppi(indGruppo).similocchi.Remove(p2)
                                    If Gruppi(indGruppo).similocchi.Contains(p3) Then Gruppi(indGruppo).similocchi.Remove(p3)
                                    If Gruppi(indGruppo).occhispeciali.Contains(p1) Then Gruppi(indGruppo).occhispeciali.Remove(p1)
                                    If Gruppi(indGruppo).occhispeciali.Contains(p2) Then Gruppi(indGruppo).occhispeciali.Remove(p2)
                                    If Gruppi(indGruppo).occhispeciali.Contains(p3) Then Gruppi(indGruppo).occhispeciali.Remove(p3)
                                End If
                            ElseIf Gruppi(indGruppo).territory > 2 Then
                                Gruppi(indGruppo).eyes = 2
                            End If
                        Case Is > 2
                            If Gruppi(indGruppo).territory > 3 Then Gruppi(indGruppo).eyes = 2
                    End Select

                    ' Three eye-like points where two of the three pairwise distances are 1, a
                    ' line or an L, become one eye and leave similocchi, and the search restarts
                    ' because the list changed. Removing from the highest index down keeps q2 and
                    ' q1 pointing at the intended points.
                    If Gruppi(indGruppo).similocchi.Count > 2 Then
                        Do
                            trovato = False
                            For q1 = 0 To Gruppi(indGruppo).similocchi.Count - 3
                                pc = CType(Gruppi(indGruppo).similocchi(q1), Drawing.Point)
                                x1 = pc.X
                                y1 = pc.Y
                                For q2 = q1 + 1 To Gruppi(indGruppo).similocchi.Count - 2
                                    pc = CType(Gruppi(indGruppo).similocchi(q2), Drawing.Point)
                                    x2 = pc.X
                                    y2 = pc.Y
                                    For q3 = q2 + 1 To Gruppi(indGruppo).similocchi.Count - 1
                                        pc = CType(Gruppi(indGruppo).similocchi(q3), Drawing.Point)
                                        x3 = pc.X
                                        y3 = pc.Y
                                        dist12 = Math.Abs(x1 - x2) + Math.Abs(y1 - y2)
                                        dist13 = Math.Abs(x1 - x3) + Math.Abs(y1 - y3)
                                        dist23 = Math.Abs(x2 - x3) + Math.Abs(y2 - y3)
                                        If (dist12 = 1 And dist13 = 1 Or dist12 = 1 And dist23 = 1 Or dist13 = 1 And dist23 = 1) AndAlso Not Gruppi(indGruppo).occhi.Contains(Gruppi(indGruppo).similocchi(q1)) Then
                                            Gruppi(indGruppo).occhi.Add(Gruppi(indGruppo).similocchi(q1))
                                            Gruppi(indGruppo).occhi.Add(Gruppi(indGruppo).similocchi(q2))
                                            Gruppi(indGruppo).occhi.Add(Gruppi(indGruppo).similocchi(q3))
                                            Gruppi(indGruppo).similocchi.Remove(Gruppi(indGruppo).similocchi(q3))
                                            Gruppi(indGruppo).similocchi.Remove(Gruppi(indGruppo).similocchi(q2))
                                            Gruppi(indGruppo).similocchi.Remove(Gruppi(indGruppo).similocchi(q1))
                                            Gruppi(indGruppo).eyes += 1
                                            trovato = True
                                        End If
                                        If trovato Then Exit For
                                    Next
                                    If trovato Then Exit For
                                Next
                                If trovato Then Exit For
                            Next
                            Application.DoEvents()
                        Loop While trovato
                    End If
                    Application.DoEvents()
                Loop While occhiPrima <> Gruppi(indGruppo).eyes
            End If
        Next

        ' In index order, a string takes the status of a linkforti partner when that is lower;
        ' partners handled earlier in this loop already carry their adjusted value.
        For indStringa = 1 To 100
            If stringhe(indStringa).size > 0 Then
                For q3 = 1 To lf
                    If linkforti(q3, 1) = indStringa Then
                        statoLink = stringhe(linkforti(q3, 2)).status
                        If statoLink < stringhe(indStringa).status Then stringhe(indStringa).status = statoLink
                    End If
                    If linkforti(q3, 2) = indStringa Then
                        statoLink = stringhe(linkforti(q3, 1)).status
                        If statoLink < stringhe(indStringa).status Then stringhe(indStringa).status = statoLink
                    End If
                Next
                ' Status 100 is given for two or more group eyes; for one eye with territory above
                ' 3, or exactly 3 when occhi and occhispeciali hold three points together; for no
                ' eyes with territory of 6 or more; and, while checkspecial is set, when Killing
                ' returns True.
                If Gruppi(stringhe(indStringa).group).eyes >= 2 Then stringhe(indStringa).status = 100
                If Gruppi(stringhe(indStringa).group).eyes = 1 Then
                    Select Case stringhe(indStringa).groupTerritory
                        Case 3
                            If Gruppi(stringhe(indStringa).group).occhi.Count + Gruppi(stringhe(indStringa).group).occhispeciali.Count = 3 Then stringhe(indStringa).status = 100
                        Case Is > 3
                            stringhe(indStringa).status = 100
                    End Select
                End If
                If Gruppi(stringhe(indStringa).group).eyes = 0 And stringhe(indStringa).groupTerritory >= 6 Then stringhe(indStringa).status = 100
                If checkspecial AndAlso Killing(indStringa) Then stringhe(indStringa).status = 100
            End If
        Next

        Array.Copy(backup_intensity, intensity, 361)
    End Sub

    Private Function CalcolaGruppi() As Integer
        Dim gruppi_index, indice_repeti, indice_fine, pietra_gruppo, i, j As Integer
        Dim l() As Integer
        ReDim l(0 To 100)
        Dim vuoti(0 To 900, 0 To 2) As Integer
        Dim mancano As Integer
        Dim trovato, ripeti As Boolean
        For I = 0 To N1
            For J = 0 To N1
                IDGR(I, J) = 0
            Next
        Next

        For I = 1 To 70
            Gruppi(I).size = 0
        Next

        gruppi_index = 0
        lf = 0
        For I = 1 To 99
            If stringhe(I).size > 0 AndAlso (ContaElementi(I, "LS") > 1 OrElse (ContaElementi(I, "LS") = 1 AndAlso stringhe(I).size = 1)) Then
                For II = I + 1 To 100
                    If stringhe(II).size > 0 AndAlso stringhe(I).colore = stringhe(II).colore AndAlso ContaElementi(II, "LS") > 1 Then
                        ripeti = False
                        For KK = 1 To stringhe(I).size
                            Dim x As Integer = stringhe(I).p(KK).X
                            Dim y As Integer = stringhe(I).p(KK).Y
                            pietra_gruppo = HalfConnection(x, y, II)
                            trovato = FullConnection(x, y, II, True)
                            ' Half connections are summed per string in l; since l(I) has just
                            ' grown by pietra_gruppo, any half connection passes the test below
                            ' and links the pair.
                            If pietra_gruppo > 0 AndAlso Not trovato Then
                                l(I) = l(I) + pietra_gruppo
                                l(II) = l(II) + pietra_gruppo
                            End If

                            If trovato OrElse (pietra_gruppo > 0 AndAlso l(I) >= 1) Then
                                If vuoti(gruppi_index, 1) <> I OrElse vuoti(gruppi_index, 2) <> II Then gruppi_index = gruppi_index + 1 : vuoti(gruppi_index, 1) = I : vuoti(gruppi_index, 2) = II : ripeti = True
                                If trovato And (linkforti(lf, 1) <> I OrElse Not (linkforti(lf, 2) = II)) Then lf += 1 : linkforti(lf, 1) = I : linkforti(lf, 2) = II
                            End If
                        Next
                        If Not ripeti Then
                            For IX = 0 To N1
                                For JY = 0 To N1
                                    ' With no link through I's stones, an empty point fully
                                    ' connected to both strings links them; the scan stops at the
                                    ' first one.
                                    If FullConnection(IX, JY, I, False) AndAlso FullConnection(IX, JY, II, False) Then
                                        If vuoti(gruppi_index, 1) <> I OrElse vuoti(gruppi_index, 2) <> II Then gruppi_index = gruppi_index + 1 : vuoti(gruppi_index, 1) = I : vuoti(gruppi_index, 2) = II : ripeti = True
                                    End If
                                    If ripeti Then Exit For
                                Next
                                If ripeti Then Exit For
                            Next
                        End If
                    End If
                Next
            End If
        Next

        indice_repeti = 0
        indice_fine = 0

        ' Each unconsumed pair starts a group, which then absorbs every pair touching one of its
        ' members until a sweep adds nothing; consumed pairs are zeroed. Example: pairs (1, 2),
        ' (2, 5) and (7, 8) give group 1 with strings 1, 2 and 5 and group 2 with 7 and 8.
        Do

            indice_repeti = indice_repeti + 1
            If vuoti(indice_repeti, 1) <> 0 Then
                Dim L1 As Integer = vuoti(indice_repeti, 1)
                Dim L2 As Integer = vuoti(indice_repeti, 2)
                indice_fine = indice_fine + 1
                ' Room for 50 member strings in slots 1 to 50.
                ReDim Gruppi(indice_fine).element(50)
                Gruppi(indice_fine).size = 2
                Gruppi(indice_fine).pietre = Nothing
                Gruppi(indice_fine).colore = stringhe(L1).colore
                Gruppi(indice_fine).element(1) = stringhe(L1)
                Gruppi(indice_fine).element(2) = stringhe(L2)
                Gruppi(indice_fine).id = indice_fine
                Gruppi(indice_fine).occhi = New ArrayList
                Gruppi(indice_fine).similocchi = New ArrayList
                Gruppi(indice_fine).occhispeciali = New ArrayList
                Gruppi(indice_fine).liberta = New ArrayList

                stringhe(L1).group = indice_fine
                stringhe(L2).group = indice_fine

                vuoti(indice_repeti, 1) = 0
                vuoti(indice_repeti, 2) = 0
                Do
                    mancano = 0
                    For KK = 1 To gruppi_index
                        For TT = 1 To Gruppi(indice_fine).size
                            If vuoti(KK, 1) = Gruppi(indice_fine).element(TT).id Then
                                Dim g As Integer = 0
                                For TTT = 1 To Gruppi(indice_fine).size
                                    If vuoti(KK, 2) = Gruppi(indice_fine).element(TTT).id Then g = -1
                                Next
                                If g = 0 Then Gruppi(indice_fine).element(Gruppi(indice_fine).size + 1) = stringhe(vuoti(KK, 2)) : Gruppi(indice_fine).size += 1 : stringhe(vuoti(KK, 2)).group = indice_fine : mancano += 1
                                vuoti(KK, 1) = 0
                                vuoti(KK, 2) = 0
                            End If

                            If vuoti(KK, 2) = Gruppi(indice_fine).element(TT).id Then
                                Dim g As Integer = 0
                                For TTT = 1 To Gruppi(indice_fine).size
                                    If vuoti(KK, 1) = Gruppi(indice_fine).element(TTT).id Then g = -1
                                Next
                                If g = 0 Then Gruppi(indice_fine).element(Gruppi(indice_fine).size + 1) = stringhe(vuoti(KK, 1)) : Gruppi(indice_fine).size += 1 : stringhe(vuoti(KK, 1)).group = indice_fine : mancano += 1

                                vuoti(KK, 1) = 0
                                vuoti(KK, 2) = 0
                            End If
                        Next
                    Next
                    If mancano = 0 Then Exit Do
                    Application.DoEvents()
                Loop

            End If
            If indice_repeti >= gruppi_index Then Exit Do
            Application.DoEvents()
        Loop


        ' Strings in no pair each become a group of one, with room for 20 members.
        For I = 1 To 100
            If stringhe(I).size > 0 Then
                Dim B As Integer = 0
                For J = 1 To indice_fine
                    For K = 1 To Gruppi(J).size
                        If Gruppi(J).element(K).id = I Then B = J
                    Next
                Next
                If B = 0 Then
                    indice_fine += 1
                    ReDim Gruppi(indice_fine).element(20)
                    Gruppi(indice_fine).colore = stringhe(I).colore
                    Gruppi(indice_fine).element(1) = stringhe(I)
                    Gruppi(indice_fine).id = indice_fine
                    Gruppi(indice_fine).size = 1
                    Gruppi(indice_fine).pietre = Nothing
                    Gruppi(indice_fine).occhi = New ArrayList
                    Gruppi(indice_fine).similocchi = New ArrayList
                    Gruppi(indice_fine).occhispeciali = New ArrayList
                    Gruppi(indice_fine).liberta = New ArrayList

                    stringhe(I).group = indice_fine
                End If
            End If
        Next
        For i = 1 To indice_fine
            For j = 1 To Gruppi(i).size
                For k = 1 To Gruppi(i).element(j).size
                    Dim a = Gruppi(i).element(j).p(k).X
                    Dim b = Gruppi(i).element(j).p(k).Y
                    IDGR(a, b) = i
                Next
            Next
        Next

        CalcolaGruppi = indice_fine
    End Function

    Private Function CalcolaStringhe() As Integer
        Dim I, J, K, indice_point, vecchiacolore, nuovocolore, indice_repeti As Integer

        For I = 0 To N1
            For J = 0 To N1
                ID(I, J) = 0
            Next J
        Next I


        For I = 1 To 100
            stringhe(I).size = 0
        Next

        K = 0

        For I = 0 To N1
            For J = 0 To N1
                If finale(I, J) <> 0 Then

                    ' Only the two neighbours scanned earlier are checked; the other two see this
                    ' stone when their turn comes.
                    If I > 0 Then
                        If ID(I - 1, J) <> 0 Then
                            If stringhe(ID(I - 1, J)).colore = finale(I, J) Then
                                vecchiacolore = ID(I - 1, J)
                                ID(I, J) = vecchiacolore
                                stringhe(vecchiacolore).size = stringhe(vecchiacolore).size + 1
                                indice_point = stringhe(vecchiacolore).size
                                stringhe(vecchiacolore).p(indice_point) = New Drawing.Point(I, J)
                            End If
                        End If
                    End If

                    If J > 0 Then
                        If ID(I, J - 1) <> 0 Then
                            If stringhe(ID(I, J - 1)).colore = finale(I, J) Then
                                ' Nothing is 0 for an Integer, so this tests that the stone has
                                ' not yet joined a string.
                                If ID(I, J) = Nothing Then
                                    vecchiacolore = ID(I, J - 1)
                                    ID(I, J) = vecchiacolore
                                    stringhe(vecchiacolore).size = stringhe(vecchiacolore).size + 1
                                    indice_point = stringhe(vecchiacolore).size
                                    stringhe(vecchiacolore).p(indice_point) = New Drawing.Point(I, J)
                                Else
                                    vecchiacolore = ID(I, J - 1)
                                    nuovocolore = ID(I, J)
                                    ' When both neighbours belong to different strings, the (I, J
                                    ' - 1) string's stones move into the current one and its size
                                    ' becomes 0. Its index is free for a later new string.
                                    If vecchiacolore <> nuovocolore Then
                                        For indice_repeti = 1 To stringhe(vecchiacolore).size
                                            ID(stringhe(vecchiacolore).p(indice_repeti).X, stringhe(vecchiacolore).p(indice_repeti).Y) = nuovocolore
                                            stringhe(nuovocolore).size = stringhe(nuovocolore).size + 1
                                            indice_point = stringhe(nuovocolore).size
                                            stringhe(nuovocolore).p(indice_point) = stringhe(vecchiacolore).p(indice_repeti)
                                        Next indice_repeti

                                        stringhe(vecchiacolore).size = 0

                                    End If
                                End If
                            End If
                        End If
                    End If

                    If ID(I, J) = Nothing Then
                        ' The first free index: strings emptied by a merge are used again.
                        K = 1
                        Do While stringhe(K).size > 0
                            K += 1
                        Loop
                        stringhe(K).id = K
                        stringhe(K).colore = finale(I, J)
                        stringhe(K).size = 1
                        ReDim stringhe(K).p(150)
                        stringhe(K).p(1) = New Drawing.Point(I, J)
                        stringhe(K).adiacenze = New ArrayList
                        stringhe(K).adiacenti = New ArrayList
                        stringhe(K).occhi = New ArrayList
                        stringhe(K).similocchi = New ArrayList
                        stringhe(K).occhispeciali = New ArrayList
                        stringhe(K).liberta = New ArrayList
                        ID(I, J) = K
                    End If
                End If
            Next J
        Next I

        ' adiacenze gets the empty points among the eight neighbours of each stone and adiacenti
        ' every on-board point among them whatever it holds, both without duplicates. The eye
        ' tests in ContaElementi scan adiacenze.
        K = 0
        For I = 1 To 100
            If stringhe(I).size > 0 Then
                K += 1
                Dim s As Integer = stringhe(I).size
                For Q = 1 To s
                    Dim a As Integer = stringhe(I).p(Q).X
                    Dim b As Integer = stringhe(I).p(Q).Y

                    If Interno(a - 1, b - 1) AndAlso finale(a - 1, b - 1) = 0 AndAlso Not stringhe(I).adiacenze.Contains(New Drawing.Point(a - 1, b - 1)) Then stringhe(I).adiacenze.Add(New Drawing.Point(a - 1, b - 1))
                    If Interno(a, b - 1) AndAlso finale(a, b - 1) = 0 AndAlso Not stringhe(I).adiacenze.Contains(New Drawing.Point(a, b - 1)) Then stringhe(I).adiacenze.Add(New Drawing.Point(a, b - 1))
                    If Interno(a + 1, b - 1) AndAlso finale(a + 1, b - 1) = 0 AndAlso Not stringhe(I).adiacenze.Contains(New Drawing.Point(a + 1, b - 1)) Then stringhe(I).adiacenze.Add(New Drawing.Point(a + 1, b - 1))
                    If Interno(a - 1, b) AndAlso finale(a - 1, b) = 0 AndAlso Not stringhe(I).adiacenze.Contains(New Drawing.Point(a - 1, b)) Then stringhe(I).adiacenze.Add(New Drawing.Point(a - 1, b))
                    If Interno(a + 1, b) AndAlso finale(a + 1, b) = 0 AndAlso Not stringhe(I).adiacenze.Contains(New Drawing.Point(a + 1, b)) Then stringhe(I).adiacenze.Add(New Drawing.Point(a + 1, b))
                    If Interno(a - 1, b + 1) AndAlso finale(a - 1, b + 1) = 0 AndAlso Not stringhe(I).adiacenze.Contains(New Drawing.Point(a - 1, b + 1)) Then stringhe(I).adiacenze.Add(New Drawing.Point(a - 1, b + 1))
                    If Interno(a, b + 1) AndAlso finale(a, b + 1) = 0 AndAlso Not stringhe(I).adiacenze.Contains(New Drawing.Point(a, b + 1)) Then stringhe(I).adiacenze.Add(New Drawing.Point(a, b + 1))
                    If Interno(a + 1, b + 1) AndAlso finale(a + 1, b + 1) = 0 AndAlso Not stringhe(I).adiacenze.Contains(New Drawing.Point(a + 1, b + 1)) Then stringhe(I).adiacenze.Add(New Drawing.Point(a + 1, b + 1))

                    If Interno(a - 1, b - 1) AndAlso Not stringhe(I).adiacenti.Contains(New Drawing.Point(a - 1, b - 1)) Then stringhe(I).adiacenti.Add(New Drawing.Point(a - 1, b - 1))
                    If Interno(a, b - 1) AndAlso Not stringhe(I).adiacenti.Contains(New Drawing.Point(a, b - 1)) Then stringhe(I).adiacenti.Add(New Drawing.Point(a, b - 1))
                    If Interno(a + 1, b - 1) AndAlso Not stringhe(I).adiacenti.Contains(New Drawing.Point(a + 1, b - 1)) Then stringhe(I).adiacenti.Add(New Drawing.Point(a + 1, b - 1))
                    If Interno(a - 1, b) AndAlso Not stringhe(I).adiacenti.Contains(New Drawing.Point(a - 1, b)) Then stringhe(I).adiacenti.Add(New Drawing.Point(a - 1, b))
                    If Interno(a + 1, b) AndAlso Not stringhe(I).adiacenti.Contains(New Drawing.Point(a + 1, b)) Then stringhe(I).adiacenti.Add(New Drawing.Point(a + 1, b))
                    If Interno(a - 1, b + 1) AndAlso Not stringhe(I).adiacenti.Contains(New Drawing.Point(a - 1, b + 1)) Then stringhe(I).adiacenti.Add(New Drawing.Point(a - 1, b + 1))
                    If Interno(a, b + 1) AndAlso Not stringhe(I).adiacenti.Contains(New Drawing.Point(a, b + 1)) Then stringhe(I).adiacenti.Add(New Drawing.Point(a, b + 1))
                    If Interno(a + 1, b + 1) AndAlso Not stringhe(I).adiacenti.Contains(New Drawing.Point(a + 1, b + 1)) Then stringhe(I).adiacenti.Add(New Drawing.Point(a + 1, b + 1))
                Next
            End If
        Next
        CalcolaStringhe = K

    End Function

    ''' <summary>
    ''' Estimates the territory of group gru alone: other stones of its colour are lifted, the same
    ''' 8 dilations and 21 erosions as Bouzy run from fresh ±64 seeds, and empty points whose
    ''' influence sign matches the group's colour are counted. Unlike Bouzy, a point touching any
    ''' empty neutral point is not counted. finale and intensity are restored before counting, so
    ''' callers see neither change.
    ''' </summary>
    Private Function CalcolaTerritorio(ByVal gru As Integer) As Integer
        Dim I, J As Integer
        Dim temprecintavirtuale(0 To 18, 0 To 18) As Boolean
        Dim goban(0 To 18, 0 To 18) As Integer
        Dim backup(0 To 18, 0 To 18) As Integer
        Dim checklist As New ArrayList
        Dim cx, cy As Integer

        CalcolaTerritorio = 0

        For I = 0 To N1
            For J = 0 To N1
                temprecintavirtuale(I, J) = False
            Next
        Next

        Array.Copy(finale, goban, 361)
        Array.Copy(intensity, backup, 361)

        For I = 0 To N1
            For J = 0 To N1
                ' Opponent stones stay, so they still hold back the group's influence.
                If finale(I, J) <> 0 AndAlso stringhe(ID(I, J)).group <> gru AndAlso Gruppi(stringhe(ID(I, J)).group).colore = Gruppi(gru).colore Then finale(I, J) = 0
            Next
        Next

        cx = 8
        cy = 21

        For I = 0 To N1
            For J = 0 To N1
                intensity(I, J) = 0
                If finale(I, J) = 1 Then intensity(I, J) = 64
                If finale(I, J) = -1 Then intensity(I, J) = -64
            Next J
        Next I

        For istanzaI = 1 To cx
            Dilata()
        Next istanzaI

        For istanzaJ = 1 To cy
            Cancella()
        Next istanzaJ

        Array.Copy(goban, finale, 361)

        For I = 0 To N1
            For J = 0 To N1
                ' Math.Sign gives -1, 0 or 1, the same values as the colour codes, so it compares
                ' directly with the group colour.
                If Math.Sign(intensity(I, J)) = Gruppi(gru).colore And finale(I, J) = 0 Then
                    If Interno(I + 1, J) Then If finale(I + 1, J) = 0 AndAlso intensity(I + 1, J) = 0 AndAlso Not checklist.Contains(New Drawing.Point(I, J)) Then checklist.Add(New Drawing.Point(I, J))
                    If Interno(I - 1, J) Then If finale(I - 1, J) = 0 AndAlso intensity(I - 1, J) = 0 AndAlso Not checklist.Contains(New Drawing.Point(I, J)) Then checklist.Add(New Drawing.Point(I, J))
                    If Interno(I, J + 1) Then If finale(I, J + 1) = 0 AndAlso intensity(I, J + 1) = 0 AndAlso Not checklist.Contains(New Drawing.Point(I, J)) Then checklist.Add(New Drawing.Point(I, J))
                    If Interno(I, J - 1) Then If finale(I, J - 1) = 0 AndAlso intensity(I, J - 1) = 0 AndAlso Not checklist.Contains(New Drawing.Point(I, J)) Then checklist.Add(New Drawing.Point(I, J))

                    temprecintavirtuale(I, J) = True
                End If
            Next J
        Next I

        Array.Copy(backup, intensity, 361)

        For I = 0 To N1
            For J = 0 To N1
                If temprecintavirtuale(I, J) Then
                    If Not checklist.Contains(New Drawing.Point(I, J)) Then
                        CalcolaTerritorio += 1
                    End If
                End If
            Next J
        Next I

    End Function

    ''' <summary>
    ''' Finds pairs of opposite-coloured groups, each with more than two stones and the same liberty
    ''' count between 2 and 4, whose liberties other than eye points form the same non-empty set.
    ''' Strings of both groups get status 100 and every stone goes into seki; the return is the
    ''' number of stones stored. It reads pietre, liberta and occhi that CalcolaStati fills, so it
    ''' must run after it.
    ''' </summary>
    Private Function CercaSeki() As Integer
        Dim BK As New Drawing.Pen(Color.Black)
        Dim indicebianco, indicenero, altro As Integer
        Dim punto As Drawing.Point
        Dim stay As Boolean
        Dim id_current, JJ, I, J, TI, TJ As Integer
        Dim br1, br2 As SolidBrush
        For I = 1 To 100
            seki(I) = New Point(99, 99)
        Next

        CercaSeki = 0

        For indicebianco = 1 To 69
            If Gruppi(indicebianco).size > 0 AndAlso Gruppi(indicebianco).pietre > 2 AndAlso Gruppi(indicebianco).liberta.Count >= 2 AndAlso Gruppi(indicebianco).liberta.Count <= 4 Then
                altro = Gruppi(indicebianco).element(1).colore
                For indicenero = indicebianco + 1 To 70
                    If Gruppi(indicenero).size > 0 AndAlso Gruppi(indicenero).pietre > 2 AndAlso Gruppi(indicenero).element(1).colore <> altro AndAlso Gruppi(indicenero).liberta.Count = Gruppi(indicebianco).liberta.Count Then
                        ' Eye points are removed from the group liberty lists themselves, so the
                        ' change persists for later pairs in this call and for later readers.
                        For Each punto In Gruppi(indicebianco).occhi
                            If Gruppi(indicebianco).liberta.Contains(punto) Then Gruppi(indicebianco).liberta.Remove(punto)
                        Next
                        For Each punto In Gruppi(indicenero).occhi
                            If Gruppi(indicenero).liberta.Contains(punto) Then Gruppi(indicenero).liberta.Remove(punto)
                        Next
                        stay = True
                        ' Checking containment both ways makes the remaining lists equal as sets.
                        If Gruppi(indicebianco).liberta.Count > 0 AndAlso Gruppi(indicenero).liberta.Count = Gruppi(indicebianco).liberta.Count Then
                            For Each punto In Gruppi(indicebianco).liberta
                                If Not Gruppi(indicenero).liberta.Contains(punto) Then stay = False
                            Next
                            For Each punto In Gruppi(indicenero).liberta
                                If Not Gruppi(indicebianco).liberta.Contains(punto) Then stay = False
                            Next
                            If stay Then
                                For JJ = 1 To Gruppi(indicebianco).size
                                    id_current = Gruppi(indicebianco).element(JJ).id
                                    stringhe(id_current).status = 100
                                    For TT = 1 To stringhe(id_current).size
                                        TI = stringhe(id_current).p(TT).X
                                        TJ = stringhe(id_current).p(TT).Y
                                        If stringhe(id_current).colore = 1 Then br1 = Brushes.Black Else br1 = Brushes.White
                                        CercaSeki += 1
                                        If stringhe(id_current).colore = 1 Then
                                            ' Same encoding as KOPoint: black stones are stored
                                            ' positive and white stones negated, each point plus one.
                                            seki(CercaSeki) = New Drawing.Point(TI + 1, TJ + 1)
                                        Else
                                            seki(CercaSeki) = New Drawing.Point(-TI - 1, -TJ - 1)
                                        End If
                                    Next
                                Next
                                For JJ = 1 To Gruppi(indicenero).size
                                    id_current = Gruppi(indicenero).element(JJ).id
                                    stringhe(id_current).status = 100

                                    For TT = 1 To stringhe(id_current).size
                                        TI = stringhe(id_current).p(TT).X
                                        TJ = stringhe(id_current).p(TT).Y
                                        If stringhe(id_current).colore = 1 Then br1 = Brushes.Black Else br1 = Brushes.White
                                        CercaSeki += 1
                                        If stringhe(id_current).colore = 1 Then
                                            seki(CercaSeki) = New Drawing.Point(TI + 1, TJ + 1)
                                        Else
                                            seki(CercaSeki) = New Drawing.Point(-TI - 1, -TJ - 1)
                                        End If
                                    Next
                                Next
                            End If
                        End If
                    End If
                Next
            End If
        Next
        BK.Dispose()
    End Function

    Private Sub CercaSnapBack()
        Dim backuphoshuga(0 To 18, 0 To 18) As Integer
        For I = 1 To 99
            For J = I + 1 To 100
                If stringhe(I).size > 0 AndAlso stringhe(J).size > 0 AndAlso stringhe(I).colore = -stringhe(J).colore AndAlso ContaElementi(I, "LS") = 1 AndAlso ContaElementi(J, "LS") = 1 AndAlso stringhe(I).status > 100 AndAlso stringhe(J).status > 100 Then
                    Dim p1, p2 As Drawing.Point
                    Dim xhoshuga, yhoshuga As Integer
                    p1 = CType(stringhe(I).liberta(0), Drawing.Point)
                    p2 = CType(stringhe(J).liberta(0), Drawing.Point)
                    If p1 = p2 Then
                        p1 = CType(stringhe(I).liberta(0), Drawing.Point)
                        xhoshuga = p1.X
                        p1 = CType(stringhe(I).liberta(0), Drawing.Point)
                        yhoshuga = p1.Y
                        Array.Copy(finale, backuphoshuga, 361)
                        finale(xhoshuga, yhoshuga) = stringhe(I).colore
                        CheckCatture(xhoshuga, yhoshuga)
                        ' The new stone takes I's ID only so that ContaElementi counts it; ID is cleared
                        ' again after.
                        ID(xhoshuga, yhoshuga) = I
                        Dim [lib] As Integer = ContaElementi(I, "LS")
                        Array.Copy(backuphoshuga, finale, 361)
                        ID(xhoshuga, yhoshuga) = 0
                        If [lib] = 1 Then
                            stringhe(I).status = 520
                            stringhe(J).status = 100
                        Else
                            finale(xhoshuga, yhoshuga) = stringhe(J).colore
                            CheckCatture(xhoshuga, yhoshuga)
                            ID(xhoshuga, yhoshuga) = J
                            Dim lib1 As Integer = ContaElementi(J, "LS")
                            Array.Copy(backuphoshuga, finale, 361)
                            ID(xhoshuga, yhoshuga) = 0
                            If lib1 = 1 Then
                                stringhe(J).status = 517
                                stringhe(I).status = 100
                            End If
                        End If
                    End If

                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' After a stone is placed at (x, y), lifts each orthogonal opponent group left with no
    ''' liberties, reading LibGruppo's Gruppo marks before any other LibGruppo call resets them. ID
    ''' and stringhe are not updated; callers rebuild them. If (x, y) is empty, -finale(x, y) is 0
    ''' and LibGruppo returns -1 for an empty neighbour, so nothing is lifted.
    ''' </summary>
    Private Sub CheckCatture(ByVal x As Integer, ByVal y As Integer)
        Dim r, s As Integer
        For R1 = x - 1 To x + 1
            For S1 = y - 1 To y + 1
                If Math.Abs(R1 - x) + Math.Abs(S1 - y) = 1 Then
                    If R1 >= 0 AndAlso R1 <= N1 AndAlso S1 >= 0 AndAlso S1 <= N1 AndAlso finale(R1, S1) = -finale(x, y) AndAlso LibGruppo(R1, S1) = 0 Then
                        For r = 0 To N1
                            For s = 0 To N1
                                If Gruppo(r, s) = 1 Then finale(r, s) = 0
                            Next s
                        Next r
                    End If
                End If
            Next S1
        Next R1
    End Sub

    ''' <summary>
    ''' One dilation pass; every point reads the snapshot taken here.
    ''' </summary>
    Private Sub Dilata()
        Array.Copy(finale, buffer_goban, 361)
        Array.Copy(intensity, buffer_intensity, 361)
        For I = 0 To N1
            For J = 0 To N1
                Dilata_elemento(I, J)
            Next
        Next
    End Sub

    ''' <summary>
    ''' A point takes or keeps a colour when its coloured orthogonal neighbours in the snapshot all
    ''' share it and the point is empty or already of it; a neighbour of another colour leaves the
    ''' point untouched. It then gains one unit of intensity per neighbour of that colour. Example:
    ''' an empty point with two colour-1 neighbours and no colour -1 neighbour becomes colour 1 and
    ''' gains +2; a colour-1 stone with a colour -1 neighbour stays as it is.
    ''' </summary>
    Private Sub Dilata_elemento(ByVal i As Integer, ByVal j As Integer)
        Dim nuovocolore, e, x, y As Integer
        nuovocolore = buffer_goban(i, j)
        For e = 1 To 4
            x = Vicino(e, i, j).X
            y = Vicino(e, i, j).Y
            If Interno(x, y) AndAlso buffer_goban(x, y) <> 0 AndAlso buffer_goban(x, y) <> nuovocolore Then
                If nuovocolore <> 0 Then
                    Exit Sub
                Else
                    nuovocolore = buffer_goban(x, y)
                End If
            End If
        Next e

        If nuovocolore <> 0 Then
            finale(i, j) = nuovocolore
            For e = 1 To 4
                Dim x1 As Integer = Vicino(e, i, j).X
                Dim y1 As Integer = Vicino(e, i, j).Y
                If Interno(x1, y1) AndAlso buffer_goban(x1, y1) = nuovocolore Then intensity(i, j) = intensity(i, j) + Math.Sign(nuovocolore)
            Next e
        End If
    End Sub

    ''' <summary>
    ''' Tells whether point (x, y) is firmly joined to string st, judged as if a stone of st's
    ''' colour stood there. Shapes: a diagonal st stone with both shared points empty, or one of
    ''' them holding st's colour, being an atari point for the opponent, or passing PuntoInSeconda;
    ''' a two-point jump; knight's moves; and a gap of two points. Vuoto and Amico count off-board
    ''' points as empty and friendly. With checklink False only empty points can match.
    ''' </summary>
    Private Function FullConnection(ByVal x As Integer, ByVal y As Integer, ByVal st As Integer, ByVal checklink As Boolean) As Boolean
        Dim colore As Integer
        colore = stringhe(st).colore

        If finale(x, y) <> 0 AndAlso Not checklink Then Return False

        If Interno(x + 1, y + 1) AndAlso ID(x + 1, y + 1) = st Then
            ' AndAlso binds first, so both shared points empty is one alternative among the OrElse
            ' terms.
            If Vuoto(x + 1, y) AndAlso Vuoto(x, y + 1) OrElse finale(x + 1, y) = colore OrElse finale(x, y + 1) = colore OrElse InAtari(x + 1, y, -colore) OrElse InAtari(x, y + 1, -colore) OrElse PuntoInSeconda(x + 1, y) OrElse PuntoInSeconda(x, y + 1) Then
                Return True
            End If
        End If


        If Interno(x - 1, y + 1) AndAlso ID(x - 1, y + 1) = st Then
            If Vuoto(x - 1, y) AndAlso Vuoto(x, y + 1) OrElse finale(x - 1, y) = colore OrElse finale(x, y + 1) = colore OrElse InAtari(x - 1, y, -colore) OrElse InAtari(x, y + 1, -colore) OrElse PuntoInSeconda(x - 1, y) OrElse PuntoInSeconda(x, y + 1) Then
                Return True
            End If
        End If


        If Interno(x + 1, y - 1) AndAlso ID(x + 1, y - 1) = st Then
            If Vuoto(x + 1, y) AndAlso Vuoto(x, y - 1) OrElse finale(x + 1, y) = colore OrElse finale(x, y - 1) = colore OrElse InAtari(x + 1, y, -colore) OrElse InAtari(x, y - 1, -colore) OrElse PuntoInSeconda(x + 1, y) OrElse PuntoInSeconda(x, y - 1) Then
                Return True
            End If
        End If


        If Interno(x - 1, y - 1) AndAlso ID(x - 1, y - 1) = st Then
            If Vuoto(x - 1, y) AndAlso Vuoto(x, y - 1) OrElse finale(x - 1, y) = colore OrElse finale(x, y - 1) = colore OrElse InAtari(x - 1, y, -colore) OrElse InAtari(x, y - 1, -colore) OrElse PuntoInSeconda(x - 1, y) OrElse PuntoInSeconda(x, y - 1) Then
                Return True
            End If
        End If


        ' Jump to (x + 2, y): (x, y - 1) or (x, y + 1) friendly, (x + 1, y - 1), (x + 1, y) and (x
        ' + 1, y + 1) empty, and (x + 2, y - 1) or (x + 2, y + 1) friendly.
        If Interno(x + 2, y) AndAlso ID(x + 2, y) = st Then
            If Amico(x, y - 1, colore) OrElse Amico(x, y + 1, colore) Then
                If Vuoto(x + 1, y - 1) AndAlso Vuoto(x + 1, y) AndAlso Vuoto(x + 1, y + 1) Then
                    If Amico(x + 2, y - 1, colore) OrElse Amico(x + 2, y + 1, colore) Then
                        Return True
                    End If
                End If
            End If
        End If

        If Interno(x - 2, y) AndAlso ID(x - 2, y) = st Then
            If Amico(x, y - 1, colore) OrElse Amico(x, y + 1, colore) Then
                If Vuoto(x - 1, y - 1) AndAlso Vuoto(x - 1, y) AndAlso Vuoto(x - 1, y + 1) Then
                    If Amico(x - 2, y - 1, colore) OrElse Amico(x - 2, y + 1, colore) Then
                        Return True
                    End If
                End If
            End If
        End If

        If Interno(x, y + 2) AndAlso ID(x, y + 2) = st Then
            If Amico(x - 1, y, colore) OrElse Amico(x + 1, y, colore) Then
                If Vuoto(x - 1, y + 1) AndAlso Vuoto(x, y + 1) AndAlso Vuoto(x + 1, y + 1) Then
                    If Amico(x - 1, y + 2, colore) OrElse Amico(x + 1, y + 2, colore) Then
                        Return True
                    End If
                End If
            End If
        End If

        If Interno(x, y - 2) AndAlso ID(x, y - 2) = st Then
            If Amico(x - 1, y, colore) OrElse Amico(x + 1, y, colore) Then
                If Vuoto(x - 1, y - 1) AndAlso Vuoto(x, y - 1) AndAlso Vuoto(x + 1, y - 1) Then
                    If Amico(x - 1, y - 2, colore) OrElse Amico(x + 1, y - 2, colore) Then
                        Return True
                    End If
                End If
            End If
        End If

        ' Knight's move to (x - 1, y + 2): (x - 1, y) and (x, y + 2) friendly, (x - 1, y + 1) and
        ' (x, y + 1) empty.
        If Interno(x - 1, y + 2) AndAlso ID(x - 1, y + 2) = st AndAlso Amico(x - 1, y, colore) AndAlso Vuoto(x - 1, y + 1) AndAlso Vuoto(x, y + 1) AndAlso Amico(x, y + 2, colore) Then
            Return True
        End If

        If Interno(x + 1, y + 2) AndAlso ID(x + 1, y + 2) = st AndAlso Amico(x + 1, y, colore) AndAlso Vuoto(x, y + 1) AndAlso Vuoto(x + 1, y + 1) AndAlso Amico(x, y + 2, colore) Then
            Return True
        End If

        If Interno(x - 1, y - 2) AndAlso ID(x - 1, y - 2) = st AndAlso Amico(x - 1, y, colore) AndAlso Vuoto(x - 1, y - 1) AndAlso Vuoto(x, y - 1) AndAlso Amico(x, y - 2, colore) Then
            Return True
        End If

        If Interno(x + 1, y - 2) AndAlso ID(x + 1, y - 2) = st AndAlso Amico(x + 1, y, colore) AndAlso Vuoto(x, y - 1) AndAlso Vuoto(x + 1, y - 1) AndAlso Amico(x, y - 2, colore) Then
            Return True
        End If

        If Interno(x + 2, y - 1) AndAlso ID(x + 2, y - 1) = st AndAlso Amico(x, y - 1, colore) AndAlso Vuoto(x + 1, y - 1) AndAlso Vuoto(x + 1, y) AndAlso Amico(x + 2, y, colore) Then
            Return True
        End If


        If Interno(x + 2, y + 1) AndAlso ID(x + 2, y + 1) = st AndAlso Amico(x, y + 1, colore) AndAlso Vuoto(x + 1, y) AndAlso Vuoto(x + 1, y + 1) AndAlso Amico(x + 2, y, colore) Then
            Return True
        End If


        If Interno(x - 2, y - 1) AndAlso ID(x - 2, y - 1) = st AndAlso Amico(x, y - 1, colore) AndAlso Vuoto(x - 1, y - 1) AndAlso Vuoto(x - 1, y) AndAlso Amico(x - 2, y, colore) Then
            Return True
        End If

        If Interno(x - 2, y + 1) AndAlso ID(x - 2, y + 1) = st AndAlso Amico(x, y + 1, colore) AndAlso Vuoto(x - 1, y) AndAlso Vuoto(x - 1, y + 1) AndAlso Amico(x - 2, y, colore) Then
            Return True
        End If

        ' Gap of two empty points up to (x, y + 3): the points beside the gap must be friendly,
        ' and at each end an atari point for the opponent inside the gap may stand in for a
        ' friendly flank.
        If Interno(x, y + 3) AndAlso ID(x, y + 3) = st AndAlso (Amico(x - 1, y, colore) OrElse InAtari(x, y + 1, -colore)) AndAlso (Amico(x + 1, y, colore) OrElse InAtari(x, y + 1, -colore)) AndAlso Amico(x - 1, y + 1, colore) AndAlso Vuoto(x, y + 1) AndAlso Amico(x + 1, y + 1, colore) AndAlso Amico(x - 1, y + 2, colore) AndAlso Vuoto(x, y + 2) AndAlso Amico(x + 1, y + 2, colore) AndAlso (Amico(x - 1, y + 3, colore) OrElse InAtari(x, y + 2, -colore)) AndAlso (Amico(x + 1, y + 3, colore) OrElse InAtari(x, y + 2, -colore)) Then
            Return True
        End If

        If Interno(x, y - 3) AndAlso ID(x, y - 3) = st AndAlso (Amico(x - 1, y, colore) OrElse InAtari(x, y - 1, -colore)) AndAlso (Amico(x + 1, y, colore) OrElse InAtari(x, y - 1, -colore)) AndAlso Amico(x - 1, y - 1, colore) AndAlso Vuoto(x, y - 1) AndAlso Amico(x + 1, y - 1, colore) AndAlso Amico(x - 1, y - 2, colore) AndAlso Vuoto(x, y - 2) AndAlso Amico(x + 1, y - 2, colore) AndAlso (Amico(x - 1, y - 3, colore) OrElse InAtari(x, y - 2, -colore)) AndAlso (Amico(x + 1, y - 3, colore) OrElse InAtari(x, y - 2, -colore)) Then
            Return True
        End If

        If Interno(x - 3, y) AndAlso ID(x - 3, y) = st AndAlso (Amico(x, y - 1, colore) OrElse InAtari(x - 1, y, -colore)) AndAlso (Amico(x, y + 1, colore) OrElse InAtari(x - 1, y, -colore)) AndAlso Amico(x - 1, y - 1, colore) AndAlso Vuoto(x - 1, y) AndAlso Amico(x - 1, y + 1, colore) AndAlso Amico(x - 2, y + 1, colore) AndAlso Vuoto(x - 2, y) AndAlso Amico(x - 2, y - 1, colore) AndAlso (Amico(x - 3, y - 1, colore) OrElse InAtari(x - 2, y, -colore)) AndAlso (Amico(x - 3, y + 1, colore) OrElse InAtari(x - 2, y, -colore)) Then
            Return True
        End If


        If Interno(x + 3, y) AndAlso ID(x + 3, y) = st AndAlso (Amico(x, y - 1, colore) OrElse InAtari(x + 1, y, -colore)) AndAlso (Amico(x, y + 1, colore) OrElse InAtari(x + 1, y, -colore)) AndAlso Amico(x + 1, y - 1, colore) AndAlso Vuoto(x + 1, y) AndAlso Amico(x + 1, y + 1, colore) AndAlso Amico(x + 2, y + 1, colore) AndAlso Vuoto(x + 2, y) AndAlso Amico(x + 2, y - 1, colore) AndAlso (Amico(x + 3, y - 1, colore) OrElse InAtari(x + 2, y, -colore)) AndAlso (Amico(x + 3, y + 1, colore) OrElse InAtari(x + 2, y, -colore)) Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Counts, for string st, the elements named by elemento: LS liberties, E1 to E3 eyes of each
    ''' kind, SE special eyes, EL eye-like points.
    ''' </summary>
    Private Function ContaElementi(ByVal st As Integer, ByVal elemento As String) As Integer
        Dim i, j As Integer

        Select Case elemento

            ' An empty point counts once when any orthogonal neighbour has ID st, and is appended
            ' to liberta if missing, so liberta(0) is the first liberty in scan order, i outer and
            ' j inner. The list is not cleared here, so callers wanting only current liberties
            ' clear it first.
            Case "LS"
                ContaElementi = 0
                For i = 0 To N1
                    For j = 0 To N1
                        If finale(i, j) = 0 Then
                            If i > 0 AndAlso ID(i - 1, j) = st Then
                                ContaElementi = ContaElementi + 1
                                If Not stringhe(st).liberta.Contains(New Point(i, j)) Then stringhe(st).liberta.Add(New Point(i, j))
                            Else
                                If i < N1 AndAlso ID(i + 1, j) = st Then
                                    ContaElementi = ContaElementi + 1
                                    If Not stringhe(st).liberta.Contains(New Point(i, j)) Then stringhe(st).liberta.Add(New Point(i, j))
                                Else
                                    If j > 0 AndAlso ID(i, j - 1) = st Then
                                        ContaElementi = ContaElementi + 1
                                        If Not stringhe(st).liberta.Contains(New Point(i, j)) Then stringhe(st).liberta.Add(New Point(i, j))
                                    Else
                                        If j < N1 AndAlso ID(i, j + 1) = st Then
                                            ContaElementi = ContaElementi + 1
                                            If Not stringhe(st).liberta.Contains(New Point(i, j)) Then stringhe(st).liberta.Add(New Point(i, j))
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    Next j
                Next i

                Return ContaElementi

            ' Each eye kind counts matching points of adiacenze and adds them to occhi; the count
            ' covers matches in this call, points already listed included.
            Case "E1"
                ContaElementi = 0
                For Each punto As Drawing.Point In stringhe(st).adiacenze
                    If Occhio1(punto, st) Then
                        ContaElementi = ContaElementi + 1
                        If Not stringhe(st).occhi.Contains(punto) Then stringhe(st).occhi.Add(punto)
                    End If
                Next punto

                Return ContaElementi

            Case "E2"

                ContaElementi = 0
                For Each punto As Drawing.Point In stringhe(st).adiacenze
                    If Occhio2(punto, st) Then
                        ContaElementi = ContaElementi + 1
                        If Not stringhe(st).occhi.Contains(punto) Then stringhe(st).occhi.Add(punto)
                    End If
                Next punto

                Return ContaElementi

            Case "E3"

                ContaElementi = 0
                For Each punto As Drawing.Point In stringhe(st).adiacenze
                    If Occhio3(punto, st) Then
                        ContaElementi = ContaElementi + 1
                        If Not stringhe(st).occhi.Contains(punto) Then stringhe(st).occhi.Add(punto)
                    End If
                Next punto

                Return ContaElementi

            ' Points already in occhi are skipped, so this follows the eye calls to avoid counting
            ' a point twice.
            Case "SE"
                ContaElementi = 0
                For Each punto As Drawing.Point In stringhe(st).adiacenze
                    If Occhiospeciale(punto, st) AndAlso Not stringhe(st).occhi.Contains(punto) Then
                        ContaElementi = ContaElementi + 1
                        If Not stringhe(st).occhispeciali.Contains(punto) Then stringhe(st).occhispeciali.Add(punto)
                    End If
                Next punto
                Return ContaElementi
            Case "EL"

                ContaElementi = 0
                For Each punto As Drawing.Point In stringhe(st).adiacenze
                    If SimilOcchio(punto, st) Then
                        ContaElementi = ContaElementi + 1
                        If Not stringhe(st).similocchi.Contains(punto) Then stringhe(st).similocchi.Add(punto)
                    End If
                Next punto

                Return ContaElementi
            ' An unknown code returns 0.
            Case Else
                ContaElementi = 0

        End Select


    End Function

    ''' <summary>
    ''' Counts weaker links from point (x, y) to string st, one per matching shape: a diagonal st
    ''' stone with at least one shared point empty, a two-point jump with the middle empty, and
    ''' knight's moves with one of several empty-and-friendly combinations. Example: st stones at (x
    ''' + 1, y + 1) and (x + 1, y + 2) with (x, y + 1) empty score 2, the diagonal plus the knight's
    ''' move, whose test accepts the own stone at (x + 1, y + 1) as friendly.
    ''' </summary>
    Private Function HalfConnection(ByVal x As Integer, ByVal y As Integer, ByVal st As Integer) As Integer
        Dim colore As Integer
        Dim HCcalc As Integer
        colore = stringhe(st).colore
        HCcalc = 0

        If Interno(x + 1, y + 1) AndAlso ID(x + 1, y + 1) = st Then If Vuoto(x + 1, y) OrElse Vuoto(x, y + 1) Then HCcalc = HCcalc + 1

        If Interno(x - 1, y + 1) AndAlso ID(x - 1, y + 1) = st Then If Vuoto(x - 1, y) OrElse Vuoto(x, y + 1) Then HCcalc = HCcalc + 1

        If Interno(x + 1, y - 1) AndAlso ID(x + 1, y - 1) = st Then If Vuoto(x + 1, y) OrElse Vuoto(x, y - 1) Then HCcalc = HCcalc + 1

        If Interno(x - 1, y - 1) AndAlso ID(x - 1, y - 1) = st Then If Vuoto(x - 1, y) OrElse Vuoto(x, y - 1) Then HCcalc = HCcalc + 1

        If Interno(x + 2, y) AndAlso ID(x + 2, y) = st AndAlso Vuoto(x + 1, y) Then HCcalc = HCcalc + 1

        If Interno(x - 2, y) AndAlso ID(x - 2, y) = st AndAlso Vuoto(x - 1, y) Then HCcalc = HCcalc + 1

        If Interno(x, y + 2) AndAlso ID(x, y + 2) = st AndAlso Vuoto(x, y + 1) Then HCcalc = HCcalc + 1

        If Interno(x, y - 2) AndAlso ID(x, y - 2) = st AndAlso Vuoto(x, y - 1) Then HCcalc = HCcalc + 1

        If Interno(x - 1, y + 2) AndAlso ID(x - 1, y + 2) = st Then
            If (Vuoto(x, y + 1) AndAlso Amico(x, y + 2, colore) AndAlso (Not Nemico(x - 1, y + 1, colore) OrElse Not Nemico(x - 1, y, colore))) OrElse (Vuoto(x, y + 1) AndAlso Amico(x - 1, y + 1, colore) OrElse (Vuoto(x - 1, y + 1) AndAlso Amico(x - 1, y, colore) AndAlso (Not Nemico(x, y + 1, colore) OrElse Not Nemico(x, y + 2, colore)) OrElse Vuoto(x - 1, y + 1) AndAlso Amico(x, y + 1, colore))) Then HCcalc = HCcalc + 1
        End If

        If Interno(x - 1, y - 2) AndAlso ID(x - 1, y - 2) = st Then
            If (Vuoto(x, y - 1) AndAlso Amico(x, y - 2, colore) AndAlso (Not Nemico(x - 1, y - 1, colore) OrElse Not Nemico(x - 1, y, colore))) OrElse (Vuoto(x, y - 1) AndAlso Amico(x - 1, y - 1, colore) OrElse (Vuoto(x - 1, y - 1) AndAlso Amico(x - 1, y, colore) AndAlso (Not Nemico(x, y - 1, colore) OrElse Not Nemico(x, y - 2, colore)) OrElse (Vuoto(x - 1, y - 1) AndAlso Amico(x, y - 1, colore) AndAlso (Not Nemico(x, y - 1, colore) OrElse Not Nemico(x, y - 2, colore))))) Then HCcalc = HCcalc + 1
        End If

        If Interno(x + 1, y - 2) AndAlso ID(x + 1, y - 2) = st Then
            If (Vuoto(x, y - 1) AndAlso Amico(x, y - 2, colore) AndAlso (Not Nemico(x + 1, y - 1, colore) OrElse Not Nemico(x + 1, y, colore))) OrElse (Vuoto(x, y - 1) AndAlso Amico(x + 1, y - 1, colore) OrElse (Vuoto(x + 1, y - 1) AndAlso Amico(x + 1, y, colore) AndAlso (Not Nemico(x, y - 1, colore) OrElse Not Nemico(x, y - 2, colore)) OrElse Vuoto(x + 1, y - 1) AndAlso Amico(x, y - 1, colore))) Then HCcalc = HCcalc + 1
        End If

        If Interno(x + 1, y + 2) AndAlso ID(x + 1, y + 2) = st Then
            If (Vuoto(x, y + 1) AndAlso Amico(x, y + 2, colore) AndAlso (Not Nemico(x + 1, y + 1, colore) OrElse Not Nemico(x + 1, y, colore))) OrElse (Vuoto(x, y + 1) AndAlso Amico(x + 1, y + 1, colore) OrElse (Vuoto(x + 1, y + 1) AndAlso Amico(x + 1, y, colore) AndAlso (Not Nemico(x, y + 1, colore) OrElse Not Nemico(x, y + 2, colore)) OrElse Vuoto(x + 1, y + 1) AndAlso Amico(x, y + 1, colore))) Then HCcalc = HCcalc + 1
        End If

        If Interno(x + 2, y - 1) AndAlso ID(x + 2, y - 1) = st Then
            If (Vuoto(x + 1, y) AndAlso Amico(x + 2, y, colore) AndAlso (Not Nemico(x + 1, y - 1, colore) OrElse Not Nemico(x, y - 1, colore))) OrElse (Vuoto(x + 1, y) AndAlso Amico(x + 1, y - 1, colore) OrElse (Vuoto(x + 1, y - 1) AndAlso Amico(x, y - 1, colore) AndAlso (Not Nemico(x + 1, y, colore) OrElse Not Nemico(x + 2, y, colore)) OrElse Vuoto(x + 1, y - 1) AndAlso Amico(x + 1, y, colore))) Then HCcalc = HCcalc + 1
        End If

        If Interno(x + 2, y + 1) AndAlso ID(x + 2, y + 1) = st Then
            If (Vuoto(x + 1, y) AndAlso Amico(x + 2, y, colore) AndAlso (Not Nemico(x + 1, y + 1, colore) OrElse Not Nemico(x, y + 1, colore))) OrElse (Vuoto(x + 1, y) AndAlso Amico(x + 1, y + 1, colore) OrElse (Vuoto(x + 1, y + 1) AndAlso Amico(x, y + 1, colore) AndAlso (Not Nemico(x + 1, y, colore) OrElse Not Nemico(x + 2, y, colore)) OrElse Vuoto(x + 1, y + 1) AndAlso Amico(x + 1, y, colore))) Then HCcalc = HCcalc + 1
        End If

        If Interno(x - 2, y - 1) AndAlso ID(x - 2, y - 1) = st Then
            If (Vuoto(x - 1, y) AndAlso Amico(x - 2, y, colore) AndAlso (Not Nemico(x - 1, y - 1, colore) OrElse Not Nemico(x, y - 1, colore))) OrElse (Vuoto(x - 1, y) AndAlso Amico(x - 1, y - 1, colore) OrElse (Vuoto(x - 1, y - 1) AndAlso Amico(x, y - 1, colore) AndAlso (Not Nemico(x - 1, y, colore) OrElse Not Nemico(x - 2, y, colore)) OrElse Vuoto(x - 1, y - 1) AndAlso Amico(x - 1, y, colore))) Then HCcalc = HCcalc + 1
        End If

        If Interno(x - 2, y + 1) AndAlso ID(x - 2, y + 1) = st Then
            If (Vuoto(x - 1, y) AndAlso Amico(x - 2, y, colore) AndAlso (Not Nemico(x - 1, y + 1, colore) OrElse Not Nemico(x, y + 1, colore))) OrElse (Vuoto(x - 1, y) AndAlso Amico(x - 1, y + 1, colore) OrElse (Vuoto(x - 1, y + 1) AndAlso Amico(x, y + 1, colore) AndAlso (Not Nemico(x - 1, y, colore) OrElse Not Nemico(x - 2, y, colore)) OrElse Vuoto(x - 1, y + 1) AndAlso Amico(x - 1, y, colore))) Then HCcalc = HCcalc + 1
        End If
        Return HCcalc
    End Function

    ''' <summary>
    ''' Tells whether a stone of colore on empty (x, y) would have one liberty or none, by placing
    ''' it, counting with LibGruppo and taking it off. Captures it would make are not resolved, so
    ''' the count is taken before any capture. Occupied points return False; with colore 0 the point
    ''' stays empty, LibGruppo returns -1 and the answer is True. It overwrites Gruppo, LGColore and
    ''' LGTotl.
    ''' </summary>
    Private Function InAtari(ByVal x As Integer, ByVal y As Integer, ByVal colore As Integer) As Boolean
        If finale(x, y) <> 0 Then
            Return False
        End If

        finale(x, y) = colore

        Dim [lib] As Integer = LibGruppo(x, y)

        finale(x, y) = 0

        If [lib] <= 1 Then Return True Else Return False

    End Function

    Private Function Interno(ByVal x As Integer, ByVal y As Integer) As Boolean
        If x < 0 OrElse x > N1 OrElse y < 0 OrElse y > N1 Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Decides whether small string st is shut in: by size and liberty count it sets sotto from
    ''' trial stones on its liberties, then returns True only when sotto holds and the groups behind
    ''' the points in adiacenti have no eyes in total. Whenever sotto holds, st's liberties are also
    ''' stored in killingeyes for the eye tests.
    ''' </summary>
    Private Function Killing(ByVal st As Integer) As Boolean
        Dim Punto As Drawing.Point
        Dim idVicino As Integer
        Dim ris As Boolean
        Dim sotto As Boolean
        Dim libertas As Integer
        Dim cx, cy As Double

        Dim sum As Integer
        ris = False
        sotto = False


        ' A lone stone with two liberties: each liberty is tried as an extension and the resulting
        ' liberties summed; a sum above 4 clears sotto. Example: 2 and 2 give 4 and keep it, 3 and
        ' 2 give 5 and clear it. An extension with exactly 2 liberties is also looked at one move
        ' further, and sotto is cleared when those next extensions sum above 2.
        If stringhe(st).size = 1 AndAlso Gruppi(stringhe(st).group).size = 1 AndAlso stringhe(st).liberta.Count = 2 Then
            sotto = True
            Dim danger As New ArrayList
            ' Iterate over a copy, because ContaElementi below clears and refills liberta.
            danger = CType(stringhe(st).liberta.Clone, ArrayList)
            sum = 0
            For Each Punto In danger
                finale(Punto.X, Punto.Y) = stringhe(st).colore
                Dim tmp As Integer
                tmp = LibGruppo(Punto.X, Punto.Y)
                sum += tmp

                If tmp = 2 Then
                    ' The extension gets st's ID only so ContaElementi counts it; the ID is set back to 0
                    ' after.
                    ID(Punto.X, Punto.Y) = st
                    stringhe(st).liberta.Clear()
                    ' ContaElementi reads ID, so the extension counts as part of st and liberta
                    ' now holds the two-stone shape's liberties.
                    ContaElementi(st, "LS")
                    Dim sum2 As Integer = 0
                    For Each Punto2 As Drawing.Point In stringhe(st).liberta

                        finale(Punto2.X, Punto2.Y) = stringhe(st).colore
                        sum2 += LibGruppo(Punto2.X, Punto2.Y)
                        finale(Punto2.X, Punto2.Y) = 0
                    Next
                    If sum2 > 2 Then sotto = False
                    ID(Punto.X, Punto.Y) = Nothing
                End If

                finale(Punto.X, Punto.Y) = 0
            Next
            ' st's own liberties again, in place of the last trial extension's.
            stringhe(st).liberta = danger
            If sum > 4 Then sotto = False
        End If

        ' A lone stone with three liberties qualifies when its three extensions sum to 6 or 8
        ' liberties, one with four liberties when they sum to 12 or 14; other sums leave sotto as
        ' it was.
        If stringhe(st).size = 1 AndAlso Gruppi(stringhe(st).group).size = 1 AndAlso stringhe(st).liberta.Count = 3 Then
            sum = 0
            For Each Punto In stringhe(st).liberta
                finale(Punto.X, Punto.Y) = stringhe(st).colore
                sum += LibGruppo(Punto.X, Punto.Y)
                finale(Punto.X, Punto.Y) = 0
            Next
            If sum = 6 Or sum = 8 Then sotto = True
        End If

        If stringhe(st).size = 1 AndAlso Gruppi(stringhe(st).group).size = 1 AndAlso stringhe(st).liberta.Count = 4 Then
            sum = 0
            For Each Punto In stringhe(st).liberta
                finale(Punto.X, Punto.Y) = stringhe(st).colore
                sum += LibGruppo(Punto.X, Punto.Y)
                finale(Punto.X, Punto.Y) = 0
            Next
            If sum = 12 Or sum = 14 Then sotto = True
        End If


        ' Two stones with two liberties, or three stones with one, qualify when every liberty
        ' would be a self-atari point for st's colour.
        If stringhe(st).size = 2 AndAlso Gruppi(stringhe(st).group).size = 1 AndAlso stringhe(st).liberta.Count = 2 Then
            sotto = True
            For Each Punto In stringhe(st).liberta
                If Not InAtari(Punto.X, Punto.Y, stringhe(st).colore) Then sotto = False
            Next
        End If

        If stringhe(st).size = 3 AndAlso Gruppi(stringhe(st).group).size = 1 AndAlso stringhe(st).liberta.Count = 1 Then
            sotto = True
            For Each Punto In stringhe(st).liberta
                If Not InAtari(Punto.X, Punto.Y, stringhe(st).colore) Then sotto = False
            Next
        End If

        ' Four stones qualify only as a 2x2 block: the mean X and mean Y must each lie exactly 0.5
        ' from every stone. Example: stones at (3, 3), (3, 4), (4, 3) and (4, 4) have mean (3.5,
        ' 3.5). Both liberties must then be self-atari points.
        If stringhe(st).size = 4 AndAlso Gruppi(stringhe(st).group).size = 1 AndAlso stringhe(st).liberta.Count = 2 Then
            sotto = True
            cx = 0 : cy = 0
            For I = 1 To 4
                cx = cx + stringhe(st).p(I).X
                cy = cy + stringhe(st).p(I).Y
            Next
            cx = cx / 4
            cy = cy / 4
            For I = 1 To 4
                If Math.Abs(cx - stringhe(st).p(I).X) <> 0.5 Then sotto = False
                If Math.Abs(cy - stringhe(st).p(I).Y) <> 0.5 Then sotto = False
            Next
            If sotto Then
                For Each Punto In stringhe(st).liberta
                    If Not InAtari(Punto.X, Punto.Y, stringhe(st).colore) Then sotto = False
                Next
            End If

        End If

        ' ris is True only when the eye counts of the groups behind every point of adiacenti sum
        ' to 0.
        If sotto Then
            libertas = 0
            For Each Punto In stringhe(st).adiacenti
                idVicino = ID(Punto.X, Punto.Y)
                libertas = libertas + Gruppi(stringhe(idVicino).group).eyes
            Next
            If libertas = 0 Then ris = True

            For Each Punto In stringhe(st).liberta
                Dim xxy As Integer = 2 - (stringhe(st).colore + 1)
                If Not killingeyes(xxy).Contains(Punto) Then killingeyes(xxy).Add(Punto)
            Next
        End If

        Killing = ris
    End Function

    ''' <summary>
    ''' For an empty point returns the colour that fills it in a ko-like shape, else 0; an occupied
    ''' point returns its own colour. Off-board neighbours read as 2, so Minimo gives -1 when a
    ''' neighbour is colour -1, 0 when one is empty, and 1 when all are colour 1 or off-board. The
    ''' -1 case also requires no colour-1 and no empty neighbour.
    ''' </summary>
    Private Function KO(ByVal x As Integer, ByVal y As Integer) As Integer
        Dim turno As Integer
        Dim r, s, t, u As Integer

        If finale(x, y) <> 0 Then KO = finale(x, y) : Exit Function

        If Interno(x + 1, y) Then r = finale(x + 1, y) Else r = 2
        If Interno(x - 1, y) Then s = finale(x - 1, y) Else s = 2
        If Interno(x, y + 1) Then t = finale(x, y + 1) Else t = 2
        If Interno(x, y - 1) Then u = finale(x, y - 1) Else u = 2

        Select Case Minimo(r, s, t, u)

            Case -1
                If (r = -1 Or r = 2) And (s = -1 Or s = 2) And (t = -1 Or t = 2) And (u = -1 Or u = 2) Then
                    turno = -1
                Else

                    KO = 0 : Exit Function
                End If

            Case 0
                KO = 0 : Exit Function

            Case 1
                turno = 1

        End Select

        ' Each orthogonal neighbour is then checked through its three other neighbours: if all
        ' three are the opposite colour or off-board, with at least one opposite stone, turno is
        ' returned. Example: all four neighbours colour 1 and colour -1 stones at (x - 1, y - 1),
        ' (x, y - 2) and (x + 1, y - 1) around the stone at (x, y - 1) return 1.
        Dim lim, borght As Integer

        lim = 0 : borght = 0

        If Interno(x - 1, y - 1) AndAlso finale(x - 1, y - 1) = -turno Then lim = lim + 1
        If Not Interno(x - 1, y - 1) Then borght = borght + 1

        If Interno(x, y - 2) Then If finale(x, y - 2) = -turno Then lim = lim + 1
        If Not Interno(x, y - 2) Then borght = borght + 1

        If Interno(x + 1, y - 1) Then If finale(x + 1, y - 1) = -turno Then lim = lim + 1
        If Not Interno(x + 1, y - 1) Then borght = borght + 1

        If lim + borght = 3 And lim >= 1 Then KO = turno : Exit Function

        lim = 0 : borght = 0

        If Interno(x + 1, y - 1) Then If finale(x + 1, y - 1) = -turno Then lim = lim + 1
        If Not Interno(x + 1, y - 1) Then borght = borght + 1

        If Interno(x + 2, y) Then If finale(x + 2, y) = -turno Then lim = lim + 1
        If Not Interno(x + 2, y) Then borght = borght + 1

        If Interno(x + 1, y + 1) Then If finale(x + 1, y + 1) = -turno Then lim = lim + 1
        If Not Interno(x + 1, y + 1) Then borght = borght + 1

        If lim + borght = 3 And lim >= 1 Then KO = turno : Exit Function

        lim = 0 : borght = 0

        If Interno(x - 1, y + 1) Then If finale(x - 1, y + 1) = -turno Then lim = lim + 1
        If Not Interno(x - 1, y + 1) Then borght = borght + 1

        If Interno(x, y + 2) Then If finale(x, y + 2) = -turno Then lim = lim + 1
        If Not Interno(x, y + 2) Then borght = borght + 1

        If Interno(x + 1, y + 1) Then If finale(x + 1, y + 1) = -turno Then lim = lim + 1
        If Not Interno(x + 1, y + 1) Then borght = borght + 1

        If lim + borght = 3 And lim >= 1 Then KO = turno : Exit Function

        lim = 0 : borght = 0

        If Interno(x - 1, y - 1) Then If finale(x - 1, y - 1) = -turno Then lim = lim + 1
        If Not Interno(x - 1, y - 1) Then borght = borght + 1

        If Interno(x - 2, y) Then If finale(x - 2, y) = -turno Then lim = lim + 1
        If Not Interno(x - 2, y) Then borght = borght + 1

        If Interno(x - 1, y + 1) Then If finale(x - 1, y + 1) = -turno Then lim = lim + 1
        If Not Interno(x - 1, y + 1) Then borght = borght + 1

        If lim + borght = 3 And lim >= 1 Then KO = turno : Exit Function
        KO = 0 : Exit Function

    End Function

    ''' <summary>
    ''' Flood-fills from (X, Y) over stones of the start colour and counts distinct empty points
    ''' touching them. Gruppo marks visited stones with 1 and counted liberties with 2, so each is
    ''' handled once; opponent stones stop the fill. Top-level calls reset the marks, recursive
    ''' calls pass False, and recursion depth grows with the group's size. Returns -1 for an empty
    ''' start point. Example: a lone stone at (0, 0) with both neighbours empty returns 2.
    ''' </summary>
    Private Function LibGruppo(ByVal X As Integer, ByVal Y As Integer, Optional ByVal LGInit As Boolean = True) As Integer
        Dim i, j As Integer

        If LGInit Then
            LGColore = finale(X, Y)
            LGTotl = 0

            For j = 0 To N1
                For i = 0 To N1
                    Gruppo(i, j) = 0
                Next
            Next

            If LGColore = 0 Then LibGruppo = -1 : Exit Function

        End If

        Select Case finale(X, Y)

            Case LGColore
                If Gruppo(X, Y) = 0 Then
                    Gruppo(X, Y) = 1
                    If Y > 0 Then LibGruppo(X, Y - 1, False)
                    If Y < N1 Then LibGruppo(X, Y + 1, False)
                    If X > 0 Then LibGruppo(X - 1, Y, False)
                    If X < N1 Then LibGruppo(X + 1, Y, False)
                End If

            Case 0
                If Gruppo(X, Y) = 0 Then
                    LGTotl = LGTotl + 1
                    Gruppo(X, Y) = 2
                End If

        End Select

        LibGruppo = LGTotl

    End Function

    Private Function Minimo(ByVal a As Integer, ByVal b As Integer, ByVal c As Integer, ByVal d As Integer) As Integer
        Dim min1 As Integer
        Dim min2 As Integer

        If a < b Then min1 = a Else min1 = b
        If c < d Then min2 = c Else min2 = d

        If min1 < min2 Then Minimo = min1 Else Minimo = min2

    End Function

    ''' <summary>
    ''' Off-board points are never enemies here, while Amico counts them as friendly.
    ''' </summary>
    Private Function Nemico(ByVal x As Integer, ByVal y As Integer, ByVal colore As Integer) As Boolean
        If Interno(x, y) AndAlso finale(x, y) = -colore Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' True when every orthogonal neighbour is a stone of st or off the board. Example: edge point
    ''' (0, 5) needs only (1, 5), (0, 4) and (0, 6) in st.
    ''' </summary>
    Private Function Occhio1(ByVal punto As Drawing.Point, ByVal st As Integer) As Boolean
        ' condizione necessaria per occhi di prefigurazione : 4 vertici siano parte della stessa stringa
        Dim Q1 As Integer
        Q1 = 0
        If Not Interno(punto.X, punto.Y) Then Return False
        If (punto.Y > 0 AndAlso ID(punto.X, punto.Y - 1) = st) OrElse punto.Y = 0 Then Q1 = Q1 + 1
        If (punto.X < N1 AndAlso ID(punto.X + 1, punto.Y) = st) OrElse punto.X = N1 Then Q1 = Q1 + 1
        If (punto.Y < N1 AndAlso ID(punto.X, punto.Y + 1) = st) OrElse punto.Y = N1 Then Q1 = Q1 + 1
        If (punto.X > 0 AndAlso ID(punto.X - 1, punto.Y) = st) OrElse punto.X = 0 Then Q1 = Q1 + 1
        If Q1 = 4 Then Return True Else Return False
    End Function

    ''' <summary>
    ''' An eye not closed by st alone: the point must be in adiacenze, not an Occhio1 point and not
    ''' beside one of st's eyes, with no opponent stone among its eight neighbours. Q1 counts own
    ''' stones, group eyes and killingeyes points; Q2 empty diagonals; edge points start Q1 at 3 and
    ''' corners at 5, one per missing neighbour. True when Q1 + Q2 = 8 and Q1 &gt;= 6, so at most
    ''' two empty diagonals. An empty orthogonal neighbour outside the eye lists counts in neither
    ''' and makes it fail.
    ''' </summary>
    Private Function Occhio2(ByVal punto As Drawing.Point, ByVal st As Integer) As Boolean
        Dim Q1, Q2, i, j As Integer
        Dim VX, VY As Integer
        Q1 = 0
        Q2 = 0
        VX = punto.X
        VY = punto.Y
        If Occhio1(punto, st) Then Return False

        For J1 = 1 To 4
            Dim TPX As Integer = Vicino(J1, punto.X, punto.Y).X
            Dim TPY As Integer = Vicino(J1, punto.X, punto.Y).Y
            If stringhe(st).occhi.Contains(Vicino(J1, punto.X, punto.Y)) Then Return False
        Next
        If stringhe(st).adiacenze.Contains(punto) Then
            If VX = 0 OrElse VX = N1 OrElse VY = 0 OrElse VY = N1 Then Q1 = 3
            If (VX = 0 AndAlso (VY = 0 OrElse VY = N1)) OrElse (VX = N1 AndAlso (VY = 0 OrElse VY = N1)) Then Q1 = 5
            For i = VX - 1 To VX + 1
                For j = VY - 1 To VY + 1
                    If Interno(i, j) AndAlso Not (VX = i And VY = j) Then
                        If finale(i, j) = -stringhe(st).colore Then
                            Return False
                        Else
                            If finale(i, j) = stringhe(st).colore OrElse Gruppi(stringhe(st).group).occhi.Contains(New Point(i, j)) OrElse killingeyes(stringhe(st).colore + 1).Contains(New Point(i, j)) Then
                                Q1 += 1
                            Else
                                If finale(i, j) = 0 AndAlso Math.Abs(i - VX) = 1 AndAlso Math.Abs(j - VY) = 1 Then
                                    Q2 += 1
                                End If

                            End If
                        End If
                    End If
                Next
            Next
        End If
        If Q1 + Q2 = 8 And Q1 >= 6 Then Return True Else Return False

    End Function

    ''' <summary>
    ''' Accepts one opponent stone on a diagonal, away from the edge: an orthogonal opponent, or any
    ''' opponent when the point is on the edge, rejects it. Q1 counts own stones, group eyes,
    ''' killingeyes points and points where an opponent stone would be in atari; Q2 counts opponent
    ''' diagonals. True for Q1 = 8, or Q1 = 7 with Q2 = 1, provided SimilOcchio does not also accept
    ''' the point.
    ''' </summary>
    Private Function Occhio3(ByVal punto As Drawing.Point, ByVal st As Integer) As Boolean
        '  condizione per occhio 3
        Dim Q1, Q2, i, j As Integer
        Dim vx, vy As Integer
        Q1 = 0
        Q2 = 0
        vx = punto.X
        vy = punto.Y
        If Occhio1(punto, st) OrElse Occhio2(punto, st) Then Return False
        For jj As Integer = 1 To 4
            Dim tx As Integer = Vicino(jj, punto.X, punto.Y).X
            Dim ty As Integer = Vicino(jj, punto.X, punto.Y).Y

            If stringhe(st).occhi.Contains(Vicino(jj, punto.X, punto.Y)) Then Return False
        Next

        If vx = 0 OrElse vx = N1 OrElse vy = 0 OrElse vy = N1 Then Q1 = 3
        If (vx = 0 AndAlso (vy = 0 OrElse vy = N1)) OrElse (vx = N1 AndAlso (vy = 0 OrElse vy = N1)) Then Q1 = 5

        For i = vx - 1 To vx + 1
            For j = vy - 1 To vy + 1
                If Interno(i, j) Then
                    If vx <> i Or vy <> j Then
                        If finale(i, j) = -stringhe(st).colore AndAlso (i = vx Or j = vy) Then Return False
                        If finale(i, j) = -stringhe(st).colore Then If vx = 0 OrElse vx = N1 OrElse vy = 0 OrElse vy = N1 Then Return False
                        If finale(i, j) = -stringhe(st).colore AndAlso i <> vx AndAlso j <> vy Then
                            Q2 = Q2 + 1
                        ElseIf finale(i, j) = stringhe(st).colore OrElse Gruppi(stringhe(st).group).occhi.Contains(New Point(i, j)) OrElse killingeyes(stringhe(st).colore + 1).Contains(New Point(i, j)) OrElse InAtari(i, j, -stringhe(st).colore) Then
                            Q1 = Q1 + 1
                        End If
                    End If
                End If
            Next
        Next
        If (Q1 = 7 AndAlso Q2 = 1) OrElse Q1 = 8 Then
            If Not SimilOcchio(punto, st) Then Return True Else Return False
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Looser eye test: no orthogonal opponent and no opponent at all when the point is on the
    ''' edge. Q1 counts own stones, points in st's occhi or occhispeciali, and atari points for the
    ''' opponent; Q2 opponent diagonals. True when Q1 &gt;= 6 and Q2 &lt; 2. Example: a centre point
    ''' with four own orthogonals, one own diagonal, one diagonal atari point for the opponent and
    ''' one opponent diagonal gives Q1 = 6 and Q2 = 1, so True.
    ''' </summary>
    Private Function Occhiospeciale(ByVal punto As Drawing.Point, ByVal st As Integer) As Boolean
        Dim Q1, Q2, i, j, vx, vy As Integer
        vx = punto.X : vy = punto.Y
        Q1 = 0 : Q2 = 0
        If vx = 0 OrElse vx = N1 OrElse vy = 0 OrElse vy = N1 Then Q1 = 3
        If (vx = 0 AndAlso (vy = 0 OrElse vy = N1)) OrElse (vx = N1 AndAlso (vy = 0 OrElse vy = N1)) Then Q1 = 5
        For i = vx - 1 To vx + 1
            For j = vy - 1 To vy + 1
                If Interno(i, j) AndAlso Not (vx = i And vy = j) Then
                    If finale(i, j) = -stringhe(st).colore AndAlso (i = vx Or j = vy) Then Return False
                    If finale(i, j) = -stringhe(st).colore AndAlso (vx = 0 Or vx = N1 Or vy = 0 Or vy = N1) Then Return False
                    If finale(i, j) = -stringhe(st).colore AndAlso (Not i = vx) And (Not j = vy) Then Q2 += 1
                    ' This reads the string's occhispeciali while ContaElementi is still filling it, so the
                    ' order of adiacenze can change the result.
                    If finale(i, j) = stringhe(st).colore OrElse stringhe(st).occhi.Contains(New Point(i, j)) OrElse stringhe(st).occhispeciali.Contains(New Point(i, j)) OrElse InAtari(i, j, -stringhe(st).colore) Then Q1 += 1
                End If
            Next
        Next
        If (Q1 >= 6) And (Q2 < 2) Then Return True Else Return False
    End Function

    ''' <summary>
    ''' True for an empty point on the second line from an edge, not on the first line, with exactly
    ''' two empty orthogonal neighbours. The bounds keep x ± 1 and y ± 1 on the board. Example: (1,
    ''' 5) empty with (0, 5) and (2, 5) empty and stones at (1, 4) and (1, 6) gives True.
    ''' </summary>
    Public Function PuntoInSeconda(ByVal x As Integer, ByVal y As Integer) As Boolean
        Dim Q As Integer

        Q = 0

        If (x = 1 OrElse x = N1 - 1) AndAlso (y > 0 AndAlso y < N1) OrElse (y = 1 OrElse y = N1 - 1) AndAlso (x > 0 AndAlso x < N1) Then

            If finale(x, y) <> 0 Then Return False


            If finale(x - 1, y) = 0 Then Q = Q + 1

            If finale(x + 1, y) = 0 Then Q = Q + 1

            If finale(x, y - 1) = 0 Then Q = Q + 1

            If finale(x, y + 1) = 0 Then Q = Q + 1

            If Q = 2 Then Return True Else Return False

        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Fills every empty point that KO reports with KO's colour and records it, so later points of
    ''' the scan see earlier fills. b is computed for each empty point but used only when a is
    ''' nonzero. When the new stone would be in atari, strings are rebuilt, its first liberty z is
    ''' filled with the same colour and recorded, the first point is set to -a, captures are
    ''' resolved, and the string at z is flagged in bonus. Returns the entries written.
    ''' </summary>
    Private Function RiempieKO() As Integer
        Dim j, i, C As Integer
        Dim z As Drawing.Point
        Dim a As Integer
        Dim b As Boolean

        RiempieKO = 0
        For i = 0 To N1
            For j = 0 To N1
                If finale(i, j) = 0 Then
                    a = KO(i, j)
                    b = InAtari(i, j, a)
                    If a <> 0 Then
                        finale(i, j) = a
                        RiempieKO = RiempieKO + 1
                        ' The point plus one is stored multiplied by the filling colour, so Abs - 1
                        ' gives the point and Sign the colour, also on the first line. Example: white
                        ' at (4, 7) is stored as (-5, -8).
                        KOPoint(RiempieKO).X = (i + 1) * a
                        KOPoint(RiempieKO).Y = (j + 1) * a
                        If b Then
                            NS = CalcolaStringhe()
                            C = ID(i, j)
                            If ContaElementi(C, "LS") > 0 Then
                                z = CType(stringhe(C).liberta(0), Drawing.Point)
                                finale(z.X, z.Y) = a
                                RiempieKO = RiempieKO + 1
                                KOPoint(RiempieKO).X = (z.X + 1) * a
                                KOPoint(RiempieKO).Y = (z.Y + 1) * a
                                NS = CalcolaStringhe()
                                If Not InAtari(z.X, z.Y, a) Then
                                    finale(i, j) = -a
                                    CheckCatture(i, j)
                                    NS = CalcolaStringhe()
                                    bonus(ID(z.X, z.Y)) = True
                                End If
                            End If
                        End If
                    End If

                End If
            Next
        Next

    End Function

    ''' <summary>
    ''' Looks for a move that frees string s: each empty point whose influence sign matches s's
    ''' colour is played, captures resolved and s recounted, and the board restored. The first point
    ''' lifting the count above 1 when l = 1, or to at least 1 when l = 0, is returned, else (99,
    ''' 99). ID is not set for the trial stone, so playing on s's own liberty lowers the count and
    ''' only captures beside s can raise it. And evaluates both calls, which may append trial
    ''' liberties to s's liberta after the existing entries.
    ''' </summary>
    Private Function RimuoveAtari(ByVal s As Integer, ByVal l As Integer) As Drawing.Point
        Dim colore As Integer

        Dim JI, JJ As Integer
        Dim backup(18, 18) As Integer
        colore = stringhe(s).colore
        RimuoveAtari = New Point(99, 99)

        Array.Copy(finale, backup, 361)
        For JI = 0 To N1
            For JJ = 0 To N1
                If finale(JI, JJ) = 0 AndAlso Math.Sign(intensity(JI, JJ)) = colore Then

                    finale(JI, JJ) = colore
                    CheckCatture(JI, JJ)

                    If (ContaElementi(s, "LS") > 1 And l = 1) OrElse (ContaElementi(s, "LS") >= 1 And l = 0) Then
                        RimuoveAtari = New Point(JI, JJ)
                        Array.Copy(backup, finale, 361)
                        Exit Function
                    Else
                        Array.Copy(backup, finale, 361)
                    End If
                End If
            Next
        Next
    End Function

    ''' <summary>
    ''' Clears the string's stones from finale, ID and IDGR and sets size and status to 0, freeing
    ''' the index for reuse. Neighbouring strings keep old data until the caller rebuilds.
    ''' </summary>
    Private Sub RimuoveStringa(ByVal s As Integer)
        For z = 1 To stringhe(s).size
            Dim i As Integer = stringhe(s).p(z).X
            Dim j As Integer = stringhe(s).p(z).Y
            finale(i, j) = 0
            ID(i, j) = Nothing
            IDGR(i, j) = Nothing
        Next

        stringhe(s).size = Nothing
        stringhe(s).status = Nothing
    End Sub

    ''' <summary>
    ''' Eye-like point: not an Occhio1, Occhio2 or special eye, no opponent among its eight
    ''' neighbours, Q1 &gt;= 5 and Q1 + Q2 &gt;= 8. Q1 counts own stones, neighbours that are
    ''' Occhio1 or special-eye points of st, and atari points for the opponent; Q2 counts empty
    ''' neighbours, so one empty neighbour can add to both. Example: a centre point with five own
    ''' stones and three plain empty neighbours gives 5 + 3 = 8, so True.
    ''' </summary>
    Private Function SimilOcchio(ByVal punto As Drawing.Point, ByVal st As Integer) As Boolean
        Dim Q1, Q2, i, j, vx, vy As Integer

        vx = punto.X : vy = punto.Y
        Q1 = 0 : Q2 = 0

        If Occhio1(punto, st) Or Occhio2(punto, st) Or Occhiospeciale(punto, st) Then Return False

        If vx = 0 OrElse vx = N1 OrElse vy = 0 OrElse vy = N1 Then Q1 = 3

        If (vx = 0 AndAlso (vy = 0 OrElse vy = N1)) OrElse (vx = N1 AndAlso (vy = 0 OrElse vy = N1)) Then Q1 = 5


        For i = vx - 1 To vx + 1
            For j = vy - 1 To vy + 1
                If Interno(i, j) AndAlso Not (vx = i And vy = j) Then

                    If finale(i, j) = -stringhe(st).colore Then Return False

                    If finale(i, j) = stringhe(st).colore OrElse Occhio1(New Drawing.Point(i, j), st) OrElse Occhiospeciale(New Drawing.Point(i, j), st) OrElse InAtari(i, j, -stringhe(st).colore) Then Q1 = Q1 + 1

                    If finale(i, j) = 0 Then Q2 = Q2 + 1

                End If
            Next
        Next

        If Q1 >= 5 And (Q1 + Q2 >= 8) Then Return True Else Return False
    End Function

    Private Function Vicino(ByVal r As Integer, ByVal i As Integer, ByVal j As Integer) As Drawing.Point
        Select Case r

            Case 1
                Vicino = New Point(i, j - 1)
            Case 2
                Vicino = New Point(i + 1, j)
            Case 3
                Vicino = New Point(i, j + 1)
            Case 4
                Vicino = New Point(i - 1, j)
        End Select
    End Function

    ''' <summary>
    ''' Off-board points count as empty, so shapes in FullConnection and HalfConnection that need
    ''' empty points also match beside the edge.
    ''' </summary>
    Private Function Vuoto(ByVal x As Integer, ByVal y As Integer) As Boolean
        If Interno(x, y) AndAlso finale(x, y) = 0 OrElse Not Interno(x, y) Then
            Return True
        Else
            Return False
        End If
    End Function

End Module
