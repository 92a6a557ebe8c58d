Public Class Cornice


 Private _serItemParent As SerItem 'serve per capire quale telaio è associato a questa cornice (pensato per usare il tipo della giunzione nel telaio stesso)

 '''Rappresenta la superficie esterna. Se la Cornice è associata ad un Telaio, questo Bordo è rappresentativo del profilo teleai esterno.
 Public bordoEsterno As Bordo
 '''Rappresenta la faccia posteriore della superficie.
 '''Se la Cornice è associata ad un Telaio, questo Bordo è rappresentativo della battuta del vetro del Telaio
 Public bordoInterno As Bordo

 'Rappresentano le varie sezioni della cornice in corrispondenza a ciascun vertice (il Dictionary è indicizzato di lato, l'indice è l'indice del lato di destra del vertice) 
 '+ 0 = Giradesso piano del lato; - 0 = Giradesso piano del lato invertito
 Private dict_sezione_lati As Dictionary(Of Integer, Decimal)


 'Rappresenta l'associazione tra un lato e il SerItem contenuto in esso
 Private dict_SerItem_lati As Dictionary(Of Integer, SerItem)
 ''' <summary>
 ''' The parameterless constructor leaves no parent, so joint lookups fall back to Diagonale.
 ''' </summary>
 Private Sub New()

  dict_sezione_lati = New Dictionary(Of Integer, Decimal)
  dict_SerItem_lati = New Dictionary(Of Integer, SerItem)
 End Sub
 Public Sub New(serItemParent As SerItem)
  dict_sezione_lati = New Dictionary(Of Integer, Decimal)
  dict_SerItem_lati = New Dictionary(Of Integer, SerItem)
  Me._serItemParent = serItemParent
 End Sub
 ''' <summary>
 ''' Index navigation follows the outer border, so bordoEsterno must be set before these calls.
 ''' </summary>
 Public Function getIndicePrecedente(index As Integer) As Integer
  Return Me.bordoEsterno.getIndicePrecedente(index)
 End Function
 Public Function getIndiceSuccessivo(index As Integer) As Integer
  Return Me.bordoEsterno.getIndiceSuccessivo(index)
 End Function

 Public Sub cleanSezioneLati()
  ' After clearing, every side reads width 0 until it is set again.
  Me.dict_sezione_lati.Clear()
 End Sub

 Public Sub setSezioneDelLato_PerElementoInterno(latoIndex As Integer, sezioneConSegnoPositivo As Decimal)
  If Me.dict_sezione_lati.ContainsKey(latoIndex) Then
   ' Widths of inner elements are stored negated, outer ones as given, and relative ones keep
   ' their own sign. The sign is what makes the border shrink or grow.
   Me.dict_sezione_lati(latoIndex) = -sezioneConSegnoPositivo
  Else
   Me.dict_sezione_lati.Add(latoIndex, -sezioneConSegnoPositivo)
  End If
 End Sub
 Public Sub setSezioneDelLato_PerElementoEsterno(latoIndex As Integer, sezioneConSegnoPositivo As Decimal)
  If Me.dict_sezione_lati.ContainsKey(latoIndex) Then
   Me.dict_sezione_lati(latoIndex) = sezioneConSegnoPositivo
  Else
   Me.dict_sezione_lati.Add(latoIndex, sezioneConSegnoPositivo)
  End If
 End Sub
 Public Sub setSezioneDelLato_InValoreRelativo(latoIndex As Integer, sezioneConSegno As Decimal)
  If Me.dict_sezione_lati.ContainsKey(latoIndex) Then
   Me.dict_sezione_lati(latoIndex) = sezioneConSegno
  Else
   Me.dict_sezione_lati.Add(latoIndex, sezioneConSegno)
  End If
 End Sub
 Public Function getSezioneDelLato(latoIndex As Integer) As Decimal

  If Me.dict_sezione_lati.ContainsKey(latoIndex) Then
   Return Me.dict_sezione_lati(latoIndex)
  Else
   ' A side with no width set reads as 0.
   Return 0
  End If

 End Function
 Public Sub setSerItem_by_LatoIndex(latoIndex As Integer, serItem As SerItem)
  ' Each side holds at most one element, and a new one replaces the previous one.
  If Me.dict_SerItem_lati.ContainsKey(latoIndex) Then
   Me.dict_SerItem_lati(latoIndex) = serItem
  Else
   Me.dict_SerItem_lati.Add(latoIndex, serItem)
  End If
 End Sub
 Public Function getSerItem_by_LatoIndex(latoIndex As Integer) As SerItem

  If Me.dict_SerItem_lati.ContainsKey(latoIndex) Then
   Return Me.dict_SerItem_lati(latoIndex)
  Else
   ' With no element on the side, joint lookups go on to the parent frame.
   Return Nothing
  End If

 End Function
 Public Function getNumeroDiVertici() As Integer
  Return Me.bordoEsterno.getNumeroDiVertici
 End Function


#Region "Bordi e Sezioni il riferimento"
 ''' <summary>
 ''' genera il BordoInterno in base al BordoEsterno (questo perchè non è detto che siano speculari, lo diventano quando possedendo un
 ''' Boridno Esterno, lo carichiamo direttamente all'interno della class)
 ''' </summary>
 ''' <remarks></remarks>
 Public Sub generaBordoInterno_da_BordoEserno_e_Sezioni()

  'genero una cornice da mandare all'inserimento dei vari Item corretti (senza usarlo come Bordo, ma per ridefinirlo)
  Me.bordoInterno = Me.getBordoRidimensionato_By_Sezioni(Me.bordoEsterno)

 End Sub
 ''' <summary>
 ''' data in input la geometria di Riferimento, ritorna la geometria di riferimento tenendo conto delle Sezioni della Cornice.
 ''' </summary>
 ''' <param name="bordoDaRidimensionare"></param>
 ''' <returns></returns>
 ''' <remarks></remarks>
 Public Function getBordoRidimensionato_By_Sezioni(bordoDaRidimensionare As Bordo) As Bordo

  ' The result is built on a clone, so the border passed in is left as it was.
  Dim nuovoBordoInterno As Bordo = bordoDaRidimensionare.getClone

  Dim PuntoNuovoVerticeArco As myPoint


  For i = 0 To bordoDaRidimensionare.getNumeroDiVertici - 1

   'Se l'elemento è un vertice ad un tratto di Arco, si deve fare un ragionamento differente...

   If TypeOf bordoDaRidimensionare.getVertice(i).TrattoDiBordo Is Bordo.TrattoDiBordo_Arco Then
    Dim trattoOfBordoDaRidimensionare As Bordo.TrattoDiBordo_Arco = CType(bordoDaRidimensionare.getVertice(i).TrattoDiBordo, Bordo.TrattoDiBordo_Arco)
    'però, prima di sezionare il punto di riferimento, bisogna vedere come è la Sezione Fisica presente sull'Arco.
    Dim sezioneReale_corr As Decimal = trattoOfBordoDaRidimensionare.getRaggio() + Me.getSezioneDelLato(i)
    ' The arc's end X values are pulled in by the widths of the neighbouring sides. Example:
    ' vertex X 0, next vertex X 1000, neighbour widths -60 each: X 60 and X 940. The points are
    ' then found on the resized arc at those X values.
    Dim puntoVerticeSuccessivo_X_sensoOrario As Decimal = bordoDaRidimensionare.getVertice(i).punto.X - Me.getSezioneDelLato(bordoDaRidimensionare.getIndicePrecedente((i)))
    Dim puntoVerticeSuccessivo_X_sensoAntiOrario As Decimal = bordoDaRidimensionare.getVerticeSuccessivo(i).punto.X + Me.getSezioneDelLato(bordoDaRidimensionare.getIndiceSuccessivo((i)))

    PuntoNuovoVerticeArco = utility.getPuntoSullArco_by_CoordX(trattoOfBordoDaRidimensionare.puntoCentroReale, sezioneReale_corr, puntoVerticeSuccessivo_X_sensoOrario)

    'questo punto rappresenta il punto del vertice opposto (per capirsi, nella realtà i due vertici saranno separati dalle giunzioni 
    Dim PuntoNuovoVerticeArco_puntoSuccessivo As myPoint = utility.getPuntoSullArco_by_CoordX(trattoOfBordoDaRidimensionare.puntoCentroReale, sezioneReale_corr, puntoVerticeSuccessivo_X_sensoAntiOrario)


    'calcolo il punto corretto del bordo corrente
    Dim CloneDelVertice As Bordo.Vertice = nuovoBordoInterno.getVertice(i)
    CloneDelVertice.punto = PuntoNuovoVerticeArco
    'recupero la geometria di riferimento originale
    Dim trattoOfBordoInterno As Bordo.TrattoDiBordo_Arco = CType(trattoOfBordoDaRidimensionare.getClone(CloneDelVertice), Bordo.TrattoDiBordo_Arco)
    ' The cloned arc keeps the original centre and direction of travel and is rebuilt from the new
    ' start point.
    trattoOfBordoInterno.setBordoArcoRegolare_by_CentroEPunto(PuntoNuovoVerticeArco, trattoOfBordoDaRidimensionare.puntoCentroReale, trattoOfBordoDaRidimensionare.direzioneDiPercorrenza)
    CloneDelVertice.TrattoDiBordo = trattoOfBordoInterno

    'imposto correttamente il punto successivo del tratto di bordo corrente (diverso dal punto successivo al centro...
    nuovoBordoInterno.getVerticeSuccessivo(i).punto = PuntoNuovoVerticeArco_puntoSuccessivo

   End If
  Next

  ' The second pass handles only corners between two straight sides. Arc endpoints were placed by
  ' the first pass, and this check keeps them from being overwritten. Inputs are read from
  ' bordoDaRidimensionare, not the clone, so moves made in the first pass never feed into these
  ' corners.
  For i = 0 To bordoDaRidimensionare.getNumeroDiVertici - 1
   'Se l'elemento è un vertice ad un tratto di Arco, si deve fare un ragionamento differente...

   Dim puntoVertice As myPoint 'punto rappresenta la geometria di riferimento del vertice in considerazione
   Dim puntoNuovoVertice As myPoint

   Dim puntoVerticePrecedente As myPoint 'puntoPrecedente rappresenta la geometria di riferimento del vertice precedente al vertice in considerazione
   Dim puntoVerticeSuccessivo As myPoint 'puntoSuccessivo rappresenta la geometria di riferimento del vertice seguente al vertice in considerazione


   If Not TypeOf bordoDaRidimensionare.getVertice(i).TrattoDiBordo Is Bordo.TrattoDiBordo_Arco AndAlso
    Not TypeOf bordoDaRidimensionare.getVerticePrecedente(i).TrattoDiBordo Is Bordo.TrattoDiBordo_Arco Then

    puntoVertice = bordoDaRidimensionare.getVertice(i).punto
    puntoVerticePrecedente = bordoDaRidimensionare.getVerticePrecedente(i).punto
    puntoVerticeSuccessivo = bordoDaRidimensionare.getVerticeSuccessivo(i).punto

    Dim sezioneLatoPrec As Decimal = Me.getSezioneDelLato(bordoDaRidimensionare.getIndicePrecedente(i)) 'devo considerare la Sezione del Lato Precedente in quanto è la Sezione in Comune
    Dim sezioneLatoSuc As Decimal = Me.getSezioneDelLato(i) 'devo considerare la Sezione del Lato Successivo in quanto è la Sezione in Comune
    ' The corner moves by the widths of the two sides meeting there: the previous side and side i,
    ' which starts at vertex i.
    puntoNuovoVertice = utility.getVerticeTraslato_by_SezioniDelNodo(puntoVertice, puntoVerticePrecedente, puntoVerticeSuccessivo, sezioneLatoPrec, sezioneLatoSuc)
    nuovoBordoInterno.getVertice(i).punto = puntoNuovoVertice

   End If
  Next

  'Ritorno il Bordo completamente ridimensionato tenendo conto delle Quote del Perimetro
  Return nuovoBordoInterno

 End Function

#End Region

#Region "Procedure Utili per il riconoscimento delle Giunzioni"

 ''' <summary>
 ''' Ritorna il tipo della Giunzione sulla Testa, tenendo conto anche della parametrizzazione presente sul Telaio e sul SerItem
 ''' </summary>
 ''' <param name="latoIndex">lato</param>
 ''' <param name="giunzioneIndex">0=Giunzione Sinistra; 1=Giunzione Destra</param>
 ''' <returns>Giunzione tra quelle Base per i Calcoli</returns>
 ''' <remarks></remarks>
 Public Function getTipoGiunzioneRealeSullaTesta(latoIndex As Integer, giunzioneIndex As Integer, bIsElementoVerticale As Boolean) As SerramentoTYPE.TipoGiunzioneBasePerCalcoli

  Dim tipoGiunzioneLato As SerramentoTYPE.TipoGiunzione = Me.getTipoGiunzione(latoIndex, giunzioneIndex)
  ' When no joint type is found, Diagonale is assumed before mapping.
  If utility.IsNothing(tipoGiunzioneLato) Then tipoGiunzioneLato = SerramentoTYPE.TipoGiunzione.Diagonale

  Return getTipoGiunzioneSullaTesta_(tipoGiunzioneLato, bIsElementoVerticale)

 End Function

 ''' <summary>
 ''' Ritorna il tipo della Giunzione sulla Testa, UNICAMENTE basandosi sulla parametrizzazione del Telaio e non tenendo conto dell'EventualeGiunzione
 ''' dello Item contenuto.
 ''' </summary>
 ''' <returns></returns>
 ''' <remarks></remarks>
 Public Function getTipoGiunzioneVisibileSullaTesta(ByVal latoIndex As Integer, ByVal giunzioneIndex As Integer, ByVal bIsElementoVerticale As Boolean) As SerramentoTYPE.TipoGiunzioneBasePerCalcoli


  Dim tipoGiunzioneLato As SerramentoTYPE.TipoGiunzione = Me.getTipoGiunzione(latoIndex, giunzioneIndex)

  ' Verticale and TenoneVerticale let the vertical element run to the outer border (BordoEsterno).
  ' The horizontal element fits against it (IncastroControprofilo). Orizzontale and the
  ' TenoneOrizzontale type work the other way round.
  If tipoGiunzioneLato = SerramentoTYPE.TipoGiunzione.Diagonale Then
   Return SerramentoTYPE.TipoGiunzioneBasePerCalcoli.Diagonale
  ElseIf tipoGiunzioneLato = SerramentoTYPE.TipoGiunzione.Verticale Then
   If bIsElementoVerticale Then
    Return SerramentoTYPE.TipoGiunzioneBasePerCalcoli.BordoEsterno
   Else
    Return SerramentoTYPE.TipoGiunzioneBasePerCalcoli.IncastroControprofilo
   End If
  ElseIf tipoGiunzioneLato = SerramentoTYPE.TipoGiunzione.Orizzontale Then
   If bIsElementoVerticale Then
    Return SerramentoTYPE.TipoGiunzioneBasePerCalcoli.IncastroControprofilo
   Else
    Return SerramentoTYPE.TipoGiunzioneBasePerCalcoli.BordoEsterno
   End If
  ElseIf tipoGiunzioneLato = SerramentoTYPE.TipoGiunzione.Incastro Then
   Return SerramentoTYPE.TipoGiunzioneBasePerCalcoli.IncastroControprofilo
  ElseIf tipoGiunzioneLato = SerramentoTYPE.TipoGiunzione.TenoneOrizzontale Then
   If bIsElementoVerticale Then
    Return SerramentoTYPE.TipoGiunzioneBasePerCalcoli.IncastroControprofilo
   Else
    Return SerramentoTYPE.TipoGiunzioneBasePerCalcoli.BordoEsterno
   End If
  ElseIf tipoGiunzioneLato = SerramentoTYPE.TipoGiunzione.TenoneVerticale Then
   If bIsElementoVerticale Then
    Return SerramentoTYPE.TipoGiunzioneBasePerCalcoli.BordoEsterno
   Else
    Return SerramentoTYPE.TipoGiunzioneBasePerCalcoli.IncastroControprofilo
   End If
  Else
   'passo al sistema degli Pfn (dovrebbe andar bene anche per i Piatti, da controllare...
   Dim tipoGiunzioneVis As SerramentoTYPE.TipoGiunzione = Me.getTipoGiunzioneVisibile_DEPRECATO(latoIndex, giunzioneIndex)
   If utility.IsNothing(tipoGiunzioneVis) Then tipoGiunzioneVis = SerramentoTYPE.TipoGiunzione.Diagonale

   Return Me.getTipoGiunzioneSullaTesta_(tipoGiunzioneVis, bIsElementoVerticale)

  End If

 End Function

 Private Function getTipoGiunzioneSullaTesta_(tipoGiunzioneDaValutare As SerramentoTYPE.TipoGiunzione, bIsElementoVerticale As Boolean) As SerramentoTYPE.TipoGiunzioneBasePerCalcoli

  If tipoGiunzioneDaValutare = SerramentoTYPE.TipoGiunzione.BordoEsterno Then
   Return SerramentoTYPE.TipoGiunzioneBasePerCalcoli.BordoEsterno
  ElseIf tipoGiunzioneDaValutare = SerramentoTYPE.TipoGiunzione.Diagonale Then
   Return SerramentoTYPE.TipoGiunzioneBasePerCalcoli.Diagonale
  ElseIf tipoGiunzioneDaValutare = SerramentoTYPE.TipoGiunzione.Incastro Then
   Return SerramentoTYPE.TipoGiunzioneBasePerCalcoli.IncastroControprofilo
  ElseIf tipoGiunzioneDaValutare = SerramentoTYPE.TipoGiunzione.Verticale Then
   If bIsElementoVerticale Then
    Return SerramentoTYPE.TipoGiunzioneBasePerCalcoli.BordoEsterno
   Else
    Return SerramentoTYPE.TipoGiunzioneBasePerCalcoli.IncastroControprofilo
   End If
  ElseIf tipoGiunzioneDaValutare = SerramentoTYPE.TipoGiunzione.Orizzontale Then
   If bIsElementoVerticale Then
    Return SerramentoTYPE.TipoGiunzioneBasePerCalcoli.IncastroControprofilo
   Else
    Return SerramentoTYPE.TipoGiunzioneBasePerCalcoli.BordoEsterno
   End If
  ElseIf tipoGiunzioneDaValutare = SerramentoTYPE.TipoGiunzione.TenoneOrizzontale Then
   If bIsElementoVerticale Then
    Return SerramentoTYPE.TipoGiunzioneBasePerCalcoli.IncastroControprofilo
   Else
    Return SerramentoTYPE.TipoGiunzioneBasePerCalcoli.BordoEsterno
   End If
  ElseIf tipoGiunzioneDaValutare = SerramentoTYPE.TipoGiunzione.TenoneVerticale Then
   If bIsElementoVerticale Then
    Return SerramentoTYPE.TipoGiunzioneBasePerCalcoli.BordoEsterno
   Else
    Return SerramentoTYPE.TipoGiunzioneBasePerCalcoli.IncastroControprofilo
   End If
  Else
   ' Only BordoEsterno, Diagonale, Incastro, Verticale, Orizzontale and the Tenone types are
   ' mapped. Any other value throws here.
   Throw New Exception("Valore non previsto per TipoGiunzione!")
  End If

 End Function

 ''' <summary>
 ''' Restituisce la tipologia della Giunzione tra le principali, basandosi sulla tipologia nel Telaio ed eccezionalmente, per
 ''' i Telai Inclinati per provvedere alla Regolazione Fine cercando il dato al livello dello stesso Item
 ''' </summary>
 ''' <param name="latoIndex">lato</param>
 ''' <param name="giunzioneIndex">0 = Giunzione sinistra; 1 = Giunzione destra</param>
 ''' <returns></returns>
 ''' <remarks></remarks>
 Public Function getTipoGiunzione(ByVal latoIndex As Integer, ByVal giunzioneIndex As Integer) As SerramentoTYPE.TipoGiunzione

  Dim itemDelLato As SerItem = Me.getSerItem_by_LatoIndex(latoIndex)
  'Se il Lato corrente è associato ad un Affiancato, cerco il tipo della giunzione al suo livello
  If Not utility.IsNothing(itemDelLato) AndAlso TypeOf itemDelLato Is Affiancato Then
   Dim affiancatoDelLato As Affiancato = CType(itemDelLato, Affiancato)

   'Se ho previsto, trovato e non Flottante una Tipologia di Giunzione specifica, la ritorno
   If latoIndex = giunzioneIndex Then
    If Not utility.IsNothing(affiancatoDelLato.giunzione1_tipo) Then
     Return affiancatoDelLato.giunzione1_tipo
    End If
   Else
    If Not utility.IsNothing(affiancatoDelLato.giunzione2_tipo) Then
     Return affiancatoDelLato.giunzione2_tipo
    End If
   End If

  End If

  'NON E' stato trovato un tipo di giunzione a livello di Item o assegnato a Flottante
  If utility.IsNothing(Me._serItemParent) Then
   Return SerramentoTYPE.TipoGiunzione.Diagonale
  Else
   Dim telaioParent As Telaio = Nothing
   ' The frame is the parent itself or the one held by a StrutturaSerramento. Any other parent
   ' type gives no frame, and Nothing is returned.
   If TypeOf Me._serItemParent Is Telaio Then
    telaioParent = CType(Me._serItemParent, Telaio)
   ElseIf TypeOf Me._serItemParent Is StrutturaSerramento Then
    telaioParent = CType(Me._serItemParent, StrutturaSerramento).getTelaio
   End If

   If Not utility.IsNothing(telaioParent) Then
    ' At frame level only giunzioneIndex selects the joint, and latoIndex is ignored.
    Dim tipoGiunzioneDalTelaio As SerramentoTYPE.TipoGiunzione = telaioParent.getTipoGiunzione(giunzioneIndex)
    If Not utility.IsNothing(tipoGiunzioneDalTelaio) Then
     Return tipoGiunzioneDalTelaio
    End If
   End If
   Return Nothing
  End If
 End Function

 ''' <summary>
 ''' DEPRECATO, UTILIZZARE getTipoGiunzione!!
 ''' Alla data attuale (ottobre 2014) la tipologia della giunzione del Telaio avviene UNICAMENTE tramite il sistema trasversale
 ''' secondo cui il tipo della giunzione è assegnato indistintamente per Testa (Pfn) e Fianchi (Pln). Per cui la funzione si riduce
 ''' alla lettura del tipo della giunzione visibile (Pln) del Telaio
 ''' </summary>
 ''' <returns></returns>
 ''' <remarks></remarks>
 Public Function getTipoGiunzioneVisibile_DEPRECATO(ByVal latoIndex As Integer, ByVal giunzioneIndex As Integer) As SerramentoTYPE.TipoGiunzione

  Dim itemDelLato As SerItem = Me.getSerItem_by_LatoIndex(latoIndex)
  'Se il Lato corrente è associato ad un Affiancato, cerco il tipo della giunzione al suo livello
  If Not utility.IsNothing(itemDelLato) AndAlso TypeOf itemDelLato Is Affiancato Then
   Dim affiancatoDelLato As Affiancato = CType(itemDelLato, Affiancato)

   'Se ho previsto, trovato e non Flottante una Tipologia di Giunzione specifica, la ritorno
   If latoIndex = giunzioneIndex Then
    If Not utility.IsNothing(affiancatoDelLato.giunzione1_tipo_vis) Then
     Return affiancatoDelLato.giunzione1_tipo_vis
    End If
   Else
    If Not utility.IsNothing(affiancatoDelLato.giunzione2_tipo_vis) Then
     Return affiancatoDelLato.giunzione2_tipo_vis
    End If
   End If

  End If

  'NON E' stato trovato un tipo di giunzione a livello di Item o assegnato a Flottante
  If utility.IsNothing(Me._serItemParent) Then
   Return SerramentoTYPE.TipoGiunzione.Diagonale
  Else
   Dim telaioParent As Telaio = Nothing
   If TypeOf Me._serItemParent Is Telaio Then
    telaioParent = CType(Me._serItemParent, Telaio)
   ElseIf TypeOf Me._serItemParent Is StrutturaSerramento Then
    telaioParent = CType(Me._serItemParent, StrutturaSerramento).getTelaio
   End If

   If Not utility.IsNothing(telaioParent) Then
    ' Here the frame's visible joint type is read, and giunzioneIndex is not used at frame level.
    Dim tipoGiunzioneDalTelaio As SerramentoTYPE.TipoGiunzione = telaioParent.tipoGiunzioneVis()
    If Not utility.IsNothing(tipoGiunzioneDalTelaio) Then
     Return tipoGiunzioneDalTelaio
    End If
   End If

   Return Nothing
  End If

 End Function


#End Region

 ''' <summary>
 ''' Imposta i riferimenti dei tratti del Bordo Interno: dall'Affiancato del lato, se presente, altrimenti dal Bordo Esterno
 ''' </summary>
 ''' <remarks></remarks>
 Friend Sub impostaRiferimentiPerBordoInterno()
  ' Nothing is done until the inner border exists, so call this after
  ' generaBordoInterno_da_BordoEserno_e_Sezioni.
  If Not utility.IsNothing(Me.bordoInterno) Then
   For i = 0 To Me.bordoInterno.getNumeroDiVertici - 1
    Dim itemDelLato As SerItem = Me.getSerItem_by_LatoIndex(i)
    If Not utility.IsNothing(itemDelLato) AndAlso TypeOf itemDelLato Is Affiancato Then
     Dim affiancatoDelLato As Affiancato = CType(itemDelLato, Affiancato)
     Me.bordoInterno.getVertice(i).TrattoDiBordo.setRiferimentiDelBordo(itemDelLato, affiancatoDelLato.getNomeLocaleDelTrattoDiBordoInterno())
    Else
     ' This reads the outer border at the same index. It depends on the inner border having as
     ' many vertices as the outer one, which holds when it is built as its clone.
     Me.bordoInterno.getVertice(i).TrattoDiBordo.setRiferimentiDelBordo(Me.bordoEsterno.getVertice(i).TrattoDiBordo.getRiferimentoDelBordo())
    End If
   Next
  End If
 End Sub

End Class
