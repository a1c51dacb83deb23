' Looks up a table-type code and returns the input limits for a code field of that table: the
' maximum length, a numeric format pattern, the lowest and highest allowed value, and the name of
' the zoom program used for lookup. One shared method does all the work with a single Select Case
' over the TipoTabella constants. It writes its results into ByRef parameters and returns no
' value. Each case writes only the outputs it needs, so callers should set every ByRef argument
' before the call; afterwards some outputs hold new values and others keep what the caller passed
' in. Table types with no settings, and any code with no case, raise an exception, which the
' method's own handler wraps in a new exception before passing it on.
Partial Public Class CLN__STD

    ''' <summary>
    ''' nTabe is the only input and is compared against TipoTabella members; the other five
    ''' parameters are outputs only. Apart from nTabe, the method reads just CodartMaxLen,
    ''' tabanagca, tabcommess and tabacmi, using whatever values they hold when the call runs, and
    ''' it writes no shared state. Example: ARTFASI yields nMaxLen 4, strFormatNum "0", range
    ''' 0..9999 and strPrgZoom "ZOOMARTFASI". A code whose case throws leaves the caller's variables
    ''' exactly as they were, because no throwing branch assigns anything first.
    ''' </summary>
    Public Shared Sub NTSSetParam(ByVal nTabe As Integer, ByRef nMaxLen As Integer, ByRef strFormatNum As String, ByRef dMinNum As Decimal, ByRef dMaxNum As Decimal, ByRef strPrgZoom As String)
        ' The Try covers the whole Select. The deliberate "values not set" exceptions below, and
        ' any other failure raised while a case runs, all reach the one Catch at the bottom. There
        ' each is rethrown with the same prefix, so callers see one consistent message form.
        Try
            'Valorizza parametri di lunghezza, formato, valore minimo, valore massimo, programma di zoom della costante numerica nTabe

            Select Case nTabe

                ' Select Case checks the cases from top to bottom and runs only the first one
                ' whose constant equals nTabe, so the order of cases matters only if two
                ' TipoTabella members share a value. CODART writes just the length and the zoom
                ' name. strFormatNum, dMinNum and dMaxNum come back holding whatever the caller
                ' passed in.
                Case CLN__STD.TipoTabella.CODART                                                                'Codici articolo
                    ' The length comes from CodartMaxLen when the call runs, not from a literal.
                    ' CODART, DistBas and RETAILARTICO all read it, so changing that one value
                    ' changes the answer for all three.
                    nMaxLen = CodartMaxLen
                    strPrgZoom = "ZOOMARTICO"

                ' ARTFASI is the first fully numeric entry: format "0", minimum 0, and a maximum
                ' made of as many nines as nMaxLen allows. With nMaxLen 4 the maximum is 10^4 − 1
                ' = 9999, so any value inside the range also fits the length.
                Case CLN__STD.TipoTabella.ARTFASI                                                               'Fasi artic
                    strFormatNum = "0"
                    nMaxLen = 4
                    dMinNum = 0
                    dMaxNum = 9999
                    strPrgZoom = "ZOOMARTFASI"

                ' ANAGRA, ANAGRAC, ANAGRAF, ANAGRAS and ANAGEN all give nine characters and
                ' 0..999999999 and differ only in strPrgZoom. Apart from the lookup program, they
                ' return identical limits.
                Case CLN__STD.TipoTabella.ANAGRA                                                                'Anagrafiche clienti/fornitori
                    strFormatNum = "0"
                    nMaxLen = 9
                    dMinNum = 0
                    dMaxNum = 999999999
                    strPrgZoom = "ZOOMANAGRA"

                ' Limits identical to ANAGRA; only the zoom name differs. A value of 123456789
                ' uses all nine allowed digits and equals neither bound, so it lies inside the
                ' range.
                Case CLN__STD.TipoTabella.ANAGRAC                                                               'Anagrafiche clienti
                    strFormatNum = "0"
                    nMaxLen = 9
                    dMinNum = 0
                    dMaxNum = 999999999
                    strPrgZoom = "ZOOMANAGRAC"

                Case CLN__STD.TipoTabella.ANAGRAF                                                               'Anagrafiche fornitori
                    strFormatNum = "0"
                    nMaxLen = 9
                    dMinNum = 0
                    dMaxNum = 999999999
                    strPrgZoom = "ZOOMANAGRAF"

                ' Nine digits again. Any value from 1000000000 upward has ten digits, so it breaks
                ' the length limit and the range limit at the same point.
                Case CLN__STD.TipoTabella.ANAGRAS                                                               'Anagrafiche spedizioni
                    strFormatNum = "0"
                    nMaxLen = 9
                    dMinNum = 0
                    dMaxNum = 999999999
                    strPrgZoom = "ZOOMANAGRAS"

                Case CLN__STD.TipoTabella.ANAGEN                                                                'Anagrafiche generiche
                    strFormatNum = "0"
                    nMaxLen = 9
                    dMinNum = 0
                    dMaxNum = 999999999
                    strPrgZoom = "ZOOMANAGEN"

                ' ANAGCLISPED and the ANAGITDI case below write exactly the same five outputs,
                ' including the zoom name. The two constants therefore cannot be told apart from
                ' this method's results.
                Case CLN__STD.TipoTabella.ANAGCLISPED                                                           'Anagrafiche per gestione Destinazioni Diverse
                    strFormatNum = "0"
                    nMaxLen = 9
                    dMinNum = 0
                    dMaxNum = 999999999
                    strPrgZoom = "ZOOMDESTDIV"

                ' Duplicates the ANAGCLISPED values field for field. To change one, check whether
                ' the other should change with it.
                Case CLN__STD.TipoTabella.ANAGITDI                                                              'Anagrafiche per gestione Destinazioni Diverse
                    strFormatNum = "0"
                    nMaxLen = 9
                    dMinNum = 0
                    dMaxNum = 999999999
                    strPrgZoom = "ZOOMDESTDIV"

                ' Same nine-digit pattern as the entries above, with a zoom name of its own.
                Case CLN__STD.TipoTabella.ANAGPC                                                                'Anagrafiche punti cassa
                    strFormatNum = "0"
                    nMaxLen = 9
                    dMinNum = 0
                    dMaxNum = 999999999
                    strPrgZoom = "ZOOMANAGPC"

                ' COMMESS follows the nine-digit pattern. A value such as 123 lies in 0..999999999
                ' and uses 3 of the 9 allowed characters.
                Case CLN__STD.TipoTabella.COMMESS                                                               'Commesse
                    strFormatNum = "0"
                    nMaxLen = 9
                    dMinNum = 0
                    dMaxNum = 999999999
                    strPrgZoom = "ZOOMCOMMESS"

                ' SUBCOMMESS writes only a two-character length and a zoom name. No format or
                ' range is assigned, so those three ByRef outputs come back as the caller supplied
                ' them.
                Case CLN__STD.TipoTabella.SUBCOMMESS                                                            ' solo contapers
                    nMaxLen = 2
                    strPrgZoom = "ZOOMSUBCOMM"

                ' ANAGCA has the nine-digit limits. The ANAGRCA case near the end of the Select
                ' uses the same limits with a different zoom name.
                Case CLN__STD.TipoTabella.ANAGCA                                                                'Anagrafiche centri di attività
                    strFormatNum = "0"
                    nMaxLen = 9
                    dMinNum = 0
                    dMaxNum = 999999999
                    strPrgZoom = "ZOOMANAGCA"

                ' CUPERSONALETASK and ANAGLEADS below carry no description but use the same
                ' nine-digit numeric limits as the other nine-digit entries.
                Case CLN__STD.TipoTabella.CUPERSONALETASK
                    strFormatNum = "0"
                    nMaxLen = 9
                    dMinNum = 0
                    dMaxNum = 999999999
                    strPrgZoom = "ZOOMTASK"

                Case CLN__STD.TipoTabella.ANAGLEADS
                    strFormatNum = "0"
                    nMaxLen = 9
                    dMinNum = 0
                    dMaxNum = 999999999
                    strPrgZoom = "ZOOMLEADS"


                ' TABANA and TABANACAB share five-digit limits, 0..99999, and differ only in their
                ' zoom program.
                Case CLN__STD.TipoTabella.TABANA                                                                'Tabella analitica
                    strFormatNum = "0"
                    nMaxLen = 5
                    dMinNum = 0
                    dMaxNum = 99999
                    strPrgZoom = "ZOOMABI"

                ' Five digits: 99999 is the largest accepted value, and 100000 would need a sixth
                ' character.
                Case CLN__STD.TipoTabella.TABANACAB                                                             'Descrizione tabella analitica
                    strFormatNum = "0"
                    nMaxLen = 5
                    dMinNum = 0
                    dMaxNum = 99999
                    strPrgZoom = "ZOOMABICAB"

                ' TABACMI sets a literal length of 4 and nothing about format or range. The RepoCo
                ' case further down takes its length from tabacmi instead of a literal.
                Case CLN__STD.TipoTabella.TABACMI                                                               'Codice tabella CMI
                    nMaxLen = 4
                    strPrgZoom = "ZOOMTABACMI"

                ' A one-character length with no range. The other three outputs are left as the
                ' caller passed them.
                Case CLN__STD.TipoTabella.TABAEXT                                                               'Tabella di appoggio EXT
                    nMaxLen = 1
                    strPrgZoom = "ZOOMTABAEXT"

                ' TABAGRU through TABAGR4 have no settings and throw at once. nTabe is declared As
                ' Integer, so nTabe.ToString puts the constant's numeric value in the message, not
                ' its member name.
                Case CLN__STD.TipoTabella.TABAGRU                                                               'Codice tabella gruppo analitica 1
                    ' This exception does not leave the method as it is. The Catch at the end
                    ' turns it into a new exception whose message begins "BN__STD - NTSSetParam:
                    ' errore " and then repeats this text, quoted integer included.
                    Throw New Exception("CLN__STD.NTSSetParam: i valori non sono stati impostati per la costante '" & nTabe.ToString & "'")

                Case CLN__STD.TipoTabella.TABAGR2                                                               'Codice tabella gruppo analitica 2
                    Throw New Exception("CLN__STD.NTSSetParam: i valori non sono stati impostati per la costante '" & nTabe.ToString & "'")

                Case CLN__STD.TipoTabella.TABAGR3                                                               'Codice tabella gruppo analitica 3
                    Throw New Exception("CLN__STD.NTSSetParam: i valori non sono stati impostati per la costante '" & nTabe.ToString & "'")

                Case CLN__STD.TipoTabella.TABAGR4                                                               'Codice tabella gruppo analitica 4
                    Throw New Exception("CLN__STD.NTSSetParam: i valori non sono stati impostati per la costante '" & nTabe.ToString & "'")

                ' TABANAGCA, TABPCON, TABPCCA, TABDICA and TABDICV all take their length from
                ' tabanagca when the call runs, so one change to that value changes all five
                ' results.
                Case CLN__STD.TipoTabella.TABANAGCA                                                             'Tabella di appoggio ANAGCA
                    nMaxLen = tabanagca
                    strPrgZoom = "ZOOMTABANAZ"

                ' TABAPPR begins a common three-digit pattern: nMaxLen 3 with range 0..999. The
                ' largest value, 999, uses exactly the three allowed characters.
                Case CLN__STD.TipoTabella.TABAPPR                                                               'Tabella approvigionatori
                    strFormatNum = "0"
                    nMaxLen = 3
                    dMinNum = 0
                    dMaxNum = 999
                    strPrgZoom = "ZOOMTABAPPR"

                ' Same three-digit limits as TABAPPR; only the zoom name changes.
                Case CLN__STD.TipoTabella.TABAREA                                                               'Codice tabella dell'area geografica
                    strFormatNum = "0"
                    nMaxLen = 3
                    dMinNum = 0
                    dMaxNum = 999
                    strPrgZoom = "ZOOMTABAREA"

                Case CLN__STD.TipoTabella.TABASPE                                                               'Tabella aspetto legname
                    strFormatNum = "0"
                    nMaxLen = 3
                    dMinNum = 0
                    dMaxNum = 999
                    strPrgZoom = "ZOOMTABASPE"

                ' Six characters, length and zoom only. No numeric format or bounds are written.
                Case CLN__STD.TipoTabella.TABATEC                                                               'Codice applicativo presente nella tabella degli applicativi installati
                    nMaxLen = 6
                    strPrgZoom = "ZOOMTABATEC"

                ' Three-digit numeric limits like its neighbours, but strPrgZoom is set to an
                ' empty string, which replaces the caller's value instead of leaving it in place.
                Case CLN__STD.TipoTabella.TABAVET                                                               'Codice vettore attento
                    strFormatNum = "0"
                    nMaxLen = 3
                    dMinNum = 0
                    dMaxNum = 999
                    strPrgZoom = ""

                ' Standard three-digit pattern: 0..999 with format "0".
                Case CLN__STD.TipoTabella.TABBANC                                                               'Tabella anagrafica delle banche d'appoggio
                    strFormatNum = "0"
                    nMaxLen = 3
                    dMinNum = 0
                    dMaxNum = 999
                    strPrgZoom = "ZOOMTABBANC"

                ' Same three-digit limits; only the zoom program differs from the cases around it.
                Case CLN__STD.TipoTabella.TABBILM                                                               'Codice tabella di bilancio
                    strFormatNum = "0"
                    nMaxLen = 3
                    dMinNum = 0
                    dMaxNum = 999
                    strPrgZoom = "ZOOMTABBILM"

                ' One digit with the range cut to 0..1. A value of 2 fits the one-character length
                ' but is above dMaxNum, so here the range is stricter than the length.
                Case CLN__STD.TipoTabella.TABBOTR                                                               'TAB. OPERAZIONI ALTRE MOVIMENTAZIONI
                    strFormatNum = "0"
                    nMaxLen = 1
                    dMinNum = 0
                    dMaxNum = 1
                    strPrgZoom = "ZOOMTABBOTR"

                ' TABCAAC has no settings and throws the same "values not set" exception as the
                ' other unsupported constants.
                Case CLN__STD.TipoTabella.TABCAAC                                                               'Codice tabella della cabina acquisto
                    Throw New Exception("CLN__STD.NTSSetParam: i valori non sono stati impostati per la costante '" & nTabe.ToString & "'")

                ' TABCACC is length and zoom only. Format and bounds keep the caller's values.
                Case CLN__STD.TipoTabella.TABCACC                                                               'Codice categoria accessori
                    nMaxLen = 4
                    strPrgZoom = "ZOOMTABCACC"

                ' Four-digit limits 0..9999, but an empty zoom name is assigned.
                Case CLN__STD.TipoTabella.TABCACM                                                               'Codice tabella dei capitolati (commesse)
                    strFormatNum = "0"
                    nMaxLen = 4
                    dMinNum = 0
                    dMaxNum = 9999
                    strPrgZoom = ""

                ' Four-digit pattern: nMaxLen 4 and maximum 9999 match, so length and range reject
                ' values at the same point.
                Case CLN__STD.TipoTabella.TABCACE                                                               'Codice causale ceppo/magazzino
                    strFormatNum = "0"
                    nMaxLen = 4
                    dMinNum = 0
                    dMaxNum = 9999
                    strPrgZoom = "ZOOMTABCACE"

                Case CLN__STD.TipoTabella.TABCAGE                                                               'Codice causale contabile generazione effetti
                    strFormatNum = "0"
                    nMaxLen = 4
                    dMinNum = 0
                    dMaxNum = 9999
                    strPrgZoom = "ZOOMTABCAGE"

                ' TABPOSI sits among the TABCA entries; since Select Case matches by value, its
                ' position here has no effect on the result.
                Case CLN__STD.TipoTabella.TABPOSI                                                               'Codice tabella della posizione ceppo/magazzino
                    Throw New Exception("CLN__STD.NTSSetParam: i valori non sono stati impostati per la costante '" & nTabe.ToString & "'")

                ' TABCALC also throws. A caller cannot get any limits for it from this method.
                Case CLN__STD.TipoTabella.TABCALC                                                               'Codici tabella di 'calcoli
                    Throw New Exception("CLN__STD.NTSSetParam: i valori non sono stati impostati per la costante '" & nTabe.ToString & "'")

                ' Four digits, 0..9999, same shape as TABCACE.
                Case CLN__STD.TipoTabella.TABCAMC                                                               'Codice tabella causali anagrafiche architravi
                    strFormatNum = "0"
                    nMaxLen = 4
                    dMinNum = 0
                    dMaxNum = 9999
                    strPrgZoom = "ZOOMTABCAMC"

                ' Six characters with an empty zoom name and no format or range written, so those
                ' three outputs keep the caller's values.
                Case CLN__STD.TipoTabella.TABCAMG                                                               'Codice tabella della causale magazsini
                    nMaxLen = 6
                    strPrgZoom = ""

                ' Three digits, 0..999.
                Case CLN__STD.TipoTabella.TABCAMP                                                               'Codice causale di pagamento
                    strFormatNum = "0"
                    nMaxLen = 3
                    dMinNum = 0
                    dMaxNum = 999
                    strPrgZoom = "ZOOMTABCAMP"

                ' Four-digit limits like TABCACE and TABCAMC.
                Case CLN__STD.TipoTabella.TABCANA                                                               'Codice causale analitica
                    strFormatNum = "0"
                    nMaxLen = 4
                    dMinNum = 0
                    dMaxNum = 9999
                    strPrgZoom = "ZOOMTABCANA"

                ' TABCANT through TABCAVA is a run of five constants that all throw. None of them
                ' assigns an output first, so the caller's variables stay as they were.
                Case CLN__STD.TipoTabella.TABCANT                                                               'Codice tabella della cantine (area fonti)
                    Throw New Exception("CLN__STD.NTSSetParam: i valori non sono stati impostati per la costante '" & nTabe.ToString & "'")

                Case CLN__STD.TipoTabella.TABCARE                                                               'Codice tabella della carenze del legname
                    Throw New Exception("CLN__STD.NTSSetParam: i valori non sono stati impostati per la costante '" & nTabe.ToString & "'")

                Case CLN__STD.TipoTabella.TABCARI                                                               'Codice tabella caratteristiche anagrafiche clienti
                    Throw New Exception("CLN__STD.NTSSetParam: i valori non sono stati impostati per la costante '" & nTabe.ToString & "'")

                Case CLN__STD.TipoTabella.TABCAUT                                                               'Codice tabella dell'autorizzazione
                    Throw New Exception("CLN__STD.NTSSetParam: i valori non sono stati impostati per la costante '" & nTabe.ToString & "'")

                Case CLN__STD.TipoTabella.TABCAVA                                                               'Codice della tabella causali varie
                    Throw New Exception("CLN__STD.NTSSetParam: i valori non sono stati impostati per la costante '" & nTabe.ToString & "'")

                ' Three-digit limits. Entries such as TABCATQ below use the same values with no
                ' description.
                Case CLN__STD.TipoTabella.TABCATE                                                               'Codice tabella categorie articoli
                    strFormatNum = "0"
                    nMaxLen = 3
                    dMinNum = 0
                    dMaxNum = 999
                    strPrgZoom = "ZOOMTABCATE"

                ' TABCATU and TABCARQ both throw. The message shows nTabe's integer value.
                Case CLN__STD.TipoTabella.TABCATU                                                               'Codice tabella tipo utilizzo
                    Throw New Exception("CLN__STD.NTSSetParam: i valori non sono stati impostati per la costante '" & nTabe.ToString & "'")

                Case CLN__STD.TipoTabella.TABCARQ                                                               'Codice tabella causali registro di quantità
                    Throw New Exception("CLN__STD.NTSSetParam: i valori non sono stati impostati per la costante '" & nTabe.ToString & "'")

                ' Three digits with format "0", though no description comment is present.
                Case CLN__STD.TipoTabella.TABCATQ
                    strFormatNum = "0"
                    nMaxLen = 3
                    dMinNum = 0
                    dMaxNum = 999
                    strPrgZoom = "ZOOMTABCATQ"

                ' TABCAUA throws like the other unsupported constants.
                Case CLN__STD.TipoTabella.TABCAUA
                    Throw New Exception("CLN__STD.NTSSetParam: i valori non sono stati impostati per la costante '" & nTabe.ToString & "'")

                ' Four-digit pattern with range 0..9999.
                Case CLN__STD.TipoTabella.TABCAUC
                    strFormatNum = "0"
                    nMaxLen = 4
                    dMinNum = 0
                    dMaxNum = 9999
                    strPrgZoom = "ZOOMTABCAUC"

                ' Three digits here, one fewer than TABCAUC above, so 1000 is out of range for
                ' this table but allowed for TABCAUC.
                Case CLN__STD.TipoTabella.TABCAUM                                                               'Codice tabella causali contabili magazzino
                    strFormatNum = "0"
                    nMaxLen = 3
                    dMinNum = 0
                    dMaxNum = 999
                    strPrgZoom = "ZOOMTABCAUM"

                ' Four-digit limits again.
                Case CLN__STD.TipoTabella.TABCAUS
                    strFormatNum = "0"
                    nMaxLen = 4
                    dMinNum = 0
                    dMaxNum = 9999
                    strPrgZoom = "ZOOMTABCAUS"

                ' TABCAUV through TABCELL is a run of eight constants that all throw.
                Case CLN__STD.TipoTabella.TABCAUV
                    Throw New Exception("CLN__STD.NTSSetParam: i valori non sono stati impostati per la costante '" & nTabe.ToString & "'")

                Case CLN__STD.TipoTabella.TABCBAN
                    Throw New Exception("CLN__STD.NTSSetParam: i valori non sono stati impostati per la costante '" & nTabe.ToString & "'")

                Case CLN__STD.TipoTabella.TABCCAU
                    Throw New Exception("CLN__STD.NTSSetParam: i valori non sono stati impostati per la costante '" & nTabe.ToString & "'")

                Case CLN__STD.TipoTabella.TABCCOS
                    Throw New Exception("CLN__STD.NTSSetParam: i valori non sono stati impostati per la costante '" & nTabe.ToString & "'")

                Case CLN__STD.TipoTabella.TABCDEP
                    Throw New Exception("CLN__STD.NTSSetParam: i valori non sono stati impostati per la costante '" & nTabe.ToString & "'")

                Case CLN__STD.TipoTabella.TABCDOC
                    Throw New Exception("CLN__STD.NTSSetParam: i valori non sono stati impostati per la costante '" & nTabe.ToString & "'")

                Case CLN__STD.TipoTabella.TABCEGR
                    Throw New Exception("CLN__STD.NTSSetParam: i valori non sono stati impostati per la costante '" & nTabe.ToString & "'")

                Case CLN__STD.TipoTabella.TABCELL
                    Throw New Exception("CLN__STD.NTSSetParam: i valori non sono stati impostati per la costante '" & nTabe.ToString & "'")

                ' TABCENA and TABCENT give identical four-digit limits and differ only in zoom
                ' name.
                Case CLN__STD.TipoTabella.TABCENA
                    strFormatNum = "0"
                    nMaxLen = 4
                    dMinNum = 0
                    dMaxNum = 9999
                    strPrgZoom = "ZOOMTABCENA"

                Case CLN__STD.TipoTabella.TABCENT
                    strFormatNum = "0"
                    nMaxLen = 4
                    dMinNum = 0
                    dMaxNum = 9999
                    strPrgZoom = "ZOOMTABCENT"

                ' Four characters, length and zoom only.
                Case CLN__STD.TipoTabella.TABCFAM
                    nMaxLen = 4
                    strPrgZoom = "ZOOMTABCFAM"

                ' Nine characters like the nine-digit tables, but no format or range is written,
                ' so only the length limits this code.
                Case CLN__STD.TipoTabella.TabDriv
                    nMaxLen = 9
                    strPrgZoom = "ZOOMTABDRIV"

                ' TABCFIS through TABCHAR is a run of seven throwing cases.
                Case CLN__STD.TipoTabella.TABCFIS
                    Throw New Exception("CLN__STD.NTSSetParam: i valori non sono stati impostati per la costante '" & nTabe.ToString & "'")

                Case CLN__STD.TipoTabella.TABCFOR
                    Throw New Exception("CLN__STD.NTSSetParam: i valori non sono stati impostati per la costante '" & nTabe.ToString & "'")

                Case CLN__STD.TipoTabella.TABCGAR
                    Throw New Exception("CLN__STD.NTSSetParam: i valori non sono stati impostati per la costante '" & nTabe.ToString & "'")

                Case CLN__STD.TipoTabella.TABCGEN
                    Throw New Exception("CLN__STD.NTSSetParam: i valori non sono stati impostati per la costante '" & nTabe.ToString & "'")

                Case CLN__STD.TipoTabella.TABCGRU
                    Throw New Exception("CLN__STD.NTSSetParam: i valori non sono stati impostati per la costante '" & nTabe.ToString & "'")

                Case CLN__STD.TipoTabella.TABCHAC
                    Throw New Exception("CLN__STD.NTSSetParam: i valori non sono stati impostati per la costante '" & nTabe.ToString & "'")

                Case CLN__STD.TipoTabella.TABCHAR
                    Throw New Exception("CLN__STD.NTSSetParam: i valori non sono stati impostati per la costante '" & nTabe.ToString & "'")

                ' TABCHIA (4) and TABCHIP (5) both write only a length and a zoom name.
                Case CLN__STD.TipoTabella.TABCHIA
                    nMaxLen = 4
                    strPrgZoom = "ZOOMTABCHIA"

                Case CLN__STD.TipoTabella.TABCHIP
                    nMaxLen = 5
                    strPrgZoom = "ZOOMTABCHIP"

                ' TABCIMP throws.
                Case CLN__STD.TipoTabella.TABCIMP
                    Throw New Exception("CLN__STD.NTSSetParam: i valori non sono stati impostati per la costante '" & nTabe.ToString & "'")

                ' Four-digit numeric limits.
                Case CLN__STD.TipoTabella.TABCIVA
                    strFormatNum = "0"
                    nMaxLen = 4
                    dMinNum = 0
                    dMaxNum = 9999
                    strPrgZoom = "ZOOMTABCIVA"

                ' Three-digit limits. TABCLAS and TABCLCA below repeat the same values with their
                ' own zoom names.
                Case CLN__STD.TipoTabella.TABCLAQ                                                               'Codice tabella della classe qualità
                    strFormatNum = "0"
                    nMaxLen = 3
                    dMinNum = 0
                    dMaxNum = 999
                    strPrgZoom = "ZOOMTABCLAQ"

                ' Identical to TABCLAQ except for the zoom name.
                Case CLN__STD.TipoTabella.TABCLAS
                    strFormatNum = "0"
                    nMaxLen = 3
                    dMinNum = 0
                    dMaxNum = 999
                    strPrgZoom = "ZOOMTABCLAS"

                ' Identical three-digit limits once more.
                Case CLN__STD.TipoTabella.TABCLCA
                    strFormatNum = "0"
                    nMaxLen = 3
                    dMinNum = 0
                    dMaxNum = 999
                    strPrgZoom = "ZOOMTABCLCA"

                ' TABCLDN and TABCLIC write only a four-character length and a zoom name.
                Case CLN__STD.TipoTabella.TABCLDN                                                               'Codice tabella della classe di densità
                    nMaxLen = 4
                    strPrgZoom = "ZOOMTABCLDN"

                Case CLN__STD.TipoTabella.TABCLIC                                                               'Codice tabella Classificazione ciltadel Prezzo Listino
                    nMaxLen = 4
                    strPrgZoom = "ZOOMTABCLIC"

                ' TABCMCO throws.
                Case CLN__STD.TipoTabella.TABCMCO                                                               'Descrizione tabella delle categorie commesse
                    Throw New Exception("CLN__STD.NTSSetParam: i valori non sono stati impostati per la costante '" & nTabe.ToString & "'")

                ' TABCMPD and TABCMER are four-character, length-and-zoom-only entries.
                Case CLN__STD.TipoTabella.TABCMPD                                                               'Codici tabella comparti produttivi
                    nMaxLen = 4
                    strPrgZoom = "ZOOMTABCMPD"

                Case CLN__STD.TipoTabella.TABCMER                                                               'Codice tabella della categoria merceologica
                    nMaxLen = 4
                    strPrgZoom = "ZOOMTABCMER"

                ' Four-digit numeric limits, 0..9999.
                Case CLN__STD.TipoTabella.TABCOCE                                                               'Codice tabella sottoconti vendita
                    strFormatNum = "0"
                    nMaxLen = 4
                    dMinNum = 0
                    dMaxNum = 9999
                    strPrgZoom = "ZOOMTABCOCE"

                ' TABCOMM, TABCOMU and TABCONQ all throw.
                Case CLN__STD.TipoTabella.TABCOMM                                                               'Codice tabella delle commodity
                    Throw New Exception("CLN__STD.NTSSetParam: i valori non sono stati impostati per la costante '" & nTabe.ToString & "'")

                Case CLN__STD.TipoTabella.TABCOMU                                                               'Codici tabella comuni
                    Throw New Exception("CLN__STD.NTSSetParam: i valori non sono stati impostati per la costante '" & nTabe.ToString & "'")

                Case CLN__STD.TipoTabella.TABCONQ                                                               'Codice tabella condizioni di consegna
                    Throw New Exception("CLN__STD.NTSSetParam: i valori non sono stati impostati per la costante '" & nTabe.ToString & "'")

                ' Four characters, length and zoom only.
                Case CLN__STD.TipoTabella.TABCONF                                                               'Codice tabella conformazione legname
                    nMaxLen = 4
                    strPrgZoom = "ZOOMTABCONF"

                ' Nine-digit limits, 0..999999999: the widest literal range written by a two-bound
                ' table here, apart from CRMess.
                Case CLN__STD.TipoTabella.TABCONT                                                               'Codice tabella contabilità generale
                    strFormatNum = "0"
                    nMaxLen = 9
                    dMinNum = 0
                    dMaxNum = 999999999
                    strPrgZoom = "ZOOMTABCONT"

                ' Four-digit pattern.
                Case CLN__STD.TipoTabella.TABCOPE                                                               'Codice tabella operazioni distinta
                    strFormatNum = "0"
                    nMaxLen = 4
                    dMinNum = 0
                    dMaxNum = 9999
                    strPrgZoom = "ZOOMTABCOPE"

                ' Four characters, length and zoom only.
                Case CLN__STD.TipoTabella.TABCORG                                                               'Codice tabella conc., massa volumica e descrizione rif.
                    nMaxLen = 4
                    strPrgZoom = "ZOOMTABCORG"

                ' TABCOVE, TABCOVG and TABCOVP give the same four-digit limits and differ only in
                ' the zoom program.
                Case CLN__STD.TipoTabella.TABCOVE                                                               'COVE
                    strFormatNum = "0"
                    nMaxLen = 4
                    dMinNum = 0
                    dMaxNum = 9999
                    strPrgZoom = "ZOOMTABCOVE"

                Case CLN__STD.TipoTabella.TABCOVG                                                               'COVG
                    strFormatNum = "0"
                    nMaxLen = 4
                    dMinNum = 0
                    dMaxNum = 9999
                    strPrgZoom = "ZOOMTABCOVG"

                Case CLN__STD.TipoTabella.TABCOVP                                                               'COVP
                    strFormatNum = "0"
                    nMaxLen = 4
                    dMinNum = 0
                    dMaxNum = 9999
                    strPrgZoom = "ZOOMTABCOVP"

                ' Four characters, no format or range.
                Case CLN__STD.TipoTabella.TABCPAG                                                               'Codice tabella condizioni di pagamento
                    nMaxLen = 4
                    strPrgZoom = "ZOOMTABCPAG"

                ' TABCPAR, TABCPCL and TABCPTR return identical three-digit limits and differ only
                ' in zoom name.
                Case CLN__STD.TipoTabella.TABCPAR                                                               'Codice tabella parametri alla vendita
                    strFormatNum = "0"
                    nMaxLen = 3
                    dMinNum = 0
                    dMaxNum = 999
                    strPrgZoom = "ZOOMTABCPAR"

                Case CLN__STD.TipoTabella.TABCPCL                                                               'Codice tabella parametri alla vendita
                    strFormatNum = "0"
                    nMaxLen = 3
                    dMinNum = 0
                    dMaxNum = 999
                    strPrgZoom = "ZOOMTABCPCL"

                Case CLN__STD.TipoTabella.TABCPTR                                                               'Codice tabella parametri alla vendita
                    strFormatNum = "0"
                    nMaxLen = 3
                    dMinNum = 0
                    dMaxNum = 999
                    strPrgZoom = "ZOOMTABCPTR"

                ' Four characters, length and zoom only.
                Case CLN__STD.TipoTabella.TABCRAL                                                               'Codice tabella della cremayliera del nuovo magazzino
                    nMaxLen = 4
                    strPrgZoom = "ZOOMTABCRAL"

                ' TABCRIN and TABCRSE throw.
                Case CLN__STD.TipoTabella.TABCRIN                                                               'Codice della tabella cucitura e incollaggio
                    Throw New Exception("CLN__STD.NTSSetParam: i valori non sono stati impostati per la costante '" & nTabe.ToString & "'")

                Case CLN__STD.TipoTabella.TABCRSE                                                               'Codice tabella della cremazliera dell'area Selezione
                    Throw New Exception("CLN__STD.NTSSetParam: i valori non sono stati impostati per la costante '" & nTabe.ToString & "'")

                ' TABCSAR and TABCSCL share four-digit limits.
                Case CLN__STD.TipoTabella.TABCSAR                                                               'Codice tabella della regola di calcolo delle spese accessorie
                    strFormatNum = "0"
                    nMaxLen = 4
                    dMinNum = 0
                    dMaxNum = 9999
                    strPrgZoom = "ZOOMTABCSAR"

                Case CLN__STD.TipoTabella.TABCSCL                                                               'Codice tabella separazione contabile
                    strFormatNum = "0"
                    nMaxLen = 4
                    dMinNum = 0
                    dMaxNum = 9999
                    strPrgZoom = "ZOOMTABCSCL"

                ' TABCSET through TABCTCT all write only a length and a zoom name. The length is 4
                ' for each except TABCTAS.
                Case CLN__STD.TipoTabella.TABCSET                                                               'Tabella delle categorie di sottoconto
                    nMaxLen = 4
                    strPrgZoom = "ZOOMTABCSET"

                Case CLN__STD.TipoTabella.TABCSUB                                                               'Tabella delle categorie di contropartite
                    nMaxLen = 4
                    strPrgZoom = "ZOOMTABCSUB"

                Case CLN__STD.TipoTabella.TABCTAF                                                               'Codice tabella classificazione articoli per la contabilità analit.
                    nMaxLen = 4
                    strPrgZoom = "ZOOMTABCTAF"

                ' TABCTAS and TABVPAR allow 18 characters. Among literal lengths, only ProcaG's 30
                ' is larger.
                Case CLN__STD.TipoTabella.TABCTAS                                                               'Codice tabella dell'acciaio
                    nMaxLen = 18
                    strPrgZoom = "ZOOMTABCTAS"

                Case CLN__STD.TipoTabella.TABCTAZ                                                               'Codice tabella CTAZ
                    nMaxLen = 4
                    strPrgZoom = "ZOOMTABCTAZ"

                Case CLN__STD.TipoTabella.TABCTCT                                                               'Codice tabella categorie contabili
                    nMaxLen = 4
                    strPrgZoom = "ZOOMTABCTCT"

                ' TABCTRF through TABCVIS is a run of nine consecutive throwing cases.
                Case CLN__STD.TipoTabella.TABCTRF                                                               'Codice tabella della condizione di trasformazione del legname
                    Throw New Exception("CLN__STD.NTSSetParam: i valori non sono stati impostati per la costante '" & nTabe.ToString & "'")

                Case CLN__STD.TipoTabella.TABCURA                                                               'Codice tabella della curvatura del legname
                    Throw New Exception("CLN__STD.NTSSetParam: i valori non sono stati impostati per la costante '" & nTabe.ToString & "'")

                Case CLN__STD.TipoTabella.TABCUSC                                                               'Codice tabella modalità di utilizzo del legname
                    Throw New Exception("CLN__STD.NTSSetParam: i valori non sono stati impostati per la costante '" & nTabe.ToString & "'")

                Case CLN__STD.TipoTabella.TABCUSL                                                               'Codice tabella delle cause sfridi
                    Throw New Exception("CLN__STD.NTSSetParam: i valori non sono stati impostati per la costante '" & nTabe.ToString & "'")

                Case CLN__STD.TipoTabella.TABCUTI
                    Throw New Exception("CLN__STD.NTSSetParam: i valori non sono stati impostati per la costante '" & nTabe.ToString & "'")

                Case CLN__STD.TipoTabella.TABCVAL
                    Throw New Exception("CLN__STD.NTSSetParam: i valori non sono stati impostati per la costante '" & nTabe.ToString & "'")

                Case CLN__STD.TipoTabella.TABCVAR
                    Throw New Exception("CLN__STD.NTSSetParam: i valori non sono stati impostati per la costante '" & nTabe.ToString & "'")

                Case CLN__STD.TipoTabella.TABCVEN
                    Throw New Exception("CLN__STD.NTSSetParam: i valori non sono stati impostati per la costante '" & nTabe.ToString & "'")

                Case CLN__STD.TipoTabella.TABCVIS
                    Throw New Exception("CLN__STD.NTSSetParam: i valori non sono stati impostati per la costante '" & nTabe.ToString & "'")

                ' Three-digit limits, 0..999.
                Case CLN__STD.TipoTabella.TABCVUO                                                               'Codice tabella categorie uso vuoto a perdere
                    strFormatNum = "0"
                    nMaxLen = 3
                    dMinNum = 0
                    dMaxNum = 999
                    strPrgZoom = "ZOOMTABCVUO"

                ' TABDEGR, TABDFSC and TABELEM throw.
                Case CLN__STD.TipoTabella.TABDEGR                                                               'Codice tabella dettaglio gruppo dell'analitica
                    Throw New Exception("CLN__STD.NTSSetParam: i valori non sono stati impostati per la costante '" & nTabe.ToString & "'")

                Case CLN__STD.TipoTabella.TABDFSC                                                               'Codice tabella della carenza fascia
                    Throw New Exception("CLN__STD.NTSSetParam: i valori non sono stati impostati per la costante '" & nTabe.ToString & "'")

                Case CLN__STD.TipoTabella.TABELEM                                                               'Codice tabella elementi distinta
                    Throw New Exception("CLN__STD.NTSSetParam: i valori non sono stati impostati per la costante '" & nTabe.ToString & "'")

                ' Four-digit pattern.
                Case CLN__STD.TipoTabella.TABDFOR                                                               'Codice tabella della diffrazione fori morti
                    strFormatNum = "0"
                    nMaxLen = 4
                    dMinNum = 0
                    dMaxNum = 9999
                    strPrgZoom = "ZOOMTABDFOR"

                ' TABDIFF throws.
                Case CLN__STD.TipoTabella.TABDIFF                                                               'Codici tabella delle differenze
                    Throw New Exception("CLN__STD.NTSSetParam: i valori non sono stati impostati per la costante '" & nTabe.ToString & "'")

                ' Four-digit numeric limits.
                Case CLN__STD.TipoTabella.TABDIMD                                                               'Codice tabella dimensione diffusa
                    strFormatNum = "0"
                    nMaxLen = 4
                    dMinNum = 0
                    dMaxNum = 9999
                    strPrgZoom = "ZOOMTABIMD"

                ' TABDIRA and TABDIRE give the same four-digit limits with different zoom names.
                Case CLN__STD.TipoTabella.TABDIRA                                                               'Codice tabella dirigenti sviluppo affari
                    strFormatNum = "0"
                    nMaxLen = 4
                    dMinNum = 0
                    dMaxNum = 9999
                    strPrgZoom = "ZOOMTABDIRA"


                Case CLN__STD.TipoTabella.TABDIRE                                                               'Codice tabella direzioni della rete di vendita
                    strFormatNum = "0"
                    nMaxLen = 4
                    dMinNum = 0
                    dMaxNum = 9999
                    strPrgZoom = "ZOOMTABDIRE"

                ' Three digits, 0..999.
                Case CLN__STD.TipoTabella.TABDPRO                                                               'Codice tabella del deposito produttivo
                    strFormatNum = "0"
                    nMaxLen = 3
                    dMinNum = 0
                    dMaxNum = 999
                    strPrgZoom = "ZOOMTABDPRO"

                ' Two digits, 0..99. A value of 100 breaks both the length and the maximum.
                Case CLN__STD.TipoTabella.TABDSED                                                               'Codice tabella delle divisioni di sede
                    strFormatNum = "0"
                    nMaxLen = 2
                    dMinNum = 0
                    dMaxNum = 99
                    strPrgZoom = "ZOOMTABDSED"

                ' TABDSPO and TABEICO throw.
                Case CLN__STD.TipoTabella.TABDSPO                                                               'Codice tabella della destinazione merci potenziale
                    Throw New Exception("CLN__STD.NTSSetParam: i valori non sono stati impostati per la costante '" & nTabe.ToString & "'")

                Case CLN__STD.TipoTabella.TABEICO                                                               'Codice tabella unità misura euro corrente
                    Throw New Exception("CLN__STD.NTSSetParam: i valori non sono stati impostati per la costante '" & nTabe.ToString & "'")

                ' Five characters, but dMaxNum is 32000 rather than 99999. A value of 40000 fits
                ' the length yet is out of range, so the range is what limits this table.
                Case CLN__STD.TipoTabella.TABDWIM                                                               'Codice tabella della durabilità contrattuale
                    strFormatNum = "0"
                    nMaxLen = 5
                    dMinNum = 0
                    dMaxNum = 32000
                    strPrgZoom = "ZOOMTABDWIM"

                ' Three-digit limits.
                Case CLN__STD.TipoTabella.TABENAS                                                               'Codice della tabella Enasarco
                    strFormatNum = "0"
                    nMaxLen = 3
                    dMinNum = 0
                    dMaxNum = 999
                    strPrgZoom = "ZOOMTABENAS"

                ' TABERBN throws.
                Case CLN__STD.TipoTabella.TABERBN
                    Throw New Exception("CLN__STD.NTSSetParam: i valori non sono stati impostati per la costante '" & nTabe.ToString & "'")

                ' Four-digit limits.
                Case CLN__STD.TipoTabella.TABESCO                                                               'Codice tabella classe e scorta minima delta articolo
                    strFormatNum = "0"
                    nMaxLen = 4
                    dMinNum = 0
                    dMaxNum = 9999
                    strPrgZoom = "ZOOMTABESCO"

                ' Three digits.
                Case CLN__STD.TipoTabella.TABESPR                                                               'Codice tabella Espressione
                    strFormatNum = "0"
                    nMaxLen = 3
                    dMinNum = 0
                    dMaxNum = 999
                    strPrgZoom = "ZOOMTABESPR"

                ' Four-digit limits.
                Case CLN__STD.TipoTabella.TABFORM                                                               'Codice tabella formulazioni da utilizzare nella formulazione delle richieste di offerta e contratti
                    strFormatNum = "0"
                    nMaxLen = 4
                    dMinNum = 0
                    dMaxNum = 9999
                    strPrgZoom = "ZOOMTABFORM"

                ' TABGMER and TABGRCE both allow two digits, 0..99.
                Case CLN__STD.TipoTabella.TABGMER                                                               'Codice tabella gruppi merceologici
                    strFormatNum = "0"
                    nMaxLen = 2
                    dMinNum = 0
                    dMaxNum = 99
                    strPrgZoom = "ZOOMTABGMER"

                Case CLN__STD.TipoTabella.TABGRCE                                                               'Codici tabella gruppi (commesse)
                    strFormatNum = "0"
                    nMaxLen = 2
                    dMinNum = 0
                    dMaxNum = 99
                    strPrgZoom = "ZOOMTABGRCE"

                ' Three digits, 0..999.
                Case CLN__STD.TipoTabella.TABGRUA                                                               'Codici tabella gruppo analitica
                    strFormatNum = "0"
                    nMaxLen = 3
                    dMinNum = 0
                    dMaxNum = 999
                    strPrgZoom = "ZOOMTABGRUA"

                ' A single digit, 0..9. Length and range agree, since 10 would need two
                ' characters.
                Case CLN__STD.TipoTabella.TABGRUC                                                               'Codice tabella gruppo contabile
                    strFormatNum = "0"
                    nMaxLen = 1
                    dMinNum = 0
                    dMaxNum = 9
                    strPrgZoom = "ZOOMTABGRUC"

                ' Three-digit limits.
                Case CLN__STD.TipoTabella.TABIMBA                                                               'Code tabella dell'imballo del legname
                    strFormatNum = "0"
                    nMaxLen = 3
                    dMinNum = 0
                    dMaxNum = 999
                    strPrgZoom = "ZOOMTABIMBA"

                ' TABIMAC through TABLVEL is the longest unbroken run of throwing cases: twelve
                ' constants.
                Case CLN__STD.TipoTabella.TABIMAC                                                               'Codice tabella imballo assi certificato
                    Throw New Exception("CLN__STD.NTSSetParam: i valori non sono stati impostati per la costante '" & nTabe.ToString & "'")

                Case CLN__STD.TipoTabella.TABINCO
                    Throw New Exception("CLN__STD.NTSSetParam: i valori non sono stati impostati per la costante '" & nTabe.ToString & "'")

                Case CLN__STD.TipoTabella.TABINTE
                    Throw New Exception("CLN__STD.NTSSetParam: i valori non sono stati impostati per la costante '" & nTabe.ToString & "'")

                Case CLN__STD.TipoTabella.TABISTA
                    Throw New Exception("CLN__STD.NTSSetParam: i valori non sono stati impostati per la costante '" & nTabe.ToString & "'")

                Case CLN__STD.TipoTabella.TABIVAC
                    Throw New Exception("CLN__STD.NTSSetParam: i valori non sono stati impostati per la costante '" & nTabe.ToString & "'")

                Case CLN__STD.TipoTabella.TABLABO
                    Throw New Exception("CLN__STD.NTSSetParam: i valori non sono stati impostati per la costante '" & nTabe.ToString & "'")

                Case CLN__STD.TipoTabella.TABLAMI
                    Throw New Exception("CLN__STD.NTSSetParam: i valori non sono stati impostati per la costante '" & nTabe.ToString & "'")

                Case CLN__STD.TipoTabella.TABLCON
                    Throw New Exception("CLN__STD.NTSSetParam: i valori non sono stati impostati per la costante '" & nTabe.ToString & "'")

                Case CLN__STD.TipoTabella.TABLIUN                                                               'Codice tabella legge unificata nel permessi dei codici di riscontro
                    Throw New Exception("CLN__STD.NTSSetParam: i valori non sono stati impostati per la costante '" & nTabe.ToString & "'")

                Case CLN__STD.TipoTabella.TABLOCA
                    Throw New Exception("CLN__STD.NTSSetParam: i valori non sono stati impostati per la costante '" & nTabe.ToString & "'")

                Case CLN__STD.TipoTabella.TABLOGO                                                               'Codice tabella delle liste di ogetto per la personalizzazione del definitivo documento
                    Throw New Exception("CLN__STD.NTSSetParam: i valori non sono stati impostati per la costante '" & nTabe.ToString & "'")

                Case CLN__STD.TipoTabella.TABLVEL                                                               'Codice tabella della lista velature per personalizzazione della firma base documento
                    Throw New Exception("CLN__STD.NTSSetParam: i valori non sono stati impostati per la costante '" & nTabe.ToString & "'")

                ' Four-digit limits.
                Case CLN__STD.TipoTabella.TABLAVO                                                               'Codice tabella lavorazioni
                    strFormatNum = "0"
                    nMaxLen = 4
                    dMinNum = 0
                    dMaxNum = 9999
                    strPrgZoom = "ZOOMTABLAVO"

                ' Three-digit limits.
                Case CLN__STD.TipoTabella.TABLING                                                               'Codice tabella lingua utilizzata
                    strFormatNum = "0"
                    nMaxLen = 3
                    dMinNum = 0
                    dMaxNum = 999
                    strPrgZoom = "ZOOMTABLING"

                ' TABLIPR throws.
                Case CLN__STD.TipoTabella.TABLIPR
                    Throw New Exception("CLN__STD.NTSSetParam: i valori non sono stati impostati per la costante '" & nTabe.ToString & "'")

                ' Four characters. The range starts below zero, unlike every other case that
                ' writes dMinNum.
                Case CLN__STD.TipoTabella.TABLIST                                                               'Codice tabella liste
                    strFormatNum = "0"
                    nMaxLen = 4
                    ' A minimum of −9 admits the negative values −1 through −9. The minus sign
                    ' takes one of the four characters, so −9 uses two.
                    dMinNum = -9
                    dMaxNum = 9999
                    strPrgZoom = "ZOOMTABLIST"

                ' Three-digit limits.
                Case CLN__STD.TipoTabella.TABLIVQ                                                               'Codice ulteriore tabella livelli di qualità
                    strFormatNum = "0"
                    nMaxLen = 3
                    dMinNum = 0
                    dMaxNum = 999
                    strPrgZoom = "ZOOMTABLIVQ"

                ' Three-digit limits.
                Case CLN__STD.TipoTabella.TABLMUP                                                               'Codice tabella luce multipla del forno
                    strFormatNum = "0"
                    nMaxLen = 3
                    dMinNum = 0
                    dMaxNum = 999
                    strPrgZoom = "ZOOMTABLMUP"

                ' Four-digit limits.
                Case CLN__STD.TipoTabella.TABLPRO                                                               'OPERAZIONI LAVORAZIONI
                    strFormatNum = "0"
                    nMaxLen = 4
                    dMinNum = 0
                    dMaxNum = 9999
                    strPrgZoom = "ZOOMTABLPRO"


                ' Four-digit limits.
                Case CLN__STD.TipoTabella.TABLSAR                                                               'Codice tabella livello prezzo articoli
                    strFormatNum = "0"
                    nMaxLen = 4
                    dMinNum = 0
                    dMaxNum = 9999
                    strPrgZoom = "ZOOMTABLSAR"

                ' Four-digit limits.
                Case CLN__STD.TipoTabella.TABLSEL                                                               'Codice tabella della cremayliera dell'area selezione
                    strFormatNum = "0"
                    nMaxLen = 4
                    dMinNum = 0
                    dMaxNum = 9999
                    strPrgZoom = "ZOOMTABLSEL"

                ' Five digits, 0..99999, one more than most warehouse-style tables here.
                Case CLN__STD.TipoTabella.TABMACA                                                               'Codice tabella magazzini carico
                    strFormatNum = "0"
                    nMaxLen = 5
                    dMinNum = 0
                    dMaxNum = 99999
                    strPrgZoom = "ZOOMTABMACA"

                ' Four-digit limits.
                Case CLN__STD.TipoTabella.TABMAGA                                                               'Codice tabella magazzini di produzione
                    strFormatNum = "0"
                    nMaxLen = 4
                    dMinNum = 0
                    dMaxNum = 9999
                    strPrgZoom = "ZOOMTABMAGA"

                ' Four-digit limits.
                Case CLN__STD.TipoTabella.TABMARC                                                               'Codice tabella marcatura legname per area vendita
                    strFormatNum = "0"
                    nMaxLen = 4
                    dMinNum = 0
                    dMaxNum = 9999
                    strPrgZoom = "ZOOMTABMARC"

                ' Five-digit limits with an empty zoom name.
                Case CLN__STD.TipoTabella.TABMATE                                                               'Codice tabella materiali
                    strFormatNum = "0"
                    nMaxLen = 5
                    dMinNum = 0
                    dMaxNum = 99999
                    strPrgZoom = ""

                ' TABMARI throws.
                Case CLN__STD.TipoTabella.TABMARI                                                               'Codice tabella della marass[ iant
                    Throw New Exception("CLN__STD.NTSSetParam: i valori non sono stati impostati per la costante '" & nTabe.ToString & "'")

                ' Four-digit limits.
                Case CLN__STD.TipoTabella.TABMFPR                                                               'Codice tabella modello fissato produttore
                    strFormatNum = "0"
                    nMaxLen = 4
                    dMinNum = 0
                    dMaxNum = 9999
                    strPrgZoom = "ZOOMTABMFPR"

                ' One character, length and zoom only.
                Case CLN__STD.TipoTabella.TABMPOR                                                               'Codice tabella movimenti per ordini e riordini
                    nMaxLen = 1
                    strPrgZoom = "ZOOMTABMPOR"

                ' Three-digit limits.
                Case CLN__STD.TipoTabella.TABMSOS                                                               'Codice tabella modelli di sostituzione
                    strFormatNum = "0"
                    nMaxLen = 3
                    dMinNum = 0
                    dMaxNum = 999
                    strPrgZoom = "ZOOMTABMSOS"

                ' Four-digit limits.
                Case CLN__STD.TipoTabella.TABNGIU                                                               'Codice tabella delle graduatorie giuridiche
                    strFormatNum = "0"
                    nMaxLen = 4
                    dMinNum = 0
                    dMaxNum = 9999
                    strPrgZoom = "ZOOMTABNGIU"

                ' Three-digit limits.
                Case CLN__STD.TipoTabella.TABNTCX                                                               'Codice tabella NT/CX (p.c.)
                    strFormatNum = "0"
                    nMaxLen = 3
                    dMinNum = 0
                    dMaxNum = 999
                    strPrgZoom = "ZOOMTABNNTC"

                ' TABNNTD throws.
                Case CLN__STD.TipoTabella.TABNNTD                                                               'Codice tabella classificazione notifiche
                    Throw New Exception("CLN__STD.NTSSetParam: i valori non sono stati impostati per la costante '" & nTabe.ToString & "'")

                ' Nine-digit limits.
                Case CLN__STD.TipoTabella.TABNOTE                                                               'Codice tabella NOTE
                    strFormatNum = "0"
                    nMaxLen = 9
                    dMinNum = 0
                    dMaxNum = 999999999
                    strPrgZoom = "ZOOMTABNOTE"

                ' Three-digit limits.
                Case CLN__STD.TipoTabella.TABNTRA                                                               'Codice tabella dei nodi tramvia
                    strFormatNum = "0"
                    nMaxLen = 3
                    dMinNum = 0
                    dMaxNum = 999
                    strPrgZoom = "ZOOMTABNTRA"

                ' TABNUMA and TABNUMG both write only a two-character length and a zoom name.
                Case CLN__STD.TipoTabella.TABNUMA                                                               'Numerazione record automatici
                    nMaxLen = 2
                    strPrgZoom = "ZOOMTABNUMA"

                Case CLN__STD.TipoTabella.TABNUMG                                                               'Numerazione record generici
                    nMaxLen = 2
                    strPrgZoom = "ZOOMTABNUMG"
                ' TABOFTE throws. It follows the previous case with no blank line, which makes no
                ' difference to Select Case.
                Case CLN__STD.TipoTabella.TABOFTE                                                               'Codice tabella offerte telefonico
                    Throw New Exception("CLN__STD.NTSSetParam: i valori non sono stati impostati per la costante '" & nTabe.ToString & "'")


                ' Three-digit limits.
                Case CLN__STD.TipoTabella.TABPAGA                                                               'Codice tabella pagamenti accessori
                    strFormatNum = "0"
                    nMaxLen = 3
                    dMinNum = 0
                    dMaxNum = 999
                    strPrgZoom = "ZOOMTABPAGA"

                ' Three-digit limits.
                Case CLN__STD.TipoTabella.TABPCAM                                                               'Classificazione commessa
                    strFormatNum = "0"
                    nMaxLen = 3
                    dMinNum = 0
                    dMaxNum = 999
                    strPrgZoom = "ZOOMTABPCAM"

                ' Length comes from tabanagca, the same value the TABANAGCA case uses.
                Case CLN__STD.TipoTabella.TABPCON                                                               'Codice tabella parametri contabili
                    nMaxLen = tabanagca
                    strPrgZoom = "ZOOMTABPCON"

                ' Three-digit limits.
                Case CLN__STD.TipoTabella.TABPDON                                                               'Codice tabella condizioni di pagamento
                    strFormatNum = "0"
                    nMaxLen = 3
                    dMinNum = 0
                    dMaxNum = 999
                    strPrgZoom = "ZOOMTABPDON"

                ' TABPEDO, TABPERS, TABPIOR and TABPLCA all throw.
                Case CLN__STD.TipoTabella.TABPEDO                                                               'Codice tabella della pendenza
                    Throw New Exception("CLN__STD.NTSSetParam: i valori non sono stati impostati per la costante '" & nTabe.ToString & "'")

                Case CLN__STD.TipoTabella.TABPERS                                                               'Codice tabella codici di prassi
                    Throw New Exception("CLN__STD.NTSSetParam: i valori non sono stati impostati per la costante '" & nTabe.ToString & "'")

                Case CLN__STD.TipoTabella.TABPIOR                                                               'Codice tabella piani di riordino (mrp)
                    Throw New Exception("CLN__STD.NTSSetParam: i valori non sono stati impostati per la costante '" & nTabe.ToString & "'")

                Case CLN__STD.TipoTabella.TABPLCA                                                               'Codice tabella piani di carico (mrp)
                    Throw New Exception("CLN__STD.NTSSetParam: i valori non sono stati impostati per la costante '" & nTabe.ToString & "'")

                ' Three-digit limits.
                Case CLN__STD.TipoTabella.TABPERV                                                               'Codice tabella pervinienza per documenti di entrata
                    strFormatNum = "0"
                    nMaxLen = 3
                    dMinNum = 0
                    dMaxNum = 999
                    strPrgZoom = "ZOOMTABPERV"

                ' TABPIST throws.
                Case CLN__STD.TipoTabella.TABPIST                                                               'Codice tabella della pista
                    Throw New Exception("CLN__STD.NTSSetParam: i valori non sono stati impostati per la costante '" & nTabe.ToString & "'")

                ' Three characters, length and zoom only.
                Case CLN__STD.TipoTabella.TABPORT                                                               'Codice tabella del porto
                    nMaxLen = 3
                    strPrgZoom = "ZOOMTABPORT"

                ' Four-digit limits.
                Case CLN__STD.TipoTabella.TABPQUA                                                               'Codice tabella della pressa (reparto qualificazione)
                    strFormatNum = "0"
                    nMaxLen = 4
                    dMinNum = 0
                    dMaxNum = 9999
                    strPrgZoom = "ZOOMTABPQUA"

                ' TABPACO, TABPRMR and TABPROV throw.
                Case CLN__STD.TipoTabella.TABPACO                                                               'Codice tabella delle provenienze utente (cabina di taglio)
                    Throw New Exception("CLN__STD.NTSSetParam: i valori non sono stati impostati per la costante '" & nTabe.ToString & "'")

                Case CLN__STD.TipoTabella.TABPRMR                                                               'Codice tabella profili di merce da rete
                    Throw New Exception("CLN__STD.NTSSetParam: i valori non sono stati impostati per la costante '" & nTabe.ToString & "'")

                Case CLN__STD.TipoTabella.TABPROV                                                               'Codice tabella della provenienza (castagnatura)
                    Throw New Exception("CLN__STD.NTSSetParam: i valori non sono stati impostati per la costante '" & nTabe.ToString & "'")

                ' Three-digit limits.
                Case CLN__STD.TipoTabella.TABPREV                                                               'Codice tabella della previsione reparti di produzione (controlling)
                    strFormatNum = "0"
                    nMaxLen = 3
                    dMinNum = 0
                    dMaxNum = 999
                    strPrgZoom = "ZOOMTABPREV"

                ' TABPROR throws.
                Case CLN__STD.TipoTabella.TABPROR                                                               'Codice tabella dell'area processi reali
                    Throw New Exception("CLN__STD.NTSSetParam: i valori non sono stati impostati per la costante '" & nTabe.ToString & "'")

                ' Nine-digit limits.
                Case CLN__STD.TipoTabella.TABPROG                                                               'Codice tabella del progetto (controlling)
                    strFormatNum = "0"
                    nMaxLen = 9
                    dMinNum = 0
                    dMaxNum = 999999999
                    strPrgZoom = "ZOOMTABPROG"

                ' TABPRVE and TABPROT throw.
                Case CLN__STD.TipoTabella.TABPRVE                                                               'Codice tabella della provenienza
                    Throw New Exception("CLN__STD.NTSSetParam: i valori non sono stati impostati per la costante '" & nTabe.ToString & "'")

                Case CLN__STD.TipoTabella.TABPROT                                                               'Codice tabella del protocollo titolo
                    Throw New Exception("CLN__STD.NTSSetParam: i valori non sono stati impostati per la costante '" & nTabe.ToString & "'")

                ' Eight characters, length and zoom only.
                Case CLN__STD.TipoTabella.TABPUCE                                                               'Codice tabella della pulitura cernita
                    nMaxLen = 8
                    strPrgZoom = "ZOOMTABPUCE"

                ' TABPUNC throws.
                Case CLN__STD.TipoTabella.TABPUNC                                                               'Codice tabella della produzione (reparto cernita)
                    Throw New Exception("CLN__STD.NTSSetParam: i valori non sono stati impostati per la costante '" & nTabe.ToString & "'")

                ' Three-digit limits.
                Case CLN__STD.TipoTabella.TABRAGG                                                               'Codice tabella del raggruppamento (cernita)
                    strFormatNum = "0"
                    nMaxLen = 3
                    dMinNum = 0
                    dMaxNum = 999
                    strPrgZoom = "ZOOMTABRAGG"

                ' TABRECA, TABRIES, TABRIFC and TABRIFE all throw.
                Case CLN__STD.TipoTabella.TABRECA                                                               'Codice tabella della recapito
                    Throw New Exception("CLN__STD.NTSSetParam: i valori non sono stati impostati per la costante '" & nTabe.ToString & "'")

                Case CLN__STD.TipoTabella.TABRIES                                                               'Codice tabella risorse "economiche"
                    Throw New Exception("CLN__STD.NTSSetParam: i valori non sono stati impostati per la costante '" & nTabe.ToString & "'")

                Case CLN__STD.TipoTabella.TABRIFC                                                               'Codice tabella riferimento
                    Throw New Exception("CLN__STD.NTSSetParam: i valori non sono stati impostati per la costante '" & nTabe.ToString & "'")

                Case CLN__STD.TipoTabella.TABRIFE                                                               'Codice tabella riferimenti clienti/fornitori
                    Throw New Exception("CLN__STD.NTSSetParam: i valori non sono stati impostati per la costante '" & nTabe.ToString & "'")

                ' Three-digit limits.
                Case CLN__STD.TipoTabella.TABREPA                                                               'Codice tabella repari
                    strFormatNum = "0"
                    nMaxLen = 3
                    dMinNum = 0
                    dMaxNum = 999
                    strPrgZoom = "ZOOMTABREPA"

                ' TABRLNE, TABRITE, TABRMER and TABRIFO throw.
                Case CLN__STD.TipoTabella.TABRLNE                                                               'Codice tabella della rilevazione numero gomme
                    Throw New Exception("CLN__STD.NTSSetParam: i valori non sono stati impostati per la costante '" & nTabe.ToString & "'")

                Case CLN__STD.TipoTabella.TABRITE                                                               'Codice tabella ritegno
                    Throw New Exception("CLN__STD.NTSSetParam: i valori non sono stati impostati per la costante '" & nTabe.ToString & "'")

                Case CLN__STD.TipoTabella.TABRMER                                                               'Codice tabella CMI responsabile merce
                    Throw New Exception("CLN__STD.NTSSetParam: i valori non sono stati impostati per la costante '" & nTabe.ToString & "'")

                Case CLN__STD.TipoTabella.TABRIFO                                                               'Codice tabella riferimento offerte
                    Throw New Exception("CLN__STD.NTSSetParam: i valori non sono stati impostati per la costante '" & nTabe.ToString & "'")

                ' Three-digit limits.
                Case CLN__STD.TipoTabella.TABRSTA                                                               'Codice tabella tipo risorse
                    strFormatNum = "0"
                    nMaxLen = 3
                    dMinNum = 0
                    dMaxNum = 999
                    strPrgZoom = "ZOOMTABRSTA"

                ' Four-digit limits.
                Case CLN__STD.TipoTabella.TABRTAC                                                               'Codice tabella raggruppamento tipi contratto
                    strFormatNum = "0"
                    nMaxLen = 4
                    dMinNum = 0
                    dMaxNum = 9999
                    strPrgZoom = "ZOOMTABRTAC"

                ' Four characters, length and zoom only.
                Case CLN__STD.TipoTabella.TABRUAZ                                                               'Codice tabella del ruolo aziendale
                    nMaxLen = 4
                    strPrgZoom = "ZOOMTABRUAZ"

                ' TABSALE and TABSCAP throw.
                Case CLN__STD.TipoTabella.TABSALE                                                               'Codice tabella del sale (provenienza legname)
                    Throw New Exception("CLN__STD.NTSSetParam: i valori non sono stati impostati per la costante '" & nTabe.ToString & "'")

                Case CLN__STD.TipoTabella.TABSCAP                                                               'Codice tabella della scarto a piede
                    Throw New Exception("CLN__STD.NTSSetParam: i valori non sono stati impostati per la costante '" & nTabe.ToString & "'")

                ' Five digits, 0..99999.
                Case CLN__STD.TipoTabella.TABSETA                                                               'Codice tabella delle statistiche
                    strFormatNum = "0"
                    nMaxLen = 5
                    dMinNum = 0
                    dMaxNum = 99999
                    strPrgZoom = "ZOOMTABSETA"

                ' Three-digit limits.
                Case CLN__STD.TipoTabella.TABSTTI                                                               'Codice tabella setto - titolo
                    strFormatNum = "0"
                    nMaxLen = 3
                    dMinNum = 0
                    dMaxNum = 999
                    strPrgZoom = "ZOOMTABSETT"

                ' Four-digit limits.
                Case CLN__STD.TipoTabella.TABSGME                                                               'Codice tabella dei segmenti del mercato
                    strFormatNum = "0"
                    nMaxLen = 4
                    dMinNum = 0
                    dMaxNum = 9999
                    strPrgZoom = "ZOOMTABSGME"

                ' Four-digit limits.
                Case CLN__STD.TipoTabella.TABSISO                                                               'Codice tabella categoria sottosottoconti
                    strFormatNum = "0"
                    nMaxLen = 4
                    dMinNum = 0
                    dMaxNum = 9999
                    strPrgZoom = "ZOOMTABSISO"

                ' Four-digit limits with an empty zoom name.
                Case CLN__STD.TipoTabella.TABSMID                                                               'Codice tabella schema distinta di riordino
                    strFormatNum = "0"
                    nMaxLen = 4
                    dMinNum = 0
                    dMaxNum = 9999
                    strPrgZoom = ""

                ' TABSCRI and TABSPPG throw.
                Case CLN__STD.TipoTabella.TABSCRI                                                               'Codice tabella classificazione codici tumefazioni/screpolature
                    Throw New Exception("CLN__STD.NTSSetParam: i valori non sono stati impostati per la costante '" & nTabe.ToString & "'")

                Case CLN__STD.TipoTabella.TABSPPG                                                               'Codice tabella spese e proventi (commesse)
                    Throw New Exception("CLN__STD.NTSSetParam: i valori non sono stati impostati per la costante '" & nTabe.ToString & "'")

                ' Six characters, length and zoom only.
                Case CLN__STD.TipoTabella.TABSPCE                                                               'Codice tabella spcifiche
                    nMaxLen = 6
                    strPrgZoom = "ZOOMTABSPCE"

                ' TABSRUO, TABSRVA and TABSSOL throw.
                Case CLN__STD.TipoTabella.TABSRUO                                                               'Codice tabella socrezzera magazzino
                    Throw New Exception("CLN__STD.NTSSetParam: i valori non sono stati impostati per la costante '" & nTabe.ToString & "'")

                Case CLN__STD.TipoTabella.TABSRVA                                                               'Codice tabella della valorizzazione della sgorbia
                    Throw New Exception("CLN__STD.NTSSetParam: i valori non sono stati impostati per la costante '" & nTabe.ToString & "'")

                Case CLN__STD.TipoTabella.TABSSOL                                                               'Codice tabella spese di solleciti
                    Throw New Exception("CLN__STD.NTSSetParam: i valori non sono stati impostati per la costante '" & nTabe.ToString & "'")

                ' Four-digit limits.
                Case CLN__STD.TipoTabella.TABSTAG                                                               'Codice tabella stagionatura
                    strFormatNum = "0"
                    nMaxLen = 4
                    dMinNum = 0
                    dMaxNum = 9999
                    strPrgZoom = "ZOOMTABSTAG"

                ' Three characters, length and zoom only.
                Case CLN__STD.TipoTabella.TABSTAT                                                               'Codice tabella variazione movimenti prestazioni
                    nMaxLen = 3
                    strPrgZoom = "ZOOMTABSTAT"

                ' TABSTRI throws.
                Case CLN__STD.TipoTabella.TABSTRI                                                               'Codice tabella del primo livello di suddivisione di tipo di rischio campi
                    Throw New Exception("CLN__STD.NTSSetParam: i valori non sono stati impostati per la costante '" & nTabe.ToString & "'")

                ' Four-digit limits.
                Case CLN__STD.TipoTabella.TABSTSO                                                               'Codice tabella della pista lastre
                    strFormatNum = "0"
                    nMaxLen = 4
                    dMinNum = 0
                    dMaxNum = 9999
                    strPrgZoom = "ZOOMTABSTSO"

                ' Three-digit limits.
                Case CLN__STD.TipoTabella.TABSTUD                                                               'Codice tabella degli studi di fattibilità
                    strFormatNum = "0"
                    nMaxLen = 3
                    dMinNum = 0
                    dMaxNum = 999
                    strPrgZoom = "ZOOMTABSTUD"

                ' Four-digit limits.
                Case CLN__STD.TipoTabella.TABTACO                                                               'Codice tabella dei tipi contratto
                    strFormatNum = "0"
                    nMaxLen = 4
                    dMinNum = 0
                    dMaxNum = 9999
                    strPrgZoom = "ZOOMTABTACO"

                ' One character, length and zoom only.
                Case CLN__STD.TipoTabella.TABTACQ                                                               'Tabella Tipo Accoglimento Qualità
                    nMaxLen = 1
                    strPrgZoom = "ZOOMTABTACQ"

                ' Four-digit limits.
                Case CLN__STD.TipoTabella.TABTAGL                                                               'Tabella tagli - panconcelli
                    strFormatNum = "0"
                    nMaxLen = 4
                    dMinNum = 0
                    dMaxNum = 9999
                    strPrgZoom = "ZOOMTABTAGL"

                ' Four characters, length and zoom only.
                Case CLN__STD.TipoTabella.TABTCOM                                                               'Codice tabella telecomando
                    nMaxLen = 4
                    strPrgZoom = "ZOOMTABTCOM"

                ' Four-digit limits.
                Case CLN__STD.TipoTabella.TABTCON                                                               'Codice tabella delle classificazioni dei tipi contratto
                    strFormatNum = "0"
                    nMaxLen = 4
                    dMinNum = 0
                    dMaxNum = 9999
                    strPrgZoom = "ZOOMTABTCON"

                ' Three-digit limits.
                Case CLN__STD.TipoTabella.TABTDIF                                                               'Codice tabella tipi materiali differenziati
                    strFormatNum = "0"
                    nMaxLen = 3
                    dMinNum = 0
                    dMaxNum = 999
                    strPrgZoom = "ZOOMTABTDIF"

                ' TABTIC2 throws.
                Case CLN__STD.TipoTabella.TABTIC2                                                               'Codice tabella t.i.c.2
                    Throw New Exception("CLN__STD.NTSSetParam: i valori non sono stati impostati per la costante '" & nTabe.ToString & "'")

                ' Three-digit limits.
                Case CLN__STD.TipoTabella.TABTIMP                                                               'Codice tabella tipi imballo per trasferimento committente
                    strFormatNum = "0"
                    nMaxLen = 3
                    dMinNum = 0
                    dMaxNum = 999
                    strPrgZoom = "ZOOMTABTIMP"

                ' Three-digit limits.
                Case CLN__STD.TipoTabella.TABTIPA                                                               'Codice tabella dei tipi di aree fonti
                    strFormatNum = "0"
                    nMaxLen = 3
                    dMinNum = 0
                    dMaxNum = 999
                    strPrgZoom = "ZOOMTABTIPA"

                ' TABTIPO, TABTISL and TABTMGA throw.
                Case CLN__STD.TipoTabella.TABTIPO                                                               'Codice tabella dei tipo di prestazioni
                    Throw New Exception("CLN__STD.NTSSetParam: i valori non sono stati impostati per la costante '" & nTabe.ToString & "'")

                Case CLN__STD.TipoTabella.TABTISL                                                               'Codice tabella tipo di sollecito
                    Throw New Exception("CLN__STD.NTSSetParam: i valori non sono stati impostati per la costante '" & nTabe.ToString & "'")

                Case CLN__STD.TipoTabella.TABTMGA                                                               'Codice tabella tramvie
                    Throw New Exception("CLN__STD.NTSSetParam: i valori non sono stati impostati per la costante '" & nTabe.ToString & "'")

                ' Four-digit limits.
                Case CLN__STD.TipoTabella.TABTOPP                                                               'Codice tabella della Configurazione Parametri Personalizzati
                    strFormatNum = "0"
                    nMaxLen = 4
                    dMinNum = 0
                    dMaxNum = 9999
                    strPrgZoom = "ZOOMTABTOPP"

                ' TABTOPR and TABTPBF throw.
                Case CLN__STD.TipoTabella.TABTOPR                                                               'Codice tabella dei topi reali
                    Throw New Exception("CLN__STD.NTSSetParam: i valori non sono stati impostati per la costante '" & nTabe.ToString & "'")

                Case CLN__STD.TipoTabella.TABTPBF                                                               'Codice tabella parti ad impegno fisico
                    Throw New Exception("CLN__STD.NTSSetParam: i valori non sono stati impostati per la costante '" & nTabe.ToString & "'")

                ' Four-digit limits.
                Case CLN__STD.TipoTabella.TABTSET                                                               'Codice tabella settore
                    strFormatNum = "0"
                    nMaxLen = 4
                    dMinNum = 0
                    dMaxNum = 9999
                    strPrgZoom = "ZOOMTABTPBF"

                ' Four-digit limits.
                Case CLN__STD.TipoTabella.TABTPCO                                                               'Codice tabella tipi conferimento
                    strFormatNum = "0"
                    nMaxLen = 4
                    dMinNum = 0
                    dMaxNum = 9999
                    strPrgZoom = "ZOOMTABTPCO"

                ' Three-digit limits.
                Case CLN__STD.TipoTabella.TABTPCE                                                               'Codice tabella tipo certificazione
                    strFormatNum = "0"
                    nMaxLen = 3
                    dMinNum = 0
                    dMaxNum = 999
                    strPrgZoom = "ZOOMTABTPCE"

                ' TABTPDO throws.
                Case CLN__STD.TipoTabella.TABTPDO                                                               'Codice tabella dei tipi di documento
                    Throw New Exception("CLN__STD.NTSSetParam: i valori non sono stati impostati per la costante '" & nTabe.ToString & "'")

                ' Bounds 0..999 are written but strFormatNum is not, so the format returned is
                ' whatever the caller passed in.
                Case CLN__STD.TipoTabella.TABTPMO                                                               'Codice tabella classe tipo mobilita'
                    nMaxLen = 3
                    dMinNum = 0
                    dMaxNum = 999
                    strPrgZoom = "ZOOMTABTPMO"

                ' Four characters, length and zoom only.
                Case CLN__STD.TipoTabella.TABTPRO                                                               'Codice tabella delle provenienze
                    nMaxLen = 4
                    strPrgZoom = "ZOOMTABTPRO"

                ' TABTPSC throws.
                Case CLN__STD.TipoTabella.TABTPSC                                                               'Codice tabella delle provenienze (per certificazione)
                    Throw New Exception("CLN__STD.NTSSetParam: i valori non sono stati impostati per la costante '" & nTabe.ToString & "'")

                ' Like TABTPMO, writes bounds 0..999 and leaves strFormatNum unchanged.
                Case CLN__STD.TipoTabella.TABTPSQ                                                               'Codice tabella parametri vendita squadre
                    nMaxLen = 3
                    dMinNum = 0
                    dMaxNum = 999
                    strPrgZoom = "ZOOMTABTPSQ"

                ' TABTPSM throws.
                Case CLN__STD.TipoTabella.TABTPSM                                                               'Codice tabella dei tetti produzione massima (capacità produttiva)
                    Throw New Exception("CLN__STD.NTSSetParam: i valori non sono stati impostati per la costante '" & nTabe.ToString & "'")

                ' Four characters, length and zoom only.
                Case CLN__STD.TipoTabella.TABTRIB                                                               'Codice tabella classe di tributo
                    nMaxLen = 4
                    strPrgZoom = "ZOOMTABTRIB"

                ' Three-digit limits.
                Case CLN__STD.TipoTabella.TABTRIC                                                               'Codice tabella tipi caratteristici
                    strFormatNum = "0"
                    nMaxLen = 3
                    dMinNum = 0
                    dMaxNum = 999
                    strPrgZoom = "ZOOMTABTRIC"

                ' Four-digit limits.
                Case CLN__STD.TipoTabella.TABTSCA                                                               'Codice tabella termine scarico imballo
                    strFormatNum = "0"
                    nMaxLen = 4
                    dMinNum = 0
                    dMaxNum = 9999
                    strPrgZoom = "ZOOMTABTSCA"

                ' Four-digit limits.
                Case CLN__STD.TipoTabella.TABTTAS                                                               'Codice tabella dell'area tagli assi
                    strFormatNum = "0"
                    nMaxLen = 4
                    dMinNum = 0
                    dMaxNum = 9999
                    strPrgZoom = "ZOOMTABTTAS"

                ' TABTTRA throws.
                Case CLN__STD.TipoTabella.TABTTRA                                                               'Codice tabella della trave
                    Throw New Exception("CLN__STD.NTSSetParam: i valori non sono stati impostati per la costante '" & nTabe.ToString & "'")

                ' Three characters, length and zoom only.
                Case CLN__STD.TipoTabella.TABUMIS                                                               'Codice tabella delle unità di misura
                    nMaxLen = 3
                    strPrgZoom = "ZOOMTABUMIS"

                ' TABUNAB throws.
                Case CLN__STD.TipoTabella.TABUNAB                                                               'Codice tabella della UNIABI
                    Throw New Exception("CLN__STD.NTSSetParam: i valori non sono stati impostati per la costante '" & nTabe.ToString & "'")

                ' Nine-digit limits.
                Case CLN__STD.TipoTabella.TABUSAT                                                               'Codice tabella delle unità- produttive (eonomeia aziendale)
                    strFormatNum = "0"
                    nMaxLen = 9
                    dMinNum = 0
                    dMaxNum = 999999999
                    strPrgZoom = "ZOOMTABUSAT"

                ' Three-digit limits.
                Case CLN__STD.TipoTabella.TABVALF                                                               'Codice tabella valido fino al
                    strFormatNum = "0"
                    nMaxLen = 3
                    dMinNum = 0
                    dMaxNum = 999
                    strPrgZoom = "ZOOMTABVALF"

                ' Three-digit limits.
                Case CLN__STD.TipoTabella.TABVALU                                                               'Codice tabella della velatura
                    strFormatNum = "0"
                    nMaxLen = 3
                    dMinNum = 0
                    dMaxNum = 999
                    strPrgZoom = "ZOOMTABVALU"

                ' TABVCGR throws.
                Case CLN__STD.TipoTabella.TABVCGR                                                               'Codice tabella delle velature
                    Throw New Exception("CLN__STD.NTSSetParam: i valori non sono stati impostati per la costante '" & nTabe.ToString & "'")

                ' Six characters. The format is cleared, not left alone, while dMinNum and dMaxNum
                ' are not written.
                Case CLN__STD.TipoTabella.TABVARI                                                               'Codice tabella profili provenienze
                    ' Assigning an empty format, unlike the length-only cases, means a format left
                    ' over from an earlier call on the same variable does not carry into this
                    ' result.
                    strFormatNum = ""
                    nMaxLen = 6
                    strPrgZoom = "ZOOMTABVARI"

                ' Four-digit limits.
                Case CLN__STD.TipoTabella.TABVETT                                                               'Codice tabella vettori
                    strFormatNum = "0"
                    nMaxLen = 4
                    dMinNum = 0
                    dMaxNum = 9999
                    strPrgZoom = "ZOOMTABVETT"

                ' Eighteen characters, length and zoom only, the same length as TABCTAS.
                Case CLN__STD.TipoTabella.TABVPAR                                                               'Codice tabella vettori parametri clienti/fornitori
                    nMaxLen = 18
                    strPrgZoom = "ZOOMTABVPAR"

                ' Three-digit limits.
                Case CLN__STD.TipoTabella.TABZONE                                                               'Codice tabella zone
                    strFormatNum = "0"
                    nMaxLen = 3
                    dMinNum = 0
                    dMaxNum = 999
                    strPrgZoom = "ZOOMTABZONE"

                ' Five characters, length and zoom only.
                Case CLN__STD.TipoTabella.COMUNI
                    nMaxLen = 5
                    strPrgZoom = "ZOOMCOMUNI"

                ' Four-digit limits.
                Case CLN__STD.TipoTabella.TABQPRO
                    strFormatNum = "0"
                    nMaxLen = 4
                    dMinNum = 0
                    dMaxNum = 9999
                    strPrgZoom = "ZOOMTABQPRO"
                ' Nine-digit limits. The case starts straight after TABQPRO with no blank line,
                ' which does not affect matching.
                Case CLN__STD.TipoTabella.ANACESP
                    strFormatNum = "0"
                    nMaxLen = 9
                    dMinNum = 0
                    dMaxNum = 999999999
                    strPrgZoom = "ZOOMANACESP"

                ' Nine-digit limits.
                Case CLN__STD.TipoTabella.D7PERCIP
                    strFormatNum = "0"
                    nMaxLen = 9
                    dMinNum = 0
                    dMaxNum = 999999999
                    strPrgZoom = "ZOOMD7PERCIP"
                ' Takes its length from CodartMaxLen, like CODART, but also clears strFormatNum,
                ' which CODART leaves untouched.
                Case CLN__STD.TipoTabella.DistBas
                    strFormatNum = ""
                    nMaxLen = CodartMaxLen
                    strPrgZoom = "ZOOMDISTBAS"
                ' Opportun, Tipi_Alert, TabProc and TabStab all give the nine-digit limits and
                ' differ only in zoom name.
                Case CLN__STD.TipoTabella.Opportun
                    strFormatNum = "0"
                    nMaxLen = 9
                    dMinNum = 0
                    dMaxNum = 999999999
                    strPrgZoom = "ZOOMOPPORTUN"
                Case CLN__STD.TipoTabella.Tipi_Alert
                    strFormatNum = "0"
                    nMaxLen = 9
                    dMinNum = 0
                    dMaxNum = 999999999
                    strPrgZoom = "ZOOMTIPIALERT"
                Case CLN__STD.TipoTabella.TabProc
                    strFormatNum = "0"
                    nMaxLen = 9
                    dMinNum = 0
                    dMaxNum = 999999999
                    strPrgZoom = "ZOOMTABPROC"
                Case CLN__STD.TipoTabella.TabStab
                    strFormatNum = "0"
                    nMaxLen = 9
                    dMinNum = 0
                    dMaxNum = 999999999
                    strPrgZoom = "ZOOMTABSTAB"

                ' Nine-digit limits.
                Case CLN__STD.TipoTabella.GRLO ' Gruppi Logistici
                    strFormatNum = "0"
                    nMaxLen = 9
                    dMinNum = 0
                    dMaxNum = 999999999
                    strPrgZoom = "ZOOMTABGRLO"

                ' Nine-digit limits.
                Case CLN__STD.TipoTabella.CRAct ' Categoria Attività CRm
                    strFormatNum = "0"
                    nMaxLen = 9
                    dMinNum = 0
                    dMaxNum = 999999999
                    strPrgZoom = "ZOOMCRACT"

                ' The only case whose maximum has ten digits. Its length is not a literal but
                ' comes from tabcommess.
                Case CLN__STD.TipoTabella.CRMess
                    strFormatNum = "0"
                    ' tabcommess is read when the call runs; TabMisc below reads the same value,
                    ' so both lengths move together.
                    nMaxLen = tabcommess
                    dMinNum = 0
                    ' The D suffix makes this a Decimal literal, matching dMaxNum. Ten nines is
                    ' above the Integer maximum of 2,147,483,647, so it could not be written as a
                    ' plain Integer literal.
                    dMaxNum = 9999999999D
                    strPrgZoom = "ZOOMCHIAMATE"

                ' Four-digit limits.
                Case CLN__STD.TipoTabella.TABVPRO
                    strFormatNum = "0"
                    nMaxLen = 4
                    dMinNum = 0
                    dMaxNum = 9999
                    strPrgZoom = "ZOOMPROFIL"
                ' Thirty characters, the largest literal length here. The format and zoom name are
                ' both set to empty strings, and the bounds are left unwritten.
                Case CLN__STD.TipoTabella.ProcaG
                    strFormatNum = ""
                    nMaxLen = 30
                    strPrgZoom = ""
                ' Nine-digit limits.
                Case CLN__STD.TipoTabella.ProceduG
                    strFormatNum = "0"
                    nMaxLen = 9
                    dMinNum = 0
                    dMaxNum = 999999999
                    strPrgZoom = "ZOOMPROCED"
                ' Length from tabcommess, with no format or range.
                Case CLN__STD.TipoTabella.TabMisc
                    nMaxLen = tabcommess
                    strPrgZoom = "ZOOMTABELLE"
                ' Length from tabanagca, shared with TABANAGCA, TABPCON, TABDICA and TABDICV.
                Case CLN__STD.TipoTabella.TABPCCA
                    nMaxLen = tabanagca
                    strPrgZoom = "ZOOMTABPCCA"

                ' Two digits, 0..99. Unlike TABAGRU near the top, this constant returns limits
                ' instead of throwing.
                Case CLN__STD.TipoTabella.TABAGRU2
                    strFormatNum = "0"
                    nMaxLen = 2
                    dMinNum = 0
                    dMaxNum = 99
                    strPrgZoom = "ZOOMTABGRU2"
                ' Three-digit limits.
                Case CLN__STD.TipoTabella.TABAVER2
                    strFormatNum = "0"
                    nMaxLen = 3
                    dMinNum = 0
                    dMaxNum = 999
                    strPrgZoom = "ZOOMTABCLC2"
                ' Five-digit limits with an empty zoom name.
                Case CLN__STD.TipoTabella.TABTPAR
                    strFormatNum = "0"
                    nMaxLen = 5
                    dMinNum = 0
                    dMaxNum = 99999
                    strPrgZoom = ""
                ' Nine-digit limits, the same values as the ANAGCA case near the top with a
                ' different zoom name.
                Case CLN__STD.TipoTabella.ANAGRCA 'Rubrica anagrafiche attività
                    strFormatNum = "0"
                    nMaxLen = 9
                    dMinNum = 0
                    dMaxNum = 999999999
                    strPrgZoom = "ZOOMANAGCA2"
                ' TABDICA and TABDICV both read tabanagca for their length and write no format or
                ' range.
                Case CLN__STD.TipoTabella.TABDICA
                    nMaxLen = tabanagca
                    strPrgZoom = "ZOOMTABDICA"

                Case CLN__STD.TipoTabella.TABDICV
                    nMaxLen = tabanagca
                    strPrgZoom = "ZOOMTABDICV"
                ' Four-digit limits.
                Case CLN__STD.TipoTabella.TABTCDC
                    strFormatNum = "0"
                    nMaxLen = 4
                    dMinNum = 0
                    dMaxNum = 9999
                    strPrgZoom = "ZOOMTABTCDC"
                ' Four-digit limits.
                Case CLN__STD.TipoTabella.TABCACA
                    strFormatNum = "0"
                    nMaxLen = 4
                    dMinNum = 0
                    dMaxNum = 9999
                    strPrgZoom = "ZOOMTABCACA"
                ' Nine characters, length and zoom only.
                Case CLN__STD.TipoTabella.TABVOCA
                    nMaxLen = 9
                    strPrgZoom = "ZOOMTABVOCA"
                ' Three-digit limits.
                Case CLN__STD.TipoTabella.TABSCBG
                    strFormatNum = "0"
                    nMaxLen = 3
                    dMinNum = 0
                    dMaxNum = 999
                    strPrgZoom = "ZOOMTABSCBG"
                ' TABESCG, TABDIVI, TABSCEN and TABTCEX all give four-digit limits.
                Case CLN__STD.TipoTabella.TABESCG
                    strFormatNum = "0"
                    nMaxLen = 4
                    dMinNum = 0
                    dMaxNum = 9999
                    strPrgZoom = "ZOOMTABESCG"
                Case CLN__STD.TipoTabella.TABDIVI
                    strFormatNum = "0"
                    nMaxLen = 4
                    dMinNum = 0
                    dMaxNum = 9999
                    strPrgZoom = "ZOOMTABDIVI"
                Case CLN__STD.TipoTabella.TABSCEN
                    strFormatNum = "0"
                    nMaxLen = 4
                    dMinNum = 0
                    dMaxNum = 9999
                    strPrgZoom = "ZOOMTABSCEN"
                Case CLN__STD.TipoTabella.TABTCEX
                    strFormatNum = "0"
                    nMaxLen = 4
                    dMinNum = 0
                    dMaxNum = 9999
                    strPrgZoom = "ZOOMTABTCEX"
                ' Eight digits: nMaxLen 8 pairs with a maximum of 10^8 − 1 = 99999999.
                Case CLN__STD.TipoTabella.CampiDimensioni
                    strFormatNum = "0"
                    nMaxLen = 8
                    dMinNum = 0
                    dMaxNum = 99999999
                    strPrgZoom = "ZOOMCAMPIDIMENSIONI"
                ' Nine-digit limits.
                Case CLN__STD.TipoTabella.TABRERE
                    strFormatNum = "0"
                    nMaxLen = 9
                    dMinNum = 0
                    dMaxNum = 999999999
                    strPrgZoom = "ZOOMTABRERE"
                ' Length from tabacmi, read when the call runs. The TABACMI case near the top uses
                ' the literal 4 instead.
                Case CLN__STD.TipoTabella.RepoCo
                    nMaxLen = tabacmi
                    strPrgZoom = "ZOOMTABREPC"
                ' Six digits, 0..999999.
                Case CLN__STD.TipoTabella.SEZD
                    strFormatNum = "0"
                    nMaxLen = 6
                    dMinNum = 0
                    dMaxNum = 999999
                    strPrgZoom = "ZOOMTABSEZD"
                ' Five digits, 0..99999.
                Case CLN__STD.TipoTabella.REEC
                    strFormatNum = "0"
                    nMaxLen = 5
                    dMinNum = 0
                    dMaxNum = 99999
                    strPrgZoom = "ZOOMTABREEC"
                ' REPR, RECP and RETT share nine-digit limits.
                Case CLN__STD.TipoTabella.REPR
                    strFormatNum = "0"
                    nMaxLen = 9
                    dMinNum = 0
                    dMaxNum = 999999999
                    strPrgZoom = "ZOOMTABREPR"
                Case CLN__STD.TipoTabella.RECP
                    strFormatNum = "0"
                    nMaxLen = 9
                    dMinNum = 0
                    dMaxNum = 999999999
                    strPrgZoom = "ZOOMTABRECP"
                Case CLN__STD.TipoTabella.RETT
                    strFormatNum = "0"
                    nMaxLen = 9
                    dMinNum = 0
                    dMaxNum = 999999999
                    strPrgZoom = "ZOOMTABRETT"
                ' TSLA, TabChi, STPG and NAUT all give four-digit limits.
                Case CLN__STD.TipoTabella.TSLA
                    strFormatNum = "0"
                    nMaxLen = 4
                    dMinNum = 0
                    dMaxNum = 9999
                    strPrgZoom = "ZOOMTABTSLA"
                Case CLN__STD.TipoTabella.TabChi
                    strFormatNum = "0"
                    nMaxLen = 4
                    dMinNum = 0
                    dMaxNum = 9999
                    strPrgZoom = "ZOOMTABTCHI"
                Case CLN__STD.TipoTabella.STPG
                    strFormatNum = "0"
                    nMaxLen = 4
                    dMinNum = 0
                    dMaxNum = 9999
                    strPrgZoom = "ZOOMTABSTPG"
                Case CLN__STD.TipoTabella.NAUT
                    strFormatNum = "0"
                    nMaxLen = 4
                    dMinNum = 0
                    dMaxNum = 9999
                    strPrgZoom = "ZOOMTABNAUT"
                ' Nine-digit limits.
                Case CLN__STD.TipoTabella.PROB
                    strFormatNum = "0"
                    nMaxLen = 9
                    dMinNum = 0
                    dMaxNum = 999999999
                    strPrgZoom = "ZOOMTABPROB"

                ' TabEsone and MODI both write a one-character length and a zoom name only.
                Case CLN__STD.TipoTabella.TabEsone
                    nMaxLen = 1
                    strPrgZoom = "ZOOMTABEROG"
                Case CLN__STD.TipoTabella.MODI
                    nMaxLen = 1
                    strPrgZoom = "ZOOMTABMODI"
                ' Unlike ProcaG, this constant gets nine-digit numeric limits.
                Case CLN__STD.TipoTabella.ProcaGConfig
                    strFormatNum = "0"
                    nMaxLen = 9
                    dMinNum = 0
                    dMaxNum = 999999999
                    strPrgZoom = "ZOOMPROCEDCONFIG"
                ' TABVFGR (2) and TABVFDE (4) are length-and-zoom-only entries.
                Case CLN__STD.TipoTabella.TABVFGR
                    nMaxLen = 2
                    strPrgZoom = "ZOOMTABVFGR"
                Case CLN__STD.TipoTabella.TABVFDE
                    nMaxLen = 4
                    strPrgZoom = "ZOOMTABVFDE"
                ' Length from CodartMaxLen, shared with CODART and DistBas.
                Case CLN__STD.TipoTabella.RETAILARTICO
                    nMaxLen = CodartMaxLen
                    strPrgZoom = "ZOOMRETAILARTICO"
                Case CLN__STD.TipoTabella.RETAILANAGRA
                    strFormatNum = "0"
                    nMaxLen = 0
                    dMinNum = 0
                    dMaxNum = 999999999
                    strPrgZoom = "ZOOMRETAILANAGRA"
                ' TABLOTX, CALOP, SEAT and STCO share four-digit limits.
                Case CLN__STD.TipoTabella.TABLOTX
                    strFormatNum = "0"
                    nMaxLen = 4
                    dMinNum = 0
                    dMaxNum = 9999
                    strPrgZoom = "ZOOMTABLOTX"
                Case CLN__STD.TipoTabella.CALOP
                    strFormatNum = "0"
                    nMaxLen = 4
                    dMinNum = 0
                    dMaxNum = 9999
                    strPrgZoom = "ZOOMCALOP"
                Case CLN__STD.TipoTabella.SEAT
                    strFormatNum = "0"
                    nMaxLen = 4
                    dMinNum = 0
                    dMaxNum = 9999
                    strPrgZoom = "ZOOMTABSEAT"
                Case CLN__STD.TipoTabella.STCO
                    strFormatNum = "0"
                    nMaxLen = 4
                    dMinNum = 0
                    dMaxNum = 9999
                    strPrgZoom = "ZOOMTABSTCO"
                ' Nine-digit limits.
                Case CLN__STD.TipoTabella.CONTATTI
                    strFormatNum = "0"
                    nMaxLen = 9
                    dMinNum = 0
                    dMaxNum = 999999999
                    strPrgZoom = "ZOOMCONTATTI"
                Case CLN__STD.TipoTabella.MODRICH
                    strFormatNum = "0"
                    nMaxLen = 9
                    dMinNum = 0
                    dMaxNum = 9999
                    strPrgZoom = "ZOOMMODRICH"
                ' Five digits, 0..99999.
                Case CLN__STD.TipoTabella.CPOS
                    strFormatNum = "0"
                    nMaxLen = 5
                    dMinNum = 0
                    dMaxNum = 99999
                    strPrgZoom = "ZOOMTABCPOS"
                ' SOEC and TECN give four-digit limits.
                Case CLN__STD.TipoTabella.SOEC
                    strFormatNum = "0"
                    nMaxLen = 4
                    dMinNum = 0
                    dMaxNum = 9999
                    strPrgZoom = "ZOOMTABSOEC"
                Case CLN__STD.TipoTabella.TECN
                    strFormatNum = "0"
                    nMaxLen = 4
                    dMinNum = 0
                    dMaxNum = 9999
                    strPrgZoom = "ZOOMTABTECN"
                ' Any nTabe matching no case lands here, including integers that are not
                ' TipoTabella members at all. For example, an unknown code 12345 produces a
                ' message ending in '12345', which the Catch then wraps.
                Case Else
                    Throw New Exception("CLN__STD.NTSSetParam: i valori non sono stati impostati per la costante '" & nTabe.ToString & "'")
            End Select

        Catch ex As Exception
            ' Every exception, including the "values not set" ones thrown above, is replaced by a
            ' new Exception built only from the original message. The new exception does not carry
            ' the original as its InnerException, so the original stack trace and type are not
            ' passed on to the caller.
            Throw New Exception("BN__STD - NTSSetParam: errore " & ex.Message)

        End Try

    End Sub

End Class
