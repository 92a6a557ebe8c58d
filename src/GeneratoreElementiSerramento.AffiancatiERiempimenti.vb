Imports System.Drawing

Partial Public Class GeneratoreElementiSerramento

    'Struttura..............................................................................................
    Private Sub AggiungiZoccolo(aff As Affiancato, luce As Luce, ordinamentoPerDisegno As Integer)

        _serPrincipale.getSerramento().getGestore().getDataManager().refreshObjectsProperties(aff)
        aff.listaElementiPerIlDisegno.Clear()

        ' Only a bottom-positioned add-on can be a base. Any other position throws.
        If aff.posizione <> "INF" Then
            Throw New System.Exception("erore in 'AggiungiZoccolo' : caso non previsto")
        End If

        Dim bordoInterno As Bordo = luce.getBordoInterno()
        Dim laiINF As Integer = bordoInterno.getIndiceDelLato_by_Posizione("INF")
        Dim TrattoINF As Bordo.TrattoDiBordo = bordoInterno.getVertice(laiINF).TrattoDiBordo

        ' The bottom add-on overlaps when it is not an added element, or when it is added but
        ' its bottom stretch affects the outer border.
        Dim Sormontare As Boolean = Not aff.isAffiancatoAggiunto()
        If Sormontare = False Then
            Sormontare = bordoInterno.getVertice(laiINF).TrattoDiBordo.IncideSuBordoEsterno()
        End If

        Dim sormonto As Decimal = 0
        Dim rializoZoccolo As Decimal = 0
        ' Exactly one of the raise and the overlap is taken. The raise comes from the frame
        ' parameter and the overlap from the add-on itself.
        If Sormontare = True Then
            'l'affiancato è applicato all'esterno e quindi può o meno incideva sul bordo
            rializoZoccolo = aff.getParentTelaio().getParametroCostruttivo_DEC("PAR_RIALZO_PER_SOGLIA")
        Else
            'l'affiancato è applicato all'ESTERNO e quindi sormonta
            sormonto = aff.sormonto
        End If

        Dim bordoInterno_Zoccolo As Bordo
        Dim sezioneZoccolo As Decimal

        ' The raise takes priority over the overlap. When both are zero the inner border is
        ' used unchanged.
        If rializoZoccolo <> 0 Then
            Dim ConR As Cornice = New Cornice(Nothing)  ' tolto parametro _serPrincipale
            ConR.setSezioneDelLato_PerElementoInterno(laiINF, rializoZoccolo)
            bordoInterno_Zoccolo = ConR.getBordoRidimensionato_By_Sezioni(bordoInterno)
            sezioneZoccolo = aff.getSezione()
        ElseIf sormonto <> 0 Then
            Dim ConR As Cornice = New Cornice(Nothing)  ' tolto parametro _serPrincipale
            ConR.setSezioneDelLato_PerElementoEsterno(laiINF, sormonto)
            bordoInterno_Zoccolo = ConR.getBordoRidimensionato_By_Sezioni(bordoInterno)
            ' The visible base height excludes the overlap. Example: section 80 with overlap
            ' 15 gives 65.
            sezioneZoccolo = aff.getSezione() - sormonto
        Else
            bordoInterno_Zoccolo = bordoInterno
            sezioneZoccolo = aff.getSezione()
        End If

        'genero L'aggiunta di sezione
        Dim comandi_Zoccolo As List(Of comandoSuddivisioneInOrizzontale) = New List(Of comandoSuddivisioneInOrizzontale)
        Dim cmd As comandoSuddivisioneInOrizzontale

        ' These are two commands: a bottom strip as high as the full section, then the rest of
        ' the opening (null distance).
        cmd = New comandoSuddivisioneInOrizzontale
        cmd.isPrimoElementoINF = True
        cmd.distanza_BordoINF_BordoSUP = aff.getSezione()
        comandi_Zoccolo.Add(cmd)

        cmd = New comandoSuddivisioneInOrizzontale
        cmd.isUltimoElementoSUP = True
        cmd.distanza_BordoINF_BordoSUP = Nothing
        comandi_Zoccolo.Add(cmd)

        Dim bOpzioneIgnoraConflittiSuddivisioneDivisori As Boolean = luce.getSerramento().bOpzioneIgnoraConflittiSuddivisioneDivisori
        Dim vBordi_Zoccolo As List(Of Bordo) = suddividiPoligonoInOrizzontale_e_ImpostaBordi(bordoInterno_Zoccolo, comandi_Zoccolo, bOpzioneIgnoraConflittiSuddivisioneDivisori)


        ' Index 0 is the bottom strip and index 1 is the remaining opening above it.
        Dim bordoInterno_zoccolo_riduzione_superiore As Bordo = vBordi_Zoccolo(0)
        Dim bordoResiduoInterno_Superiore As Bordo = vBordi_Zoccolo(1)

        ' The light's opening shrinks by the base strip, so later steps fill only the space
        ' above it.
        luce.setBordoInterno(bordoResiduoInterno_Superiore)

        ' nella 'cornice' lo scrivo li ma li imposto anche qui perchè sono legati al concetto di spessore dell'affiancato,
        ' che è gestito qui e non nella cornice:

        SerItem.NOTA_GestioneIntersezioni()

        ' ...............versione con due vertici (ma è da verificare)
        aff.trattoDiBordoAdiacente_Vertice1 = bordoInterno.getVertice(laiINF)
        aff.trattoDiBordoAdiacente_Vertice2 = bordoInterno.getVerticeSuccessivo(laiINF)

        'memorizzo il profilo zoccolo
        aff.setBordoNominalePerIntersezioni(bordoInterno_zoccolo_riduzione_superiore)


        Dim incastro_x_SX As Decimal = aff.getIncastro_by_LatoPos("SX")
        Dim incastro_x_DX As Decimal = aff.getIncastro_by_LatoPos("DX")

        Dim BordoEstremitaZoccolo As Bordo
        ' The left and right fit-ins shorten the ends of the sill element. Without them the
        ' strip is reused as is.
        If incastro_x_SX <> 0 OrElse incastro_x_DX <> 0 Then

            'NON DOVREBBE MAI SUCCDERE NEL CASO DEL TRAVERSO !!

            'è necessario togliere lo scostamento degli SX e DX
            Dim cornice_SX_DX As Cornice = New Cornice(Nothing)  ' tolto parametro _serPrincipale
            Dim idx As Integer = bordoInterno_zoccolo_riduzione_superiore.getIndiceDelLato_by_Posizione("SX")
            cornice_SX_DX.setSezioneDelLato_PerElementoEsterno(idx, incastro_x_SX)
            idx = bordoInterno_zoccolo_riduzione_superiore.getIndiceDelLato_by_Posizione("DX")
            cornice_SX_DX.setSezioneDelLato_PerElementoEsterno(idx, incastro_x_DX)
            BordoEstremitaZoccolo = cornice_SX_DX.getBordoRidimensionato_By_Sezioni(bordoInterno_zoccolo_riduzione_superiore)
        Else
            BordoEstremitaZoccolo = bordoInterno_zoccolo_riduzione_superiore 'posso riusarlo perchè dato che 'zocc=sez zoccolo' non serve più nulla
        End If

        'memorizzo il profilo zoccolo
        aff.setBordoEsternoEdInterno(BordoEstremitaZoccolo)
        Dim el As Elemento

        '************* bordooooooo **************************************************
        ' v v v v v v v v v v v v v v v v v v v v v v v v v v v v v v v v v v v v v v 

        If sezioneZoccolo = aff.getSezione() Then
            'è rilevante menzionare che in questo caso è BV ma non BORDO ZOCC 

            el = generaElementoDefinitoDaiBordi(bordoInterno_zoccolo_riduzione_superiore, False)
            el.ObjPart = "BV"  'xche riduce il vetro
            el.rifSerramentoItem = aff
            el.SetColoreSfondo_FromStr(aff.getColore())
            AAA_NoteDisegnoAffiancatiAggiuntiConSormonto()

            ' !!! Importante Disegno: Il 'SubOrdinamento' nella pag 0 è in 'negativo (per VB è la prima pagina)
            el.subOrdinamento = -ordinamentoPerDisegno    ' <= le pagine secndo VB sono Negatve 
            aff.listaElementiPerIlDisegno.Add(el)
            aff.setBordoPerCalcoloUw(bordoInterno_zoccolo_riduzione_superiore)
        Else
            'genero L'aggiunta di sezione
            Dim comandi_Zoccolo_Vetro As List(Of comandoSuddivisioneInOrizzontale) = New List(Of comandoSuddivisioneInOrizzontale)
            Dim cmdz As comandoSuddivisioneInOrizzontale
            cmdz = New comandoSuddivisioneInOrizzontale
            cmdz.isPrimoElementoINF = True
            cmdz.distanza_BordoINF_BordoSUP = sezioneZoccolo
            comandi_Zoccolo_Vetro.Add(cmdz)

            cmdz = New comandoSuddivisioneInOrizzontale
            cmdz.isUltimoElementoSUP = True
            cmdz.distanza_BordoINF_BordoSUP = Nothing
            comandi_Zoccolo_Vetro.Add(cmdz)

            Dim bOpzioneIgnoraConflittiVetro As Boolean = luce.getSerramento().bOpzioneIgnoraConflittiSuddivisioneDivisori
            ' Index 0 is the bottom strip of the split.
            Dim bordoIntem_zoccolo_solo_vetro As Bordo = suddividiPoligonoInOrizzontale_e_ImpostaBordi(bordoInterno, comandi_Zoccolo_Vetro, bOpzioneIgnoraConflittiVetro)(0)
            el = generaElementoDefinitoDaiBordi(bordoIntem_zoccolo_solo_vetro, False)
            el.ObjPart = "BV"  'xche riduce il vetro
            el.rifSerramentoItem = aff
            el.SetColoreSfondo_FromStr(aff.getColore())
            AAA_NoteDisegnoAffiancatiAggiuntiConSormonto()

            ' !!! Importante Disegno: Il 'SubOrdinamento' nella pag 0 è in 'negativo (per VB è la prima pagina)
            el.subOrdinamento = -ordinamentoPerDisegno    ' <= le pagine secndo VB sono Negatve 
            aff.listaElementiPerIlDisegno.Add(el)
            aff.setBordoPerCalcoloUw(bordoIntem_zoccolo_solo_vetro)
        End If

        '************* soglia ********************************************************
        ' v v v v v v v v v v v v v v v v v v v v v v v v v v v v v v v v v v v v v v

        'ELEMENTO DI SOGLIA !!
        el = generaElementoDefinitoDaiBordi(BordoEstremitaZoccolo, True)
        el.ObjPart = "BR"  'xche riduce il vetro
        el.rifSerramentoItem = aff
        el.SetColoreSfondo_FromStr(aff.getColore())
        aff.listaElementiPerIlDisegno.Add(el)

    End Sub

    Private Sub GestisciAffiancatiEsterni(luce As Luce)

        If luce.listaAffiancati.Count = 0 Then Exit Sub

        Dim bordoConSormonto As Bordo = luce.getBordoEsterno()

        Dim nVert As Integer = bordoConSormonto.getNumeroDiVertici
        ' VB array bounds are inclusive, so this has nVert + 1 slots indexed by side. Only 0
        ' to nVert - 1 are used.
        Dim lstAncoraggiIntern_all_esterno(nVert) As List(Of Affiancato)

        Dim maxN As Integer = 0

        '****** DEPRECATO 16/03/2023 ('GestisciAffiancatiInterniAggiuntivi' Faà le stesse cose ma in modo generico

        For Each aff As Affiancato In luce.listaAffiancati

            If aff.tipoInternoEsterno = SerramentoTYPE.TipoAffiancato.AffiancatoEsterno Then

                _serPrincipale.getSerramento().getGestore().getDataManager().refreshObjectsProperties(aff)

                Dim lai As Integer = bordoConSormonto.getIndiceDelLato_by_Posizione(aff.posizione)
                ' A position that matches no side of the border throws instead of being
                ' skipped.
                If lai < 0 Then Throw New Exception("Errore nella gestione degli Affiancati Esterni. Torovata posizione non valida: " & aff.posizione)

                If IsNothing(lstAncoraggiIntern_all_esterno(lai)) Then lstAncoraggiIntern_all_esterno(lai) = New List(Of Affiancato)
                lstAncoraggiIntern_all_esterno(lai).Add(aff)
                ' maxN is the deepest stack of add-ons on any side. Each pass of the loop
                ' below builds one ring from the ndx-th add-on of every side.
                If lstAncoraggiIntern_all_esterno(lai).Count > maxN Then maxN = lstAncoraggiIntern_all_esterno(lai).Count
            End If
        Next

        ' ££££££££££££££££££££££££££££££££££££££££££££££££££££££££££££££
        '  GESTIONE 10/03/2022  AFFIANCATI AD INCASTRO/SORMONTO
        ' £££££££££££££££££££££££££££££££££££££££££££££££££££££££££££££

        Dim bordoIntRif As Bordo = bordoConSormonto

        ' a partire dal self più interno aggiungo un telaio (un affianco) dopo l'altro
        For ndx As Integer = 0 To maxN - 1
            Dim cornice As Cornice = New Cornice(luce.getParentTelaio())
            Dim bordoReale As Bordo = bordoIntRif.getClone()

            Dim existSormonto As Boolean = False
            For lai As Integer = 0 To nVert - 1
                Dim lstAff As List(Of Affiancato) = lstAncoraggiIntern_all_esterno(lai)
                ' A side with fewer add-ons than this ring level gets a zero section, so the
                ' ring only grows where an add-on exists.
                If IsNothing(lstAff) = True OrElse lstAff.Count <= ndx Then
                    cornice.setSezioneDelLato_PerElementoInterno(lai, 0)
                Else
                    Dim aff As Affiancato = lstAff(ndx)
                    cornice.setSezioneDelLato_PerElementoInterno(lai, aff.sormonto)
                    If aff.sormonto <> 0 Then
                        existSormonto = True
                    End If
                End If
            Next

            '--------------------------------------
            ' RIDIMENSIONAMENTO X SORMONTO
            '--------------------------------------
            'eseguo lo spostamento del 'bordo esterno reale'
            If existSormonto = True Then
                ' The border is reshaped only when some side overlaps. The first ring also
                ' stores the reshaped border as the light's inner border.
                bordoReale = cornice.getBordoRidimensionato_By_Sezioni(bordoReale)

                'memorizzo il 'bodo Esterno(Interno) reale SOLO x il minimo vetro 
                If ndx = 0 Then
                    '??  !!DA VERIFICAre bordo interno
                    luce.setBordoInterno(bordoReale)
                End If
            End If

            '--------------------------------------
            'eseguo lo spostamento del 'bordo INTERNO REALE  | v | v  per AFF AGGIUNTO
            '--------------------------------------
            Dim bordoINTERNOReale As Bordo = bordoReale.getClone()

            Dim _Affiancati(nVert) As SerItem

            For lai As Integer = 0 To nVert - 1
                Dim lstAff As List(Of Affiancato) = lstAncoraggiIntern_all_esterno(lai)
                If IsNothing(lstAff) = True OrElse lstAff.Count <= ndx Then
                    'Aggiungo solo la sezione (in quel punto negativa)
                    cornice.setSezioneDelLato_PerElementoEsterno(lai, 0)
                    _Affiancati(lai) = Nothing
                Else
                    Dim aff As Affiancato = lstAff(ndx)
                    cornice.setSezioneDelLato_PerElementoEsterno(lai, aff.getSezione)  'quale sezione scegliere ??
                    cornice.setSerItem_by_LatoIndex(lai, aff)
                    ' è probabilmente corretto così.....!!
                End If
            Next


            bordoINTERNOReale = cornice.getBordoRidimensionato_By_Sezioni(bordoINTERNOReale)

            ' The frame's inner border is the overlapped border and its outer border is the
            ' one grown outward by the sections.
            cornice.bordoInterno = bordoReale
            cornice.bordoEsterno = bordoINTERNOReale

            impostaAffiancato_e_generaElementiPerDisegno_da_Cornice(cornice, cornice)

            ' The next ring starts from this ring's outer border, so add-ons stack outward.
            bordoIntRif = bordoINTERNOReale
        Next

    End Sub

    Private Sub GestisciAffiancatiInterni_a_Corona(luce As Luce, ByRef subOrdinamentoPerDisegno As Integer)

        If luce.listaAffiancati.Count = 0 Then Exit Sub

        Dim bordoInterno As Bordo = luce.getBordoInterno()
        Dim nVert As Integer = bordoInterno.getNumeroDiVertici
        Dim lstAncoraggiIntern_all_esterno(nVert) As List(Of Affiancato)
        Dim maxCorone As Integer = 0

        For Each aff As Affiancato In luce.listaAffiancati

            If aff.tipoInternoEsterno = SerramentoTYPE.TipoAffiancato.AffiancatoInterno Then

                aff.RefreshDMProperties()
                Dim lai As Integer = bordoInterno.getIndiceDelLato_by_Posizione(aff.posizione)
                If lai < 0 Then Throw New Exception("Errore nella gestione degli Affiancati Interni. Torovata posizione non valida: " & aff.posizione)

                If IsNothing(lstAncoraggiIntern_all_esterno(lai)) Then lstAncoraggiIntern_all_esterno(lai) = New List(Of Affiancato)
                lstAncoraggiIntern_all_esterno(lai).Add(aff)
                If lstAncoraggiIntern_all_esterno(lai).Count > maxCorone Then maxCorone = lstAncoraggiIntern_all_esterno(lai).Count
            End If
        Next

        ' ££££££££££££££££££££££££££££££££££££££££££££££££££££££££££££££
        '  GESTIONE 10/03/2022  AFFIANCATI AD INCASTRO/SORMONTO
        '  EDIT Convertire affiancati interni in 'corone'
        ' £££££££££££££££££££££££££££££££££££££££££££££££££££££££££££££

        Dim bordoIntRif As Bordo = bordoInterno

        ' a partire dal self più interno aggiungo un telaio (un affianco) dopo l'altro
        For ndx As Integer = 0 To maxCorone - 1
            Dim cornice As Cornice = New Cornice(luce.getParentTelaio())
            Dim bordoReale As Bordo = bordoIntRif.getClone()

            Dim existSormonto As Boolean = False
            For lai As Integer = 0 To nVert - 1
                Dim lstAff As List(Of Affiancato) = lstAncoraggiIntern_all_esterno(lai)
                If IsNothing(lstAff) = True OrElse lstAff.Count <= ndx Then
                    cornice.setSezioneDelLato_PerElementoEsterno(lai, 0)
                Else
                    Dim aff As Affiancato = lstAff(ndx)
                    aff.test_coronaIndex = ndx

                    Dim affAggiunto As Boolean
                    ' The first ring (ndx = 0) never applies an overlap. Only rings from the
                    ' second onward may overlap the ring inside them.
                    If ndx = 0 Then
                        affAggiunto = False
                    Else
                        affAggiunto = True
                    End If


                    'Nota: per gli affiaqnati 'False_CorrettoPerBug' !!
                    If aff.sormonto <> 0 AndAlso affAggiunto <> False Then
                        existSormonto = True
                        cornice.setSezioneDelLato_PerElementoEsterno(lai, aff.sormonto)
                    Else
                        cornice.setSezioneDelLato_PerElementoEsterno(lai, 0)
                    End If
                End If
            Next

            '--------------------------------------
            ' RIDIMENSIONAMENTO X SORMONTO
            '--------------------------------------
            'eseguo lo spostamento del 'bordo esterno reale'
            If existSormonto = True Then
                bordoReale = cornice.getBordoRidimensionato_By_Sezioni(bordoReale)

                'Aggiorno gli incastri anche x element che li serviranno nei calcoli
                For lai As Integer = 0 To nVert - 1
                    ' Every side's section, zero included, is written back as
                    ' sormonto_o_incastro on the reshaped border, so later calculations can
                    ' read the overlap from the border itself.
                    bordoReale.getVertice(lai).TrattoDiBordo.sormonto_o_incastro = cornice.getSezioneDelLato(lai)
                Next

            End If

            For lai As Integer = 0 To nVert - 1
                Dim lstAff As List(Of Affiancato) = lstAncoraggiIntern_all_esterno(lai)
                If IsNothing(lstAff) = True OrElse lstAff.Count <= ndx Then
                    'Aggiungo solo la sezione (in quel punto negativa)
                    ' BUG ?? FORSE QUESTO ERRORE VA CORRETTO QUI:
                    ' lo scostamento la 'sezione' viene aggiunta anche qui se io ho un affianco ad una distanza inferiore dallo scostamento! BUGGGGG!
                    ' penso che vada tenuta una luce alla lunghezza reale

                    cornice.setSezioneDelLato_PerElementoInterno(lai, 0)
                    cornice.setSerItem_by_LatoIndex(lai, Nothing)
                Else

                    Dim aff As Affiancato = lstAff(ndx)

                    'NOTE: questo ordinamento a partire del bordo interno ma ribaltato
                    ' ovvero l'ultimo self inseirito sarà quello della 'prima pagina' ( ovvero il sub=0 )
                    subOrdinamentoPerDisegno += 1
                    aff.subOrdinamentoPerDisegno = subOrdinamentoPerDisegno

                    cornice.setSezioneDelLato_PerElementoInterno(lai, aff.getSezione)  'quale sezione scegliere ??
                    cornice.setSerItem_by_LatoIndex(lai, aff)
                    '!!!! ??? è probabilmente corretto così.....!!
                End If
            Next

            cornice.bordoEsterno = bordoReale
            cornice.generaBordoInterno_da_BordoEserno_e_Sezioni()
            cornice.impostaRiferimentiPerBordoInterno()

            impostaAffiancato_e_generaElementiPerDisegno_da_Cornice(cornice, cornice)

            ' The next ring is built inside this one. After the loop the innermost border
            ' becomes the light's inner border.
            bordoIntRif = cornice.bordoInterno
        Next

        ' ********* Aggiornare le colonne della luce
        luce.setBordoInterno(bordoIntRif)
    End Sub

    Private Sub GestisciAffiancatiInterniAggiuntivi(luce As Luce, ByRef subOrdinamentoPerDisegno As Integer)

        If luce.listaAffiancati.Count = 0 Then Exit Sub

        Dim bordoInterno As Bordo = luce.getBordoInterno()

        For Each aff As Affiancato In luce.listaAffiancati

            'PER ORAAAA viene gestito qui nella versione 1 affiancato x luce
            '......Soluzione: I bordi INT vengono rimpiazzati da ESTERNI, rispetto al tipo di affiancato sono aggiunti o meno in sormonto

            If aff.tipoInternoEsterno = SerramentoTYPE.TipoAffiancato.AffiancatoInterno Then

                aff.RefreshDMProperties()

                ' Two separate clones are needed: one is shifted for the overlap and the other
                ' stays as the unshifted reference for the glass frame.
                Dim bordoCornicePerMargineVetro As Bordo = bordoInterno.getClone()
                Dim bordoCornice As Bordo = bordoInterno.getClone()
                Dim lai As Integer = bordoCornicePerMargineVetro.getIndiceDelLato_by_Posizione(aff.posizione)

                Dim cornice As Cornice = New Cornice(luce.getParentTelaio())
                Dim corniceVetro As Cornice = New Cornice(luce.getParentTelaio())

                Dim sormonto As Decimal = aff.sormonto

                'Nota: per gli affiaqnati 'False_CorrettoPerBug' !!
                If sormonto <> 0 Then
                    ' The overlap counts only for add-on elements. For the others it is forced
                    ' to 0, so the glass frame gets the full section.
                    If aff.isAffiancatoAggiunto = True Then

                        'procedura per stirare alla zona
                        cornice.setSezioneDelLato_PerElementoEsterno(lai, sormonto)
                        bordoCornicePerMargineVetro.getVertice(lai).TrattoDiBordo.sormonto_o_incastro = sormonto

                        'eseguo lo spostamento del 'bordo esterno reale'
                        bordoCornicePerMargineVetro = cornice.getBordoRidimensionato_By_Sezioni(bordoCornicePerMargineVetro)

                    Else
                        sormonto = 0
                    End If
                End If

                subOrdinamentoPerDisegno += 1
                aff.subOrdinamentoPerDisegno = subOrdinamentoPerDisegno

                cornice.setSezioneDelLato_PerElementoInterno(lai, aff.getSezione)    'per elemento ext uso bordo REALE (crea gli aloni) 
                cornice.setSerItem_by_LatoIndex(lai, aff)
                cornice.bordoEsterno = bordoCornicePerMargineVetro
                cornice.generaBordoInterno_da_BordoEserno_e_Sezioni()
                cornice.impostaRiferimentiPerBordoInterno()

                ' The glass frame is measured from the unshifted border with the section minus
                ' the overlap. Example: section 60 and overlap 10 give a 50-wide glass strip.
                corniceVetro.setSezioneDelLato_PerElementoInterno(lai, aff.getSezione - sormonto)
                'for the 'BV'
                corniceVetro.setSerItem_by_LatoIndex(lai, aff)
                corniceVetro.bordoEsterno = bordoCornice
                corniceVetro.generaBordoInterno_da_BordoEserno_e_Sezioni()
                corniceVetro.impostaRiferimentiPerBordoInterno()

                impostaAffiancato_e_generaElementiPerDisegno_da_Cornice(cornice, corniceVetro)

                ' The next add-on starts from the inner border of the real frame, not of the
                ' glass frame.
                bordoInterno = cornice.bordoInterno

            End If
        Next

        ' ********* Aggiornare le colonne della luce
        luce.setBordoInterno(bordoInterno)
    End Sub


    'NOTE: alla chiamata di questo modulo, 'cornice' contiene già 
    'tutte le inforazioni sugli affiancati x generare i vari elementi che descrivono gli ingombri dell'affiancato
    'Gli elementi creati vengono aggiunti all'affiancato per poi essere utilizzati da 'disegna telaio' 
    Private Sub impostaAffiancato_e_generaElementiPerDisegno_da_Cornice(corniceReale As Cornice, corniceNominale As Cornice)

        For lai As Integer = 0 To corniceReale.getNumeroDiVertici - 1

            ' Sides with no item are skipped. An item on a side that is not an Affiancato
            ' would make this cast throw.
            Dim aff As Affiancato = CType(corniceReale.getSerItem_by_LatoIndex(lai), Affiancato)

            If IsNothing(aff) = False Then

                ' The list is cleared first so regenerating the drawing does not duplicate
                ' elements.
                aff.listaElementiPerIlDisegno.Clear()
                AAA_NoteDisegnoAffiancatiAggiuntiConSormonto()

                Dim el As Elemento = GetNuovoElementoGrafico_x_SerItem(aff)


                ' Arc sides get an arc element. Straight sides use both the real frame and the
                ' nominal frame.
                If TypeOf (corniceReale.bordoEsterno.getVertice(lai).TrattoDiBordo) Is Bordo.TrattoDiBordo_Arco Then
                    generaElementoAdArco_x_Telaio(corniceReale, lai, aff, el)
                Else
                    ' genero l'elemento
                    impostaAffiancato_e_GeneraElementoRettangolare_x_TrattoDiBordo(corniceReale, corniceNominale, lai, aff, el)
                End If

            End If
        Next

    End Sub

    Private Function GetNuovoElementoGrafico_x_SerItem(SerItem As SerItem) As Elemento

        Dim el As Elemento = New Elemento
        If TypeOf (SerItem) Is Affiancato Then
            Dim aff As Affiancato = CType(SerItem, Affiancato)
            el.Descrizione = "Affiancato " & SerItem.getID()
            ' The negated add-on order keeps add-on elements in the same order as the other
            ' drawn parts.
            el.subOrdinamento = -aff.subOrdinamentoPerDisegno
        Else
            el.Descrizione = SerItem.getTipo() & SerItem.getID()
        End If


        el.rifSerramentoItem = SerItem
        CodiceDaCompletare()
        el.ForeColor = Color.Black.ToArgb

        el.SetColoreSfondo_FromStr(SerItem.getColore())
        Return el

    End Function

    Private Sub AAA_NoteDisegnoAffiancatiAggiuntiConSormonto()

        'è consentito essere SX in Sormonto del primo e ultimo self e DX se sono più di 1
        'Nel caso degli affiaqnati esterni è previsto il vetro sopra il vetro
        'è consentito agiuntere un affianco solo nel caso d'inserimento a monte
        'oltre il primo 


        'A ragguiungere un nuovo vetro bisogna superare i seguenti scogli:
        '- Saltare ti tutti gli scroizi della luce corrente, ovvero definire un rettangolo nello 0spazio compreso il gruppo e la luce 

    End Sub


    'Ante................................................................................................
    Private Sub GestisciRiempimentoLuce_con_GruppoAnte(luce As Luce)

        ' The data are refreshed and checked before the border test, so this happens even when
        ' nothing gets drawn.
        luce.gruppoAnte.RefreshDMProperties_e_VerificaCoerenzaDati()

        If IsNothing(luce.getBordoInterno()) = True Then Exit Sub


        Dim nAnte As Integer = luce.gruppoAnte.getNumeroAnte()
        Dim anta As Anta

        For index As Integer = 1 To nAnte
            anta = luce.gruppoAnte.getAnta(index)
            anta.RefreshDMProperties()  ' 10/07/2022 spstato in fase di verifica della presenza del DELTAL
        Next

        ' come parametro di conforto uso le dimensioni della prima anta
        anta = luce.gruppoAnte.getAnta(1)

        ' Le dimensioni possono assumere altzze ed larghezze anche elevate (estetici, ma almeno 
        ' i telai vengono compresi
        If luce.getBordoInterno().getLarghezza < anta.getTelaio.getSezione Then Exit Sub
        If luce.getBordoInterno().getAltezza < anta.getTelaio.getSezione Then Exit Sub

        GestioneAlzantiScorrevoli.NOTE_Struttura_e_Dimensionamento()

        ' Calcolo il bordo esterno
        Dim bordoEsterno As Bordo = getBordoEsternoReale_x_GruppoAnte(luce.getBordoInterno().getClone(), luce.gruppoAnte)

        ' in questo punto memorizzo il bordo Esterno e Interno para il GruppoAnte 
        luce.gruppoAnte.setBordoEsternoEdInterno(bordoEsterno)


        ' Ora aggiungo l'elementodi disegno al gruppo anta che corrisponde all'anta complesiva (da usare su vizualinJComponets)
        Dim elGroupAnte As Elemento = generaElementoDefinitoDaiBordi(bordoEsterno, False)
        elGroupAnte.BackColor = Nothing
        elGroupAnte.rifSerramentoItem = luce.gruppoAnte
        elGroupAnte.Descrizione = luce.gruppoAnte.getDMObjectName()
        luce.gruppoAnte.listaElementiPerIlDisegno.Clear()
        luce.gruppoAnte.listaElementiPerIlDisegno.Add(elGroupAnte)

        luce.gruppoAnte.RefreshDMProperties()

        'eseuit un primo webnto di verifiche prima di procedere con le Ante
        GestioneAlzantiScorrevoli.NOTE_Struttura_e_Dimensionamento()

        ' ****################ Ante con Misure Personalizzate: 
        ' per RIMEDIART AGGIUNGO IL 'DELTAL' CHE è NEGATIVO nel caso di elemento Ante

        ' 10/07/2022 vi sono bug da verificare su questi metodi:
        ' 'ElaboraRipartizioneAnte

        Dim resRipartizioneLarghezzaAnte As ResultRipartizioneAnte = ElaboraRipartizioneAnte(luce.gruppoAnte)

        ' The clone is reduced sash by sash, leaving the group's outer border untouched.
        Dim bordoINTERCORDE As Bordo = bordoEsterno.getClone() 'CLONE x il bordo con scostamenti

        'ITERO PER OGNI ANTA
        For ndx As Integer = 1 To nAnte

            anta = luce.gruppoAnte.getAnta(ndx)

            ' The last sash takes whatever border is left after the earlier splits, so it
            ' needs no width of its own and no split.
            If ndx = nAnte Then
                anta.setBordoEsternoEdInterno(bordoINTERCORDE)

                Exit For

            Else


                Dim comandi As List(Of comandoSuddivisioneInVerticale) = New List(Of comandoSuddivisioneInVerticale)
                Dim cmd As comandoSuddivisioneInVerticale
                Dim cmdDX As comandoSuddivisioneInVerticale


                cmd = New comandoSuddivisioneInVerticale
                cmd.distanza_BordoSX_BordoDX = resRipartizioneLarghezzaAnte.vettoreLarghezze(ndx)
                cmd.rifItemSerramento = anta
                cmd.isPrimoElementoSX = True

                cmdDX = New comandoSuddivisioneInVerticale
                cmdDX.distanza_BordoSX_BordoDX = Nothing
                cmdDX.rifItemSerramento = Nothing
                cmdDX.isUltimoElementoDX = True
                comandi.Add(cmd)
                comandi.Add(cmdDX)

                ' Bordo INT da applicare all'ANTA
                Dim bOpzioneIgnoraConflittiSuddivisioneDivisori As Boolean = luce.getSerramento().bOpzioneIgnoraConflittiSuddivisioneDivisori
                ' This first split uses the full width including the overlap and assigns this
                ' sash's borders through rifItemSerramento. The returned list is not needed
                ' here.
                suddividiPoligonoInVerticale_e_ImpostaBordi(bordoINTERCORDE, comandi, bOpzioneIgnoraConflittiSuddivisioneDivisori)


                cmd = New comandoSuddivisioneInVerticale
                cmd.rifItemSerramento = Nothing

                ' 10/07/2022ho effettuato una modifica per la gestione del DeltaL, e non ho controllato la validita di questa modifica:

                cmd.distanza_BordoSX_BordoDX = resRipartizioneLarghezzaAnte.vettoreLarghezze(ndx) - resRipartizioneLarghezzaAnte.vettoreSormontoSulLatoDX(ndx)

                cmd.isPrimoElementoSX = True

                cmdDX = New comandoSuddivisioneInVerticale
                cmdDX.rifItemSerramento = Nothing
                cmdDX.isUltimoElementoDX = True

                comandi.Clear()
                comandi.Add(cmd)
                comandi.Add(cmdDX)


                ' The second split uses the sash width minus its right-hand overlap and keeps
                ' the remainder (index 1) as the start for the next sash, so the next sash
                ' begins inside the previous one. Example: width 615, overlap 30 gives a next
                ' start 585 from this sash's left edge.
                bordoINTERCORDE = suddividiPoligonoInVerticale_e_ImpostaBordi(bordoINTERCORDE, comandi, bOpzioneIgnoraConflittiSuddivisioneDivisori)(1)


            End If
        Next

        ' genero le ante
        Dim vRifLuci As List(Of Luce) = New List(Of Luce)
        ' Elements are generated only after every sash has its borders. Sub-lights linked to
        ' sashes are collected so that the rest can be cleared.
        For ndx As Integer = 1 To nAnte
            anta = luce.gruppoAnte.getAnta(ndx)
            generaElementiPerAnta(anta)
            If IsNothing(anta.RifSubLuceDelTelaioInCorrispondenzaDellAnta) = False Then
                vRifLuci.Add(anta.RifSubLuceDelTelaioInCorrispondenzaDellAnta)
            End If
        Next

        luce.PulisciRiferimentiSubLuciAggiuntive(vRifLuci)

    End Sub


    Private Function ElaboraRipartizioneAnte(gruppoAnte As GruppoAnte) As ResultRipartizioneAnte

        Return ElaboraRipartizioneAnte_MetodoStandard(gruppoAnte)

    End Function

    Private Function ElaboraRipartizioneAnte_MetodoStandard(gruppoAnte As GruppoAnte) As ResultRipartizioneAnte

        Dim nAnte As Integer = gruppoAnte.getNumeroAnte()

        ' campi di ritorno dati separati
        Dim vetLarghAnte(nAnte + 1) As Decimal  ' perchè il primo elemento (ndx=0 lo usiamo per trasportare l'altezza della luce come controllo
        Dim vetSormONTO(nAnte) As Decimal

        ' preparo i campi
        Dim resRipartLarghAnte As ResultRipartizioneAnte = New ResultRipartizioneAnte
        resRipartLarghAnte.vettoreLarghezze = vetLarghAnte
        resRipartLarghAnte.vettoreSormontoSulLatoDX = vetSormONTO

        Dim nAnteAutoelementi As Integer = 0
        Dim resCompessivoLarghAuto As Decimal = gruppoAnte.getBordoInterno().getLarghezza()

        Dim anta As Anta

        For ndx As Integer = 1 To nAnte
            anta = gruppoAnte.getAnta(ndx)

            '********************* MEMORIZZO LO SORMONTO XXXX RIPARTIRE PER ANGOLO ??? :::::: *********
            ' (il sormonto non fa parte della larghezza bordo interno reale

            If ndx < nAnte Then
                ' Overlaps exist only between neighbouring sashes, so there are nAnte - 1 of
                ' them. They are added to the width to share out because overlapping sashes
                ' together are wider than the opening. Example: opening 1200 with 2 automatic
                ' sashes and overlap 30 gives 1230, so 615 each.
                Dim Sormonto As Decimal = gruppoAnte.getSormontoCENT_DelLatoDX_ByAntaIndex(ndx)
                vetSormONTO(ndx) = Sormonto
                resCompessivoLarghAuto += Sormonto
            End If
            '************************************************************

            If anta.L > 0 Then
                resCompessivoLarghAuto -= anta.L
            Else
                nAnteAutoelementi += 1
            End If

        Next

        Dim nAnteDaRipartire As Integer = nAnteAutoelementi
        Dim LarghezzaMediaLuceEffettiva As Decimal
        Select Case nAnteDaRipartire

            ' With every sash fixed, the fixed widths plus overlaps must use up the opening
            ' exactly. Any remainder, positive or negative, throws.
            Case 0
                If resCompessivoLarghAuto <> 0 Then
                    Throw New Exception("Errore durante la generazione delle ante per il gruppo " & gruppoAnte.ID() & vbCrLf & ": le misure inserite non sono coerenti!")
                End If
            Case Is < 0
                ' - Error non può succedere
            Case Else
                LarghezzaMediaLuceEffettiva = resCompessivoLarghAuto / nAnteDaRipartire

        End Select

        ' creo il vettore di ripartizione

        For ndx As Integer = 1 To nAnte
            anta = gruppoAnte.getAnta(ndx)

            If anta.L > 0 Then
                vetLarghAnte(ndx) = anta.L
            Else
                ' The last automatic sash takes the remaining amount rather than the average,
                ' so any remainder from the Decimal division lands on it. Example: 1000 over 3
                ' gives 333.33… twice and the rest to the third.
                If nAnteDaRipartire = 1 Then
                    ' nel vetrore inserisco "la quota rimanente della larghezza da ripartire.."
                    vetLarghAnte(ndx) = resCompessivoLarghAuto
                Else
                    vetLarghAnte(ndx) = LarghezzaMediaLuceEffettiva
                    ' The remainder is reduced only for the non-last automatic sashes. After
                    ' this loop it therefore equals the last automatic sash's width, which is
                    ' what the final check tests.
                    resCompessivoLarghAuto -= LarghezzaMediaLuceEffettiva
                    nAnteDaRipartire -= 1
                End If
            End If
        Next


        ' 08/07/2022 !!!! AGGIUNTO GESTIONE DEL DELTAL PER ESTETICA
        '(allargo SOLO se il seramento conmplesico è delle dimensioni d progetto (L = 0)
        If nAnteAutoelementi = nAnte AndAlso gruppoAnte.HasDeltaL = True Then
            For ondx As Integer = 1 To nAnte
                vetLarghAnte(ondx) += gruppoAnte.GetDetaL_by_AntaIndex(ondx)
            Next
        End If

        ' A negative remainder means the fixed widths exceed the opening. A zero remainder
        ' with automatic sashes would give the last one no width. Both throw.
        If resCompessivoLarghAuto < 0 OrElse (resCompessivoLarghAuto = 0 And nAnteAutoelementi > 0) Then
            ' NON pù accadere, mi fa piiacer eggnalarlo:
            Throw New Exception("Errore durante la generazione delle ante per il gruppo " & gruppoAnte.ID() & vbCrLf & ": è necessario verificare le dimensioni delle ante!")
        End If

        Return resRipartLarghAnte
    End Function


    'Pannello...........................................................................................................
    Private Sub GestisciRiempimentoLuce_con_Pannello(pannello As Pannello)
        Dim el As Elemento
        Dim tipoDisegno As String
        pannello.listaElementiPerIlDisegno.Clear()
        tipoDisegno = pannello.GetTipoDisegno()
        If IsNothing(tipoDisegno) = True Then tipoDisegno = ""
        Pannello.NOTA_TipoDisegno()

        Pannello.NOTA_TipoDisegno()  'l'incertezza nel campo dei pannelli da progetto fa
        'riferimento all'aspetto della serlezione del tipo nella
        'gestione del catalogo, motivato cn sul fatto che nel catalogo
        'i pannelli ancora non sono memorizzati


        Pannello.NOTE_OpzioniPerDisegnoPannello()
        Dim listaOpzioniDisegno As String = pannello.GetOpzioniDisegno
        Dim arrOpzioniDisegno As List(Of String) = Nothing
        ' The default colour variation is 8. A malformed "BCC=" value makes TryParse set it to
        ' 0, which turns the variation off.
        Dim BCC As Integer = 8
        If String.IsNullOrEmpty(listaOpzioniDisegno) = False Then
            arrOpzioniDisegno = New List(Of String)
            ' Empty entries are kept, so "A||B" also adds an empty option. The "BCC=" prefix
            ' is matched before upper-casing, so its case matters.
            Dim strToSplit As String() = listaOpzioniDisegno.Split("|", StringSplitOptions.None)
            Dim i As Integer
            Dim Opzi As String
            For i = 0 To strToSplit.Length - 1
                Opzi = strToSplit(i)
                Opzi = Opzi.Trim()
                ' variare dall'esterno????
                If Opzi.StartsWith("BCC=") Then
                    Integer.TryParse(Opzi.Substring("BCC=".Length), BCC)
                Else
                    arrOpzioniDisegno.Add(Opzi.ToUpper)
                End If
            Next

        End If

        el = generaElementoDefinitoDaiBordi(pannello.getBordoInterno(), False)
        pannello.listaElementiPerIlDisegno.Add(el)

        el.rifSerramentoItem = pannello
        el.ObjPart = "BR"

        el.Descrizione = "#PANNELLO(" & pannello.ID() & ")"
        Dim colorePannello As Color
        Dim coloreTelaio As String
        If IsNothing(pannello.getParentTelaio()) = True Then
            coloreTelaio = ""
        Else
            coloreTelaio = pannello.getParentTelaio.getColore()
        End If


        Dim coloreSfondo As String = pannello.getColore()

        colorePannello = getColor_from_ColorStringRGB(coloreSfondo, 255)
        ' A panel whose colour string equals the frame's is shifted slightly so it stays
        ' distinguishable from the frame. When BCC is 0 the colours stay identical.
        If coloreSfondo = coloreTelaio AndAlso BCC <> 0 Then
            colorePannello = GetColoreConPiccolaVariazione(colorePannello, BCC)
        End If
        el.BackColor = colorePannello.ToArgb()

        ' così posso visualizorle a parte, e  le posso vedere negli 'scarti'
        If _serPrincipale.isRichiestaOttimizzazione AndAlso
          Math.Abs(pannello.getStecche_Scostamento()) > OttimizzatoreMisure.GetTolleranza Then
            ' This highlights the panel as an anomaly when optimisation is requested and the
            ' slat offset exceeds the tolerance.
            el.BackColor_x_Anomalia = getColor_from_ColorStringRGB("RGB: 255, 72, 0", 255).ToArgb
        End If

        ' The match is case-sensitive. An unknown type draws only the plain panel element.
        Select Case tipoDisegno

            Case "DIAM", "BUGN"
                '  genero il decoro per le bugnature rettangolari e rotonde
                generaDecoro_x_BugnaDiam(pannello)

            Case "X"
                '  genero il decoro per le bugnature rettangolari e rotonde
                generaDecoro_x_BugnaX(pannello)

            Case "DECLV"
                ' è una stecca verticale
                generaDecoroPannello_SteccheVerticaliFisse(pannello, el)   'per SuggerimentiDisegnoPannelli
            Case "DECLO"
                ' è una stecca orizzontale
                generaDecoroPannello_LineeOrizzontaliFisse(pannello, el)   'per SuggerimentiDisegnoPannelli
            Case "DECLD"
                ' è una stecca diagonale
                generaDecoroPannello_LineeDiagonali(pannello, el)   'per SuggerimentiDisegnoPannelli
            Case "STOF"
                ' stecca orizzontale fissa
                generaDecoroPannello_SteccheOrizzontaliFisse(pannello, el)   'per SuggerimentiDisegnoPannelli
            Case "STOM"
                ' stecca orizzontale mobile
                generaPannello_SteccheOrizzontaliMobili(pannello, el)
            Case "STOMAC"
                ' stecca orizzontale mobile ad asta centrale
                generaPannello_SteccheOrizzontaliMobili_AstaCentrale(pannello, el)
            Case Else
                ' De(f)Ault per SuggerimentiDisegnoPannelli
        End Select

        ' STA FUORI O DENTRO ?????
        Pannello.NOTE_OpzioniPerDisegnoPannello()

        'QUESTO E' IL DECORO LEGATO ALLE OPZIONI DI DISEGNO CHE SI PUO' AFFIOANCARE AL DECORO ZPRINCIPALE
        If IsNothing(arrOpzioniDisegno) = False Then
            ' Option decorations are drawn on top of whichever main decoration was chosen.
            GestisciOpzioniDisegno_x_Pannello(pannello, arrOpzioniDisegno)
        End If

    End Sub

    Private Function getColorePerDecori_as_Argb(ColoreSfondo As String) As Integer
        ' An empty colour gives opaque grey 100.
        If String.IsNullOrEmpty(ColoreSfondo) = True Then Return Color.FromArgb(255, 100, 100, 100).ToArgb()
        Try
            Dim ColoreRighe As Color = getColor_from_ColorStringRGB(ColoreSfondo, 255)

            Dim MaxColore As Integer = 0
            If ColoreRighe.R > MaxColore Then MaxColore = ColoreRighe.R
            If ColoreRighe.G > MaxColore Then MaxColore = ColoreRighe.G
            If ColoreRighe.B > MaxColore Then MaxColore = ColoreRighe.B

            Dim maggProporz As Decimal
            ' Dark colours are lightened and light ones darkened so the lines stay visible.
            ' Example: max channel 150 gives 195, and 200 gives 80. Below 180 the result stays
            ' under 234, within byte range.
            If MaxColore < 180 Then
                maggProporz = MaxColore * 1.3
            Else
                maggProporz = MaxColore * 0.4
            End If
            ' The result is a semi-transparent grey (alpha 170) with all channels equal.
            Return Color.FromArgb(170, CInt(maggProporz), CInt(maggProporz), CInt(maggProporz)).ToArgb()

        Catch ex As Exception
            ' Any failure to read the colour falls back to the same grey as an empty colour.
            Return Color.FromArgb(255, 100, 100, 100).ToArgb()
        End Try

    End Function

End Class
