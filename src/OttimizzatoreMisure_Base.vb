Imports Newtonsoft

Friend MustInherit Class OttimizzatoreMisure_Base


    ' *********************************************************************************
    ' ******************************* ENUMERATORE *************************************

    Public Enum OttimizzazioneResult
        ''' <summary>
        ''' Zero is the default value of this enum, so an unassigned result reads as "not
        ''' necessary".
        ''' </summary>
        OttimizzazioneNonNecessaria = 0
        OttimizzazioneEseguita = 1
        OttimizzazioneNONRiuscita = 2
    End Enum


    ' *********************************************************************************
    ' ************************** METODI MUST OVERRIDE *********************************

    ' ***
    ' *** Il metodo è implementato dalla classe derivata.
    ' *** Lancia l'ottimizzazione misure per tutte le misure del serramento.
    ' ***

    Friend MustOverride Function OttimizzaMisureDelSerramento(ByVal ser As StrutturaSerramento) As OttimizzazioneResult


    ' *********************************************************************************
    ' ********************************** METODI GENERICI ******************************

    ' ***
    ' *** Il metodo imposta l'ottimizzazione di base da applicare a tutti i pannelli
    ' *** della struttura, in scansione completa, che NON hanno delle ottimizzazioni
    ' *** particolari applicate dalla classe derivata.
    ' ***

    Public Sub ImpostaOttimizzazioneDiBase_SenzaOttimizzazioniSpeciali(ByVal ser As StrutturaSerramento)

        ' *** Verifico se ci sono pannelli da analizzare nella struttura

        Dim tipoScansioneServ As SerItem.TipoDiEsplorazioneDellaStruttura = SerItem.TipoDiEsplorazioneDellaStruttura.EsplorazioneCompleta

        Dim lista_Pan As List(Of Pannello) = ser.getListaSubItems_PANNELLI_RIC(tipoScansioneServ)

        ' A missing or empty panel list means there is nothing to default, so no panel is
        ' touched.
        If utility.IsNothing(lista_Pan) Then Return
        If lista_Pan.Count = 0 Then Return

        ' *** Definisco le ottimizzazioni di base per tutti i pannelli della finestra

        For Each temp_Pan As Pannello In lista_Pan
            ' Each panel is driven only by its own request flags; a panel with neither flag
            ' set is left unchanged, and the two settings below are applied independently of
            ' each other.
            ImpostaOttimizzazioneBase_x_Pannello(temp_Pan)
        Next

    End Sub

    ' ***
    ' *** Il metodo imposta le ottimizzazioni di base per i pannelli del serramento che
    ' *** NON sono particolari ma hanno delle eventuali ottimizzazioni standard
    ' ***
    Private Sub ImpostaOttimizzazioneBase_x_Pannello(ByVal Pan As Pannello)
        ' *** PASSO STECCHE
        ' *** Se definito l'ottimizzazione di base sul passo stecche propago il parametro nello stecche_passo
        If Pan.isRichiestaOttimizzazionePassoStecche Then
            ' The optimized pitch is simply the nominal pitch parameter copied over, with no
            ' adjustment.
            Pan.setStecche_PassoOttimizzato(Pan.getParametroStecche_PassoNominale)
        End If
        ' *** NUMERO STECCHE
        ' *** Se definito l'ottimizzazione di base sul numero stecche propago il parametro nello stecche_Numero
        If Pan.isRichiestaOttimizzazioneStecche Then
            ' The optimized count is the count the panel computes with its nominal pitch, not
            ' with any pitch set just above.
            Pan.setStecche_NumeroOttimizzato(Pan.getNumeroSteccheConPassoNominale)
        End If
    End Sub

End Class
