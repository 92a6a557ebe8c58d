''' <summary>
''' Holds only a written note and has no fields or working members.
''' </summary>
Public Class GestioneAlzantiScorrevoli
    ''' <summary>
    ''' The body is comment text only, so calling this method does nothing and returns at once. The
    ''' tolerances, dimensions and acceptance rules it describes are not read or enforced by any
    ''' code in this class, so changing them here changes no behaviour.
    ''' </summary>
    Public Shared Sub NOTE_Struttura_e_Dimensionamento()
        '1.1	Struttura
        '1.2	Dimensionamento
        'Le sezioni minime che possono essere considerate sono quelle previste dalle norme vigenti.
        'Si può fare riferimento a quanto previsto nella serie delle norme UNI e ISO, di cui si riporta l'elenco principale.

        '1.2.1	Calcolo della deformazione.
        'Serramenti pedonali.
        'Per i serramenti pedonali la deformazione è limitata a quella minima, non superiore a 1/500 della luce interna del
        'serramento secondo quanto stabilito dalla norma UNI 9158.

        '2	TUBOLARI PER VETRI ISOLANTI
        'I profili tubolari utilizzati per la costruzione di vetrocamere (indicati nella norma UNI 6122) impiegati per serramenti a
        '«filo vetro» devono avere dimensioni minime (solo il profilo basso deve essere interamente, su tutto o parte dell'ellisse, non forato) quali quelle rappresentate in figura 1.
        'Dimensioni minime del telquel dischiusura in funzione della sottrazione al telaio fisso e al vetro
        'Profilo tubolare per vetrocamere
        'h = altezza minima profilo checoncorre a formare la vetrocamera

        'B = lato minimo del foro o della coestrusione assentata per azionamento manuale
        'B + 1 mm = lato minimo del foro o della coestrusione assentata per azionamento manuale ove è previsto un motoriduttore ad ante scorrevoli

        'b1 = vuoto mmin per il movimento dell’anta incastro; profondit della scanalatura

        '(2b1 + b) +
        '3 = sottrazione totale al telaio fisso e al vetro

        'b = spessore del vetro

        '3	Accessori di scorrimento
        'Il sistema di scorrimento utilizzatoè normalmente fornito dal costruttore diprofili; il tipo di accessori utilizzato dovrà essere comunicato al committente.


        '4	Accessori aggiuntivi
        'Qualora siano richiesti specifici accessori
        '(maniglie, maniglioni, ferramenta particolare), la
        'loro fornitura, montaggio ed assistenza è a cura
        'del committente e quindi esclusa da questo capi
        'tolato. In assenza di richieste da parte del committente
        'il serramento verrà fornito con ferramenta
        'standard: chiavi in numero di sei, una maniglia
        'del tipo a bottone.


        '5	Guarnizione
        'Gli alzanti scorrevoli su tre rotaie sono gli unici
        'serramenti a pannelli scorrevoli per i quali è consentito
        'prescindere dall'uso di guarnizioni intermedie
        '(che, oltre a fungere da tampone fonoisolante, impediscono
        'il movimento del pannello scorrevole grazie alla
        'loro elasticità, se schiacciate, e perciò fanno da
        'richiamo se rilasciate).
        'Quasi sempre gli scorrevoli hanno comunque tale
        'optional a parte.
        'Fornitura dei serramenti.
        '6.1 Colore dei profilati
        'I serramenti in PVC verranno forniti di norma bianchi
        'salvo altre disposizioni del committente.Qualora
        'richiesti, i serramenti in alluminio verranno
        'forniti, a seconda delle esigenze specifiche del cantiere,
        'in uno dei colori normalmente reperibili nel commercio,
        '(ad es. bianco, marrone, canna di fucile, avorio,
        'bronzo).


        '6.2 Avvertenze generali
        'Per tutte le indicazioni riguardanti i tipi, le dimensioni,
        'le sezioni e i colori dei profilati si dovrà fare riferimento
        'a quelli effettivamente forniti o raccomandati
        'dal fabbricante; per evitare confronti con parametri
        'non congruenti si elencano di seguito alcune situazioni
        'tipiche che possono generare inconvenienti:
        '-	vi sono profilati ad «incastro» e profilati a smusso;
        '-	gli spessori dei profilati variano da costruttore a costruttore anche in funzione della diversa funzione che il profilato deve assolvere in relazione alla particolare applicazione; è vietata l'aggregazione di profilati di spessori o lunghezze diverse da quelle previste dal progetto del costruttore (circolare n. 5861 del 8 luglio 1987 del Ministero dei Lavori Pubblici);
        '-	la tolleranza massima ammissibile sulle dimensioni dei profilati è sempre fissata e disponibile dai costruttori.

        '6.3 Dimensioni
        'Per evitare reclami di carattere dimensionale occorre
        'che per ogni tipo di materiale e sistema di profilati
        'venga fissata una misura di tolleranza, il cui controllo
        'deve sempre precedere il montaggio. Quindi, in nessun
        'caso il fornitore potrà rispondere di deformazioni dimensionali
        'del serramento o del telaio, derivanti da:
        '-	tolleranze accettate dal cliente o fissate dai produttori di sistemi di profilati;
        '-	tolleranze indotte in fase di montaggio;
        '-	assestamenti o sollecitazioni della struttura edile.

        'È possibile comunque prevedere maggiorazioni sulle
        'misure di spalletta o di telaio per consentire tempestive
        'correzioni in loco.

        'Alla misurazione effettuata dal committente il fornitore
        'eseguirà un controllo di verifica supplementare in officina
        'apportando le dovute modifiche.

        'Nel caso delle forniture «chiavi in mano» il fornitore
        'esegue invece un controllo a campione in cantiere al
        'momento del montaggio. Gli eventuali errori di misurazione
        'sono annotati in apposito rapporto e non comportano
        'per il cliente costi aggiuntivi purché il rapporto
        'medesimo venga consegnato al fornitore, perché possa
        'procedere agli adeguamenti del caso, entro le cadenze
        'temporali fissate di intesa tra le due parti.

        'Nei rari casi in cui le tolleranze suddette non siano
        'in grado di assestare l'adattamento fra telaio e parete
        'o fra anta e telaio si potrà sempre ricorrere all'impiego
        'di apposite guarnizioni.

        'La tab. 4 dà il valore della tolleranza espressa in millimetri, per le misure da controllare durante tutte le
        'fasi di lavorazione.

        'Lo standard UNI EN 12519 fissa le regole relative alle
        'tolleranze sulle misure dei profilati in alluminio e in
        'PVC indicando tolleranze in 1 mm per le misure ed in
        'mezzo millimetro per le quote di contenimento.

        'Tabella 4
        'TOLLERANZE ADATTABILI
        'Larghezza del telaio Altezza del telaio ± 1,5 5
        '< 700 ± 1,0 < 700
        '5 (*) 700 ÷ 1300
        '(*) Controllando uno soltanto dei lati di larghezza e uno soltanto dei lati
        '> 1300 ± 2,0 > 1300
        'di altezza .
        'Qualora si utilizzi un monitor per la realizzazione del
        'disegno tecnico e per il controllo della produzione per
        'il settore serramentistico in cui occorre inserire numerose
        'quote di riferimento o spostarsi in zone dello
        'schermo non visibili (in quanto fuori scala) è difficile
        'assicurarsi costantemente della correttezza delle misure
        'fornite.
        'Per ovviare a tale inconveniente occorre ricorrere a
        'sistemi elettronici CAD che consentono la costante visione
        'del disegno tralasciando o evidenziando quanto
        '«appare» o «scompare» in zone non specificatamente
        'indicate. In tal modo per ogni spostamento dell'originale
        'non conforme alla scala e alla zona visibile, il
        'sistema emette un segnale d'allarme.

        'Con tali accorgimenti è possibile eseguire senza confusione
        'e senza errore il disegno su scala 1:1

        '7	CONTROLLO E COLLAUDO


        '7.1 Generalità
        'La fase principale del collaudo del serramento è costituita
        'dall'osservazione diretta e dal controllo visivo
        'eseguito da parte dell'utilizzatore; sarà pertanto compiuta
        'un'indagine generale sull'estetica del serramento
        'e sulla sua funzionalità operativa.

        '7.1.1 Operazioni di controllo
        'In cantiere l'utilizzatore eseguirà controlli precisi
        'sul prodotto fornito al fine di rilevare:
        '-	la corrispondenza dei serramenti agli elaborati progettuali e di capitolato;
        '-	fessurazioni, rotture od altre imperfezioni dovute al trasporto.

        '7.1.2 Avvertenze per operazioni di verifica e collaudo
        'Nel caso in cui il committente intenda prestare particolare
        'attenzione o controllare minuziosità espresse
        'dal capitolato tecnico, si ricorda che:
        '-	le tolleranze ammissibili sulle dimensioni dei profilati sono fissate dai produttori dei vari sistemi
        '   con raccomandazioni e prescrizioni tecniche a cui debbono
        '   attenersi i trasformatori, ai fini della verifica di qualità;
        '-	per quanto riguarda i serramenti in legno e in acciaio saranno
        '   impiegati, negli insiemi da assemblare profilati certificati o
        '   prodotti con specificità tecniche assimilabili dal punto di
        '   vista della sezione e della forma a quelli proposti dalle aziende
        '   che hanno sottoscritto il protocollo di qualità ITALWINDOW

    End Sub
End Class
