''' <summary>
''' Defines a closed set of code-keyed value types that describe a window or door: frame type,
''' handle side and drawing, opening type, joints, dimension and position references, light filling,
''' shape, measure basis and subdivision. Each nested class has a private constructor and a fixed
''' group of shared instances, so the instances declared inside it are the only values of that type
''' that can exist. Callers turn a stored code string into an instance through a lookup function,
''' and read the code back through getCodice or codice. Every nested class defines = by comparing
''' codes, and returns False when utility.IsNothing holds for either operand.
''' </summary>
Public Class SerramentoTYPE

    ''' <summary>
    ''' Two-valued type with the codes INT and EST. The constructor is private, so the two shared
    ''' fields below are the whole set of values.
    ''' </summary>
    Public Class TipoAffiancato
        Private codice As String
        Private descrizione As String

        ''' <summary>
        ''' Both instances are created once, during type initialization. Every caller that asks for
        ''' INT or EST therefore receives the same object.
        ''' </summary>
        Private Shared ReadOnly pAffiancatoInterno As TipoAffiancato = New TipoAffiancato("INT", "Interno")
        Private Shared ReadOnly pAffiancatoEsterno As TipoAffiancato = New TipoAffiancato("EST", "Esterno")

        Private Sub New(codice As String, descrizione As String)
            Me.codice = codice
            Me.descrizione = descrizione
        End Sub

        ''' <summary>
        ''' Matches the literal strings "INT" and "EST" rather than reading each instance's codice,
        ''' so these literals must stay in step with the constructor arguments above. Any other
        ''' string returns Nothing, so callers must check the result before using it.
        ''' </summary>
        Public Shared Function getTipoAffiancatoFromMC(valoreMC As String) As TipoAffiancato
            Select Case valoreMC
                Case "INT"
                    Return pAffiancatoInterno
                Case "EST"
                    Return pAffiancatoEsterno
                Case Else
                    Return Nothing
            End Select
        End Function

        Public Shared ReadOnly Property AffiancatoInterno As TipoAffiancato
            Get
                Return pAffiancatoInterno
            End Get
        End Property

        Public Shared ReadOnly Property AffiancatoEsterno As TipoAffiancato
            Get
                Return pAffiancatoEsterno
            End Get
        End Property

        Public Function getCodice() As String
            Return Me.codice
        End Function

        ''' <summary>
        ''' Compares codes, not references. If utility.IsNothing holds for either side the result is
        ''' False, and because = is overloaded, a test for a missing value should use Is Nothing
        ''' rather than =.
        ''' </summary>
        Public Shared Operator =(ta1 As TipoAffiancato, ta2 As TipoAffiancato) As Boolean
            If utility.IsNothing(ta1) OrElse utility.IsNothing(ta2) Then Return False
            Return ta1.codice = ta2.codice
        End Operator

        ''' <summary>
        ''' Plain negation of =. Whenever = returned False because of utility.IsNothing, &lt;&gt;
        ''' returns True, including when both operands are missing.
        ''' </summary>
        Public Shared Operator <>(ta1 As TipoAffiancato, ta2 As TipoAffiancato) As Boolean
            Return Not (ta1 = ta2)
        End Operator
    End Class

    ''' <summary>
    ''' Frame type with three codes: STD, PERS and NO_TEL.
    ''' </summary>
    Public Class TipoTelaio
        Private codice As String
        Private descrizione As String

        ''' <summary>
        ''' TelaioStandard is both a normal value and the fallback returned by
        ''' getTipoTelaioFromCodice for codes it does not recognise.
        ''' </summary>
        Private Shared ReadOnly pTelaioStandard As TipoTelaio = New TipoTelaio("STD", "Standard")
        Private Shared ReadOnly pTelaioPersonalizzato As TipoTelaio = New TipoTelaio("PERS", "Personalizzato")
        Private Shared ReadOnly pNo_Telaio As TipoTelaio = New TipoTelaio("NO_TEL", "No Telaio")

        Private Sub New(codice As String, descrizione As String)
            Me.codice = codice
            Me.descrizione = descrizione
        End Sub

        ''' <summary>
        ''' Each Case reads the shared instance's own codice, so the lookup stays consistent with
        ''' the constructor arguments. An unrecognised code falls into Case Else and yields
        ''' pTelaioStandard rather than Nothing: for example, "XYZ" returns TelaioStandard. Every
        ''' branch returns a shared instance, so this lookup never gives Nothing, and callers cannot
        ''' tell an unknown code apart from STD.
        ''' </summary>
        Public Shared Function getTipoTelaioFromCodice(codice As String) As TipoTelaio
            Select Case codice
                Case pTelaioStandard.codice
                    Return pTelaioStandard
                Case pTelaioPersonalizzato.codice
                    Return pTelaioPersonalizzato
                Case pNo_Telaio.codice
                    Return pNo_Telaio
                Case Else
                    Return pTelaioStandard
            End Select
        End Function

        Public Shared ReadOnly Property TelaioStandard As TipoTelaio
            Get
                Return pTelaioStandard
            End Get
        End Property

        Public Shared ReadOnly Property TelaioPersonalizzato As TipoTelaio
            Get
                Return pTelaioPersonalizzato
            End Get
        End Property

        Public Shared ReadOnly Property Telaio_No_Telaio As TipoTelaio
            Get
                Return pNo_Telaio
            End Get
        End Property

        Public Function getCodice() As String
            Return Me.codice
        End Function

        ''' <summary>
        ''' Same rule as the other types: the codes are compared, and False is returned whenever
        ''' utility.IsNothing holds for either side.
        ''' </summary>
        Public Shared Operator =(ttel1 As TipoTelaio, ttel2 As TipoTelaio) As Boolean
            If utility.IsNothing(ttel1) OrElse utility.IsNothing(ttel2) Then Return False
            Return ttel1.codice = ttel2.codice
        End Operator

        Public Shared Operator <>(ttel1 As TipoTelaio, ttel2 As TipoTelaio) As Boolean
            Return Not (ttel1 = ttel2)
        End Operator
    End Class

    ''' <summary>
    ''' Handle side with four shared instances: DX, SX, SOP and SOT. Besides its code, each instance
    ''' keeps the eLatoManiglia value it was built with, exposed through DDX_LatoManiglia.
    ''' </summary>
    Public Class LatoManiglia
        Private _codice As String
        Private _descrizione As String
        Private _DDX_Latomaniglia As String

        ''' <summary>
        ''' _lista is declared before the instances and starts empty. It is filled only on the first
        ''' call to getLista.
        ''' </summary>
        Private Shared _lista As New List(Of LatoManiglia)
        ''' <summary>
        ''' Public shared fields, so callers reach the four sides directly. TipoApertura's shared
        ''' openings reference them, so this class must be initialized before those openings can be
        ''' built.
        ''' </summary>
        Public Shared ReadOnly ManigliaDestra As LatoManiglia = New LatoManiglia("DX", "Destra", eLatoManiglia.Destra)
        Public Shared ReadOnly ManigliaSinistra As LatoManiglia = New LatoManiglia("SX", "Sinistra", eLatoManiglia.Sinistra)
        Public Shared ReadOnly ManigliaSopra As LatoManiglia = New LatoManiglia("SOP", "Sopra", eLatoManiglia.Sopra)
        Public Shared ReadOnly ManigliaSotto As LatoManiglia = New LatoManiglia("SOT", "Sotto", eLatoManiglia.Sotto)

        Friend Shared Sub NOTE_LatoManiglia()
        End Sub

        ''' <summary>
        ''' The third argument is typed As String. Each shared instance passes an eLatoManiglia
        ''' member, and that value is what DDX_LatoManiglia later returns.
        ''' </summary>
        Private Sub New(codice As String, descrizione As String, DDX_Latomaniglia As String)
            Me._codice = codice
            Me._descrizione = descrizione
            Me._DDX_Latomaniglia = DDX_Latomaniglia
        End Sub

        ''' <summary>
        ''' On the first call this adds the four shared instances in the order DX, SX, SOP, SOT;
        ''' later calls return the same list object. The Count = 0 test is the only guard, so a
        ''' newly declared side must also be added here, or the code lookup will not find it.
        ''' </summary>
        Private Shared Function getLista() As List(Of LatoManiglia)
            If _lista.Count = 0 Then
                _lista.Add(ManigliaDestra)
                _lista.Add(ManigliaSinistra)
                _lista.Add(ManigliaSopra)
                _lista.Add(ManigliaSotto)
            End If
            Return _lista
        End Function

        ''' <summary>
        ''' Linear search over getLista that compares _codice and returns the first match. For
        ''' example, "SOT" returns ManigliaSotto, while an unknown code such as "DESTRA" returns
        ''' Nothing.
        ''' </summary>
        Friend Shared Function getLatoManiglia_by_Codice(codice As String) As LatoManiglia
            For Each lato As LatoManiglia In LatoManiglia.getLista
                If lato._codice = codice Then Return lato
            Next
            Return Nothing
        End Function

        Public ReadOnly Property codice As String
            Get
                Return _codice
            End Get
        End Property

        ''' <summary>
        ''' Returns the eLatoManiglia value given at construction. For example, ManigliaDestra
        ''' returns whatever was passed as eLatoManiglia.Destra.
        ''' </summary>
        Public ReadOnly Property DDX_LatoManiglia As String
            Get
                Return Me._DDX_Latomaniglia
            End Get
        End Property

        ''' <summary>
        ''' Code comparison. If utility.IsNothing holds for either operand, = gives False and
        ''' &lt;&gt; gives True.
        ''' </summary>
        Public Shared Operator =(lato1 As LatoManiglia, lato2 As LatoManiglia) As Boolean
            If utility.IsNothing(lato1) OrElse utility.IsNothing(lato2) Then Return False
            Return lato1._codice = lato2._codice
        End Operator

        Public Shared Operator <>(lato1 As LatoManiglia, lato2 As LatoManiglia) As Boolean
            Return Not (lato1 = lato2)
        End Operator


    End Class

    ''' <summary>
    ''' Handle drawing style with the codes MO, MV, SP and AP. It is resolved the same way as
    ''' LatoManiglia, through a lazily filled list.
    ''' </summary>
    Public Class TipoDisegnoManiglia
        Private _codice As String
        Private _descrizione As String

        Private Shared _lista As New List(Of TipoDisegnoManiglia)
        Public Shared ReadOnly Maniglia_Orizzontale As TipoDisegnoManiglia = New TipoDisegnoManiglia("MO", "Maniglia Orizzontale")
        Public Shared ReadOnly Martellina_Verticale As TipoDisegnoManiglia = New TipoDisegnoManiglia("MV", "Martellina Verticale")
        Public Shared ReadOnly Spagnoletta As TipoDisegnoManiglia = New TipoDisegnoManiglia("SP", "Spagnoletta")
        Public Shared ReadOnly Antipanico As TipoDisegnoManiglia = New TipoDisegnoManiglia("AP", "Antipanico")

        Friend Shared Sub NOTE_TipoDisegnoManiglia()
            SerramentoTYPE.TipoApertura.NOTE_OpzioniAggiuntivePerAperture()
            SerramentoTYPE.TipoApertura.NOTE_OpzioniAggiuntivePerAperture()
        End Sub

        Private Sub New(codice As String, descrizione As String)
            _codice = codice
            _descrizione = descrizione
        End Sub

        ''' <summary>
        ''' Filled on the first lookup with the four shared instances, in declaration order; later
        ''' calls return the same list. A new drawing style must also be added here.
        ''' </summary>
        Private Shared Function getLista() As List(Of TipoDisegnoManiglia)
            If _lista.Count = 0 Then
                _lista.Add(Maniglia_Orizzontale)
                _lista.Add(Martellina_Verticale)
                _lista.Add(Spagnoletta)
                _lista.Add(Antipanico)
            End If
            Return _lista
        End Function

        ''' <summary>
        ''' Returns the shared instance whose _codice equals the input, for example "AP" gives
        ''' Antipanico. Any code outside the four returns Nothing.
        ''' </summary>
        Friend Shared Function getTipoDisegnoManiglia_by_Codice(codice As String) As TipoDisegnoManiglia
            For Each disegno As TipoDisegnoManiglia In TipoDisegnoManiglia.getLista
                If disegno._codice = codice Then Return disegno
            Next
            Return Nothing
        End Function

        Public ReadOnly Property codice As String
            Get
                Return _codice
            End Get
        End Property

        ''' <summary>
        ''' Code-based equality. An operand for which utility.IsNothing holds makes the result
        ''' False.
        ''' </summary>
        Public Shared Operator =(lato1 As TipoDisegnoManiglia, lato2 As TipoDisegnoManiglia) As Boolean
            If utility.IsNothing(lato1) OrElse utility.IsNothing(lato2) Then Return False
            Return lato1._codice = lato2._codice
        End Operator

        Public Shared Operator <>(lato1 As TipoDisegnoManiglia, lato2 As TipoDisegnoManiglia) As Boolean
            Return Not (lato1 = lato2)
        End Operator


    End Class

    ''' <summary>
    ''' Opening type. Each instance bundles a code, its eTipoApertura family, the handle side,
    ''' whether it opens by pushing, the node kind on its left and right edges, and a hinge-side
    ''' string. Lookups go through a dictionary that is built on first use.
    ''' </summary>
    Public Class TipoApertura

        ''' <summary>
        ''' Kind of node on one vertical edge of an opening. BattenteAChiusura is the value that
        ''' isNodoSX_BattenteAChiusura and isNodoDX_BattenteAChiusura look for; every other edge is
        ''' Generico.
        ''' </summary>
        Public Enum TipoNodo
            Generico
            BattenteAChiusura
        End Enum
        Private _codice As String
        Private _descrizione As String
        Private _DDX_aperturaType As String
        Private _latoManiglia As LatoManiglia
        Private _isAperturaASpingere As Boolean
        ''' <summary>
        ''' These three fields are Friend, so other code in the assembly can read and write them
        ''' directly, bypassing the read-only properties. Because the instances are shared, writing
        ''' one of them changes that opening for every holder of it.
        ''' </summary>
        Friend _latoSX_type As TipoNodo
        Friend _latoDX_type As TipoNodo
        Friend _latoCerniere As String

        ''' <summary>
        ''' Maps each opening's codice to its instance. It stays empty until CheckDictionary first
        ''' runs.
        ''' </summary>
        Private Shared _dict As New Dictionary(Of String, TipoApertura)

        ''' <summary>
        ''' Fixed opening: no handle side, no hinge string, and Generico on both edges.
        ''' </summary>
        Friend Shared ReadOnly AperturaFisso As TipoApertura = New TipoApertura("FX", "Fisso", False, eTipoApertura.Fisso, Nothing, TipoNodo.Generico, TipoNodo.Generico, Nothing)

        ''' <summary>
        ''' DX has its handle on the left and a BattenteAChiusura node on its left edge. SX mirrors
        ''' it, with the handle on the right and the marked node on the right edge.
        ''' </summary>
        Friend Shared ReadOnly AperturaDX As TipoApertura = New TipoApertura("DX", "Destra", False, eTipoApertura.Destra, LatoManiglia.ManigliaSinistra, TipoNodo.BattenteAChiusura, TipoNodo.Generico, "DX")
        Friend Shared ReadOnly AperturaSX As TipoApertura = New TipoApertura("SX", "Sinistra", False, eTipoApertura.Destra, LatoManiglia.ManigliaDestra, TipoNodo.Generico, TipoNodo.BattenteAChiusura, "SX")

        ''' <summary>
        ''' The push variants keep the handle side and node layout of DX and SX, but set
        ''' isAperturaASpingere to True. They carry the opposite hinge string: DXSP has "SX" and
        ''' SXSP has "DX".
        ''' </summary>
        Friend Shared ReadOnly AperturaDX_a_Spingere As TipoApertura = New TipoApertura("DXSP", "Destra a Spingere", True, eTipoApertura.Destra, LatoManiglia.ManigliaSinistra, TipoNodo.BattenteAChiusura, TipoNodo.Generico, "SX")
        Friend Shared ReadOnly AperturaSX_a_Spingere As TipoApertura = New TipoApertura("SXSP", "Sinistra a Spingere", True, eTipoApertura.Destra, LatoManiglia.ManigliaDestra, TipoNodo.Generico, TipoNodo.BattenteAChiusura, "DX")

        ''' <summary>
        ''' These two are Public, unlike the other openings, and have no handle side. Only the hinge
        ''' string, "DX" or "SX", tells them apart.
        ''' </summary>
        Public Shared ReadOnly AperturaIncernierataDX As TipoApertura = New TipoApertura("IDX", "Incernierata Destra", False, eTipoApertura.Incernierata, Nothing, TipoNodo.Generico, TipoNodo.Generico, "DX")
        Public Shared ReadOnly AperturaIncernierataSX As TipoApertura = New TipoApertura("ISX", "Incernierata Sinistra", False, eTipoApertura.Incernierata, Nothing, TipoNodo.Generico, TipoNodo.Generico, "SX")


        ''' <summary>
        ''' The four VAS openings share eTipoApertura.VAS and differ by handle side. VAS, VAS_DX and
        ''' VAS_SX carry the hinge string "INF", while VASR carries "SUP" with ManigliaSotto.
        ''' </summary>
        Friend Shared ReadOnly AperturaVAS As TipoApertura = New TipoApertura("VAS", "Vasistass", False, eTipoApertura.VAS, LatoManiglia.ManigliaSopra, TipoNodo.Generico, TipoNodo.Generico, "INF")
        Friend Shared ReadOnly AperturaVAS_DX As TipoApertura = New TipoApertura("VAS_DX", "Vasistass", False, eTipoApertura.VAS, LatoManiglia.ManigliaDestra, TipoNodo.Generico, TipoNodo.Generico, "INF")
        Friend Shared ReadOnly AperturaVAS_SX As TipoApertura = New TipoApertura("VAS_SX", "Vasistass", False, eTipoApertura.VAS, LatoManiglia.ManigliaSinistra, TipoNodo.Generico, TipoNodo.Generico, "INF")
        Friend Shared ReadOnly AperturaVASR As TipoApertura = New TipoApertura("VASR", "Vasistass Rov.", False, eTipoApertura.VAS, LatoManiglia.ManigliaSotto, TipoNodo.Generico, TipoNodo.Generico, "SUP")

        ''' <summary>
        ''' Same handle side, node layout and hinge string as DX and SX, but under
        ''' eTipoApertura.ANTARIBALTA. These are the only two codes that isAperturaConDK accepts.
        ''' </summary>
        Friend Shared ReadOnly AperturaDKD As TipoApertura = New TipoApertura("DKD", "Destra Anta Ribalta", False, eTipoApertura.ANTARIBALTA, LatoManiglia.ManigliaSinistra, TipoNodo.BattenteAChiusura, TipoNodo.Generico, "DX")
        Friend Shared ReadOnly AperturaDKS As TipoApertura = New TipoApertura("DKS", "Sinistra Anta Ribalta", False, eTipoApertura.ANTARIBALTA, LatoManiglia.ManigliaDestra, TipoNodo.Generico, TipoNodo.BattenteAChiusura, "SX")

        ''' <summary>
        ''' All twelve sliding openings use eTipoApertura.Scorrevole, Generico on both edges, and no
        ''' hinge string. A VersoSX opening has its handle on the right and a VersoDX opening has it
        ''' on the left. Their codes are exactly the set that IsAperturaScorrevole tests.
        ''' </summary>
        Friend Shared ReadOnly AperturaScorrevoleVersoSX As TipoApertura = New TipoApertura("SCVSX", "Scorrevole Verso SX", False, eTipoApertura.Scorrevole, LatoManiglia.ManigliaDestra, TipoNodo.Generico, TipoNodo.Generico, Nothing)
        Friend Shared ReadOnly AperturaScorrevoleVersoDX As TipoApertura = New TipoApertura("SCVDX", "Scorrevole Verso DX", False, eTipoApertura.Scorrevole, LatoManiglia.ManigliaSinistra, TipoNodo.Generico, TipoNodo.Generico, Nothing)
        Friend Shared ReadOnly AperturaScorrevoleVersoSX_DK As TipoApertura = New TipoApertura("SCVSX_DK", "Scorrevole Verso SX con DK", False, eTipoApertura.Scorrevole, LatoManiglia.ManigliaDestra, TipoNodo.Generico, TipoNodo.Generico, Nothing)
        Friend Shared ReadOnly AperturaScorrevoleVersoDX_DK As TipoApertura = New TipoApertura("SCVDX_DK", "Scorrevole Verso DX con DK", False, eTipoApertura.Scorrevole, LatoManiglia.ManigliaSinistra, TipoNodo.Generico, TipoNodo.Generico, Nothing)
        Friend Shared ReadOnly AperturaScorrevoleParallelaVersoSX As TipoApertura = New TipoApertura("SPVSX", "Scor. Par. Verso SX", False, eTipoApertura.Scorrevole, LatoManiglia.ManigliaDestra, TipoNodo.Generico, TipoNodo.Generico, Nothing)
        Friend Shared ReadOnly AperturaScorrevoleParallelaVersoDX As TipoApertura = New TipoApertura("SPVDX", "Scor. Par. Verso DX", False, eTipoApertura.Scorrevole, LatoManiglia.ManigliaSinistra, TipoNodo.Generico, TipoNodo.Generico, Nothing)
        Friend Shared ReadOnly AperturaScorrevoleParallelaVersoSX_DK As TipoApertura = New TipoApertura("SPVSX_DK", "Scor. Par. Verso SX con DK", False, eTipoApertura.Scorrevole, LatoManiglia.ManigliaDestra, TipoNodo.Generico, TipoNodo.Generico, Nothing)
        Friend Shared ReadOnly AperturaScorrevoleParallelaVersoDX_DK As TipoApertura = New TipoApertura("SPVDX_DK", "Scor. Par. Verso DX con DK", False, eTipoApertura.Scorrevole, LatoManiglia.ManigliaSinistra, TipoNodo.Generico, TipoNodo.Generico, Nothing)
        Friend Shared ReadOnly AperturaScorrevoleAlzanteVersoSX As TipoApertura = New TipoApertura("SAVSX", "Scor. Alz. Verso SX", False, eTipoApertura.Scorrevole, LatoManiglia.ManigliaDestra, TipoNodo.Generico, TipoNodo.Generico, Nothing)
        Friend Shared ReadOnly AperturaScorrevoleAlzanteVersoDX As TipoApertura = New TipoApertura("SAVDX", "Scor. Alz. Verso DX", False, eTipoApertura.Scorrevole, LatoManiglia.ManigliaSinistra, TipoNodo.Generico, TipoNodo.Generico, Nothing)
        Friend Shared ReadOnly AperturaScorrevoleAlzanteVersoSX_DK As TipoApertura = New TipoApertura("SAVSX_DK", "Scor. Alz. Verso SX con DK", False, eTipoApertura.Scorrevole, LatoManiglia.ManigliaDestra, TipoNodo.Generico, TipoNodo.Generico, Nothing)
        Friend Shared ReadOnly AperturaScorrevoleAlzanteVersoDX_DK As TipoApertura = New TipoApertura("SAVDX_DK", "Scor. Alz. Verso DX con DK", False, eTipoApertura.Scorrevole, LatoManiglia.ManigliaSinistra, TipoNodo.Generico, TipoNodo.Generico, Nothing)

        ''' <summary>
        ''' The two BIL openings use eTipoApertura.Nessuna but still carry a handle side: left for
        ''' BILV and below for BILO.
        ''' </summary>
        Friend Shared ReadOnly AperturaBilicoVerticale As TipoApertura = New TipoApertura("BILV", "Bilico Verticale", False, eTipoApertura.Nessuna, LatoManiglia.ManigliaSinistra, TipoNodo.Generico, TipoNodo.Generico, Nothing)
        Friend Shared ReadOnly AperturaBilicoOrizzontale As TipoApertura = New TipoApertura("BILO", "Bilico Orizzontale", False, eTipoApertura.Nessuna, LatoManiglia.ManigliaSotto, TipoNodo.Generico, TipoNodo.Generico, Nothing)

        ''' <summary>
        ''' Like the BIL openings these use eTipoApertura.Nessuna, but they also have no handle side
        ''' and no hinge string. The LatoManiglia property therefore returns Nothing for them.
        ''' </summary>
        Friend Shared ReadOnly AperturaAntaFINTA As TipoApertura = New TipoApertura("NO_ANTA", "Apertura di supporto per Anta FINTA", False, eTipoApertura.Nessuna, Nothing, TipoNodo.Generico, TipoNodo.Generico, Nothing)
        Friend Shared ReadOnly AperturaLuceFissaTelaio As TipoApertura = New TipoApertura("LUCE_FX_TEL", "Apertura di supporto per Luce Fissa su Telaio", False, eTipoApertura.Nessuna, Nothing, TipoNodo.Generico, TipoNodo.Generico, Nothing)

        Friend Shared Sub NOTE_LatoManiglia()
        End Sub

        Friend Shared Sub NOTE_OpzioniAggiuntivePerAperture()
        End Sub

        Friend Shared Sub NOTE_OpzioniAggiuntivePerAperture_Integrazione()
            TipoDisegnoManiglia.NOTE_TipoDisegnoManiglia()
        End Sub

        Public Shared Sub NOTE_AperturePerAnteSpeciali()
            'INCERNIERATO su integrazione richiesta in data 30/07/2021
            'Integrazione richiesta in data 01/07/2025 --> creazione Aperture Fisse su Telaio
        End Sub

        ''' <summary>
        ''' Watch the parameter order: isAperturaASpingere comes third, before the eTipoApertura
        ''' value, and the two node kinds follow the handle side. The shared declarations above
        ''' depend on this order.
        ''' </summary>
        Private Sub New(codice As String, descrizione As String, isAperturaASpingere As Boolean, DDX_apertura As String, LatoManiglia As LatoManiglia, latoSX_type As TipoNodo, latoDX_type As TipoNodo, latoCerniere As String)
            Me._codice = codice
            Me._descrizione = descrizione
            Me._DDX_aperturaType = DDX_apertura
            Me._latoManiglia = LatoManiglia
            Me._isAperturaASpingere = isAperturaASpingere
            Me._latoSX_type = latoSX_type
            Me._latoDX_type = latoDX_type
            Me._latoCerniere = latoCerniere
        End Sub

        ''' <summary>
        ''' Builds _dict once, on the first lookup, from all 29 shared openings. An opening that is
        ''' declared but not added here cannot be found by getTipoApertura_by_Codice. The fill runs
        ''' only while the dictionary is empty.
        ''' </summary>
        Private Shared Sub CheckDictionary()
            If _dict.Count = 0 Then
                AddAperturaToDictionary(AperturaFisso)

                AddAperturaToDictionary(AperturaDX)
                AddAperturaToDictionary(AperturaSX)

                AddAperturaToDictionary(AperturaDX_a_Spingere)
                AddAperturaToDictionary(AperturaSX_a_Spingere)

                AddAperturaToDictionary(AperturaIncernierataDX)
                AddAperturaToDictionary(AperturaIncernierataSX)

                AddAperturaToDictionary(AperturaVAS)
                AddAperturaToDictionary(AperturaVAS_DX)
                AddAperturaToDictionary(AperturaVAS_SX)
                AddAperturaToDictionary(AperturaVASR)

                AddAperturaToDictionary(AperturaDKD)
                AddAperturaToDictionary(AperturaDKS)

                AddAperturaToDictionary(AperturaScorrevoleVersoSX)
                AddAperturaToDictionary(AperturaScorrevoleVersoDX)

                AddAperturaToDictionary(AperturaScorrevoleVersoSX_DK)
                AddAperturaToDictionary(AperturaScorrevoleVersoDX_DK)

                AddAperturaToDictionary(AperturaScorrevoleParallelaVersoSX)
                AddAperturaToDictionary(AperturaScorrevoleParallelaVersoDX)

                AddAperturaToDictionary(AperturaScorrevoleParallelaVersoSX_DK)
                AddAperturaToDictionary(AperturaScorrevoleParallelaVersoDX_DK)

                AddAperturaToDictionary(AperturaScorrevoleAlzanteVersoSX)
                AddAperturaToDictionary(AperturaScorrevoleAlzanteVersoDX)

                AddAperturaToDictionary(AperturaScorrevoleAlzanteVersoSX_DK)
                AddAperturaToDictionary(AperturaScorrevoleAlzanteVersoDX_DK)

                AddAperturaToDictionary(AperturaBilicoVerticale)
                AddAperturaToDictionary(AperturaBilicoOrizzontale)

                AddAperturaToDictionary(AperturaAntaFINTA)
                AddAperturaToDictionary(AperturaLuceFissaTelaio)
            End If
        End Sub

        ''' <summary>
        ''' Dictionary.Add throws ArgumentException on a repeated key. Two openings with the same
        ''' codice would therefore make the first lookup fail, so every code must be unique.
        ''' </summary>
        Private Shared Sub AddAperturaToDictionary(Apertura As TipoApertura)
            _dict.Add(Apertura.codice, Apertura)
        End Sub

        ''' <summary>
        ''' Makes sure the dictionary is filled, then looks up the code. For example, "DKS" returns
        ''' AperturaDKS, but "dks" returns Nothing because the dictionary uses the default
        ''' case-sensitive string comparer. A Nothing code makes ContainsKey throw
        ''' ArgumentNullException.
        ''' </summary>
        Friend Shared Function getTipoApertura_by_Codice(codice As String) As TipoApertura

            CheckDictionary()
            If _dict.ContainsKey(codice) Then
                Return _dict(codice)
            Else
                Return Nothing
            End If

        End Function

        Public ReadOnly Property codice As String
            Get
                Return _codice
            End Get
        End Property

        ''' <summary>
        ''' Returns the eTipoApertura value that was passed in as DDX_apertura. Several codes share
        ''' one value; for example, all twelve sliding codes carry eTipoApertura.Scorrevole.
        ''' </summary>
        Public ReadOnly Property DDX_aperturaType As String
            Get
                Return _DDX_aperturaType
            End Get
        End Property
        ''' <summary>
        ''' Returns Nothing for FX, IDX, ISX, NO_ANTA and LUCE_FX_TEL, so callers must check it
        ''' before using the handle side.
        ''' </summary>
        Public ReadOnly Property LatoManiglia As LatoManiglia
            Get
                Return _latoManiglia
            End Get
        End Property

        ''' <summary>
        ''' Among the shared openings, this is True only for DXSP and SXSP.
        ''' </summary>
        Public ReadOnly Property isAperturaASpingere As Boolean
            Get
                Return _isAperturaASpingere
            End Get
        End Property

        ''' <summary>
        ''' Checks only the DKD and DKS codes. Sliding openings whose code ends in _DK, such as
        ''' SCVSX_DK, return False here.
        ''' </summary>
        Public Function isAperturaConDK() As Boolean
            If _codice = AperturaDKD.codice OrElse
                _codice = AperturaDKS.codice Then
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Returns True for the twelve sliding codes, tested in three groups of four (SCV, SPV and
        ''' SAV, each with and without _DK). The test goes by code, not by the eTipoApertura value,
        ''' so a new sliding code must also be listed here.
        ''' </summary>
        Public Function IsAperturaScorrevole() As Boolean
            If Me._codice = AperturaScorrevoleVersoDX.codice _
                OrElse Me._codice = AperturaScorrevoleVersoDX_DK.codice _
                OrElse Me._codice = AperturaScorrevoleVersoSX.codice _
                OrElse Me._codice = AperturaScorrevoleVersoSX_DK.codice Then Return True


            If Me._codice = AperturaScorrevoleParallelaVersoDX.codice _
               OrElse Me._codice = AperturaScorrevoleParallelaVersoDX_DK.codice _
               OrElse Me._codice = AperturaScorrevoleParallelaVersoSX.codice _
               OrElse Me._codice = AperturaScorrevoleParallelaVersoSX_DK.codice Then Return True

            If Me._codice = AperturaScorrevoleAlzanteVersoDX.codice _
               OrElse Me._codice = AperturaScorrevoleAlzanteVersoDX_DK.codice _
               OrElse Me._codice = AperturaScorrevoleAlzanteVersoSX.codice _
               OrElse Me._codice = AperturaScorrevoleAlzanteVersoSX_DK.codice Then Return True

            Return False
        End Function

        ''' <summary>
        ''' True when the left edge node is BattenteAChiusura. Among the shared openings that holds
        ''' for DX, DXSP and DKD.
        ''' </summary>
        Friend Function isNodoSX_BattenteAChiusura() As Boolean
            Return Me._latoSX_type = TipoNodo.BattenteAChiusura
        End Function

        ''' <summary>
        ''' Mirror test on the right edge, true for SX, SXSP and DKS.
        ''' </summary>
        Friend Function isNodoDX_BattenteAChiusura() As Boolean
            Return Me._latoDX_type = TipoNodo.BattenteAChiusura
        End Function
        ''' <summary>
        ''' Returns the stored hinge string. In the shared declarations it is "DX", "SX", "INF",
        ''' "SUP" or Nothing; sliding, fixed and support openings carry Nothing.
        ''' </summary>
        Public ReadOnly Property LatoCerniere As String
            Get
                Return Me._latoCerniere
            End Get
        End Property

        ''' <summary>
        ''' Code comparison. False whenever utility.IsNothing holds for either operand, so = cannot
        ''' be used to test for a missing opening.
        ''' </summary>
        Public Shared Operator =(ttel1 As TipoApertura, ttel2 As TipoApertura) As Boolean
            If utility.IsNothing(ttel1) OrElse utility.IsNothing(ttel2) Then Return False
            Return ttel1._codice = ttel2._codice
        End Operator

        Public Shared Operator <>(ttel1 As TipoApertura, ttel2 As TipoApertura) As Boolean
            Return Not (ttel1 = ttel2)
        End Operator
    End Class

    ''' <summary>
    ''' Rappresenta il tipo Generale, di base, per il Calcolo
    ''' </summary>
    Public Class TipoGiunzioneBasePerCalcoli
        Private _codice As String
        Private _descrizione As String

        ''' <summary>
        ''' Three base joints: DIAG, BE and INC. Their codes coincide with those of Diagonale,
        ''' BordoEsterno and Incastro in TipoGiunzione, but the two are separate types. Converting
        ''' between them goes through the code string: for example, TipoGiunzione.Incastro.codice,
        ''' "INC", resolves here to IncastroControprofilo.
        ''' </summary>
        Private Shared _lista As New List(Of TipoGiunzioneBasePerCalcoli)
        Friend Shared ReadOnly Diagonale As TipoGiunzioneBasePerCalcoli = New TipoGiunzioneBasePerCalcoli("DIAG", "Diagonale")
        Friend Shared ReadOnly BordoEsterno As TipoGiunzioneBasePerCalcoli = New TipoGiunzioneBasePerCalcoli("BE", "Bordo Esterno")
        Friend Shared ReadOnly IncastroControprofilo As TipoGiunzioneBasePerCalcoli = New TipoGiunzioneBasePerCalcoli("INC", "Incastro Controprofilo")

        Private Sub New(codice As String, descrizione As String)
            _codice = codice
            _descrizione = descrizione
        End Sub

        ''' <summary>
        ''' Fills the list on the first call with the three shared instances, then keeps returning
        ''' the same list.
        ''' </summary>
        Private Shared Function getLista() As List(Of TipoGiunzioneBasePerCalcoli)
            If _lista.Count = 0 Then
                _lista.Add(Diagonale)
                _lista.Add(BordoEsterno)
                _lista.Add(IncastroControprofilo)
            End If
            Return _lista
        End Function

        ''' <summary>
        ''' Recupera la giunzione da usare per i calcoli in base a quella indicata nella gestione Macchine
        ''' </summary>
        Friend Shared Function getTipoGiunzione_by_Codice(codice As String) As TipoGiunzioneBasePerCalcoli
            ' Compares through the public codice property and returns the first match. Codes such
            ' as "VERT" or "TV", which exist only in TipoGiunzione, return Nothing here.
            For Each tipoGiunzione As TipoGiunzioneBasePerCalcoli In TipoGiunzioneBasePerCalcoli.getLista
                If tipoGiunzione.codice = codice Then Return tipoGiunzione
            Next
            Return Nothing
        End Function


        Public ReadOnly Property codice As String
            Get
                Return _codice
            End Get
        End Property

        ''' <summary>
        ''' Code comparison with the same utility.IsNothing rule as the other types.
        ''' </summary>
        Public Shared Operator =(val1 As TipoGiunzioneBasePerCalcoli, val2 As TipoGiunzioneBasePerCalcoli) As Boolean
            If utility.IsNothing(val1) OrElse utility.IsNothing(val2) Then Return False
            Return val1._codice = val2._codice
        End Operator

        Public Shared Operator <>(val1 As TipoGiunzioneBasePerCalcoli, val2 As TipoGiunzioneBasePerCalcoli) As Boolean
            Return Not (val1 = val2)
        End Operator


    End Class

    ''' <summary>
    ''' Rappresenta il tipo di giunzione tra gli elementi di un Riempimento Luce
    ''' </summary>
    Public Class TipoGiunzione
        Private _codice As String
        Private _descrizione As String

        ''' <summary>
        ''' Starts empty and is filled by getLista on the first lookup.
        ''' </summary>
        Private Shared _lista As New List(Of TipoGiunzione)
        ''' <summary>
        ''' Seven joint kinds. DIAG, BE and INC share their codes with TipoGiunzioneBasePerCalcoli,
        ''' while VERT, ORIZ, TV and TO exist only here.
        ''' </summary>
        Friend Shared ReadOnly Diagonale As TipoGiunzione = New TipoGiunzione("DIAG", "Diagonale")
        Friend Shared ReadOnly Verticale As TipoGiunzione = New TipoGiunzione("VERT", "Controprofilo con prevalenza del Verticale")
        Friend Shared ReadOnly Orizzontale As TipoGiunzione = New TipoGiunzione("ORIZ", "Controprofilo con prevalenza dell'Orizzontale")
        Friend Shared ReadOnly Incastro As TipoGiunzione = New TipoGiunzione("INC", "Incastro")
        Friend Shared ReadOnly BordoEsterno As TipoGiunzione = New TipoGiunzione("BE", "Bordo Esterno")
        Friend Shared ReadOnly TenoneVerticale As TipoGiunzione = New TipoGiunzione("TV", "Tenone con prevalenza visiva del Verticale")
        Friend Shared ReadOnly TenoneOrizzontale As TipoGiunzione = New TipoGiunzione("TO", "Tenone con prevalenza visiva dell'Orizzontale")

        Private Sub New(codice As String, descrizione As String)
            _codice = codice
            _descrizione = descrizione
        End Sub

        ''' <summary>
        ''' The list is filled in a different order from the declarations, with BordoEsterno and
        ''' Incastro before Verticale and Orizzontale. Because the codes are unique, lookup results
        ''' do not depend on that order.
        ''' </summary>
        Private Shared Function getLista() As List(Of TipoGiunzione)
            If _lista.Count = 0 Then
                _lista.Add(Diagonale)
                _lista.Add(BordoEsterno)
                _lista.Add(Incastro)
                _lista.Add(Verticale)
                _lista.Add(Orizzontale)
                _lista.Add(TenoneVerticale)
                _lista.Add(TenoneOrizzontale)
            End If
            Return _lista
        End Function

        ''' <summary>
        ''' Linear search by code. For example, "TO" returns TenoneOrizzontale, and any code outside
        ''' the seven returns Nothing.
        ''' </summary>
        Friend Shared Function getTipoGiunzione_by_Codice(codice As String) As TipoGiunzione
            For Each giunzione As TipoGiunzione In TipoGiunzione.getLista
                If giunzione.codice = codice Then Return giunzione
            Next
            Return Nothing
        End Function

        Public ReadOnly Property codice As String
            Get
                Return _codice
            End Get
        End Property

        ''' <summary>
        ''' Code comparison. A missing operand, as judged by utility.IsNothing, makes = False.
        ''' </summary>
        Public Shared Operator =(val1 As TipoGiunzione, val2 As TipoGiunzione) As Boolean
            If utility.IsNothing(val1) OrElse utility.IsNothing(val2) Then Return False
            Return val1._codice = val2._codice
        End Operator

        Public Shared Operator <>(val1 As TipoGiunzione, val2 As TipoGiunzione) As Boolean
            Return Not (val1 = val2)
        End Operator
    End Class


    ''' <summary>
    ''' Dimension reference with five codes: ASSE, BSUP, BINF, BDX and BSX.
    ''' </summary>
    Public Class TipoQuota
        Private codice As String
        Private descrizione As String

        Private Shared pAsse As TipoQuota = New TipoQuota("ASSE", "Asse")
        Private Shared pSuperiore As TipoQuota = New TipoQuota("BSUP", "Bordo superiore")
        Private Shared pInferiore As TipoQuota = New TipoQuota("BINF", "Bordo inferiore")
        Private Shared pDestra As TipoQuota = New TipoQuota("BDX", "Bordo destro")
        Private Shared pSinistra As TipoQuota = New TipoQuota("BSX", "Bordo sinistro")

        Private Sub New(codice As String, descrizione As String)
            Me.codice = codice
            Me.descrizione = descrizione
        End Sub

        Public Shared ReadOnly Property Asse As TipoQuota
            Get
                Return pAsse
            End Get
        End Property

        Public Shared ReadOnly Property Superiore As TipoQuota
            Get
                Return pSuperiore
            End Get
        End Property

        Public Shared ReadOnly Property Inferiore As TipoQuota
            Get
                Return pInferiore
            End Get
        End Property


        Public Shared ReadOnly Property Destra As TipoQuota
            Get
                Return pDestra
            End Get
        End Property


        Public Shared ReadOnly Property Sinistra As TipoQuota
            Get
                Return pSinistra
            End Get
        End Property


        Public Function getCodice() As String
            Return Me.codice
        End Function


        ''' <summary>
        ''' Matches each shared instance's code and returns Nothing for anything else. For example,
        ''' "BDX" returns Destra, but "DX" returns Nothing because DX is a TipoRiferimento code, not
        ''' a TipoQuota one.
        ''' </summary>
        Public Shared Function getRiferimentoFromMC(valoreMC As String) As TipoQuota
            Select Case valoreMC
                Case pAsse.codice
                    Return pAsse
                Case pSuperiore.codice
                    Return pSuperiore
                Case pInferiore.codice
                    Return pInferiore
                Case pDestra.codice
                    Return pDestra
                Case pSinistra.codice
                    Return pSinistra
                Case Else
                    Return Nothing
            End Select
        End Function

        ''' <summary>
        ''' Builds a new list on every call, in the order Asse, Superiore, Inferiore, Destra,
        ''' Sinistra. Callers may add to or remove from it without affecting later calls.
        ''' </summary>
        Public Shared Function getListaRiferiementi() As List(Of TipoQuota)
            Dim listaTipoQuota As New List(Of TipoQuota)
            listaTipoQuota.Add(pAsse)
            listaTipoQuota.Add(pSuperiore)
            listaTipoQuota.Add(pInferiore)
            listaTipoQuota.Add(pDestra)
            listaTipoQuota.Add(pSinistra)
            Return listaTipoQuota
        End Function


        Public Shared Operator =(rif1 As TipoQuota, rif2 As TipoQuota) As Boolean
            If utility.IsNothing(rif1) OrElse utility.IsNothing(rif2) Then Return False
            Return rif1.codice = rif2.codice
        End Operator

        Public Shared Operator <>(rif1 As TipoQuota, rif2 As TipoQuota) As Boolean
            ' In VB, Not binds more loosely than =, so this means Not (rif1 = rif2), as in the
            ' other classes.
            Return Not rif1 = rif2
        End Operator

    End Class

    ''' <summary>
    ''' Filling of a light opening, with six codes: V, P, GA, DOS, D and SL. The shared instances
    ''' are public fields rather than properties, and getDescrizione also exposes the description.
    ''' </summary>
    Public Class TipoRiempimentoLuce
        Private codice As String
        Private descrizione As String


        ''' <summary>
        ''' The lookup below matches against each of these fields' codice. A new filling must
        ''' therefore be given its own Case there.
        ''' </summary>
        Public Shared ReadOnly LuceVuota As TipoRiempimentoLuce = New TipoRiempimentoLuce("V", "Luce Vuota")
        Public Shared ReadOnly LuceConPannello As TipoRiempimentoLuce = New TipoRiempimentoLuce("P", "Luce con Pannello")
        Public Shared ReadOnly LuceConGruppoAnte As TipoRiempimentoLuce = New TipoRiempimentoLuce("GA", "Luce con Gruppo Ante")
        Public Shared ReadOnly LuceConDivisoreConOpzioniSpeciali As TipoRiempimentoLuce = New TipoRiempimentoLuce("DOS", "Luce con Divisore con opzioni speciali")
        Public Shared ReadOnly LuceConDivisoriPersonalizzati As TipoRiempimentoLuce = New TipoRiempimentoLuce("D", "Luce con Divisori")
        Public Shared ReadOnly LucePersonalizzataConSubLuci As TipoRiempimentoLuce = New TipoRiempimentoLuce("SL", "Luce Personalizzata con SubLuci")

        Private Sub New(codice As String, descrizione As String)
            Me.codice = codice
            Me.descrizione = descrizione
        End Sub
        Public Function getCodice() As String
            Return Me.codice
        End Function

        Public Function getDescrizione() As String
            Return Me.descrizione
        End Function

        ''' <summary>
        ''' Whole-string match only. For example, "D" returns LuceConDivisoriPersonalizzati, "DOS"
        ''' returns LuceConDivisoreConOpzioniSpeciali, and any other code returns Nothing.
        ''' </summary>
        Public Shared Function getTipoRiempimentoLuce_by_Codice(valoreMC As String) As TipoRiempimentoLuce
            Select Case valoreMC
                Case LuceVuota.codice
                    Return LuceVuota
                Case LuceConPannello.codice
                    Return LuceConPannello
                Case LuceConGruppoAnte.codice
                    Return LuceConGruppoAnte

                Case LuceConDivisoreConOpzioniSpeciali.codice
                    Return LuceConDivisoreConOpzioniSpeciali
                Case LuceConDivisoriPersonalizzati.codice
                    Return LuceConDivisoriPersonalizzati
                Case LucePersonalizzataConSubLuci.codice
                    Return LucePersonalizzataConSubLuci
                Case Else
                    Return Nothing
            End Select
        End Function

        Public Shared Operator =(val1 As TipoRiempimentoLuce, val2 As TipoRiempimentoLuce) As Boolean
            If utility.IsNothing(val1) OrElse utility.IsNothing(val2) Then Return False
            Return val1.codice = val2.codice
        End Operator

        Public Shared Operator <>(val1 As TipoRiempimentoLuce, val2 As TipoRiempimentoLuce) As Boolean
            Return Not (val1 = val2)
        End Operator
    End Class


    ''' <summary>
    ''' Positioning reference with fourteen codes in four groups: AUTO and RIP; the element
    ''' references SUP, INF, DX and SX; the frame-edge codes starting with TB; and the outer-frame
    ''' codes starting with ET.
    ''' </summary>
    Public Class TipoRiferimento
        Private codice As String
        Private descrizione As String

        ''' <summary>
        ''' AUTO can still be resolved through getRiferimentoFromMC and is still listed by
        ''' getListaRiferiementi, so a stored AUTO code still maps to an instance.
        ''' </summary>
        Private Shared pAdattaAllaLuce_DEPRECATO As TipoRiferimento = New TipoRiferimento("AUTO", "Adatta alla luce")
        Private Shared pRipartizioneDelleLuci As TipoRiferimento = New TipoRiferimento("RIP", "Ripartizione delle luci")

        Private Shared pSuperiore As TipoRiferimento = New TipoRiferimento("SUP", "Elemento superiore")
        Private Shared pInferiore As TipoRiferimento = New TipoRiferimento("INF", "Elemento inferiore")
        Private Shared pDestra As TipoRiferimento = New TipoRiferimento("DX", "Elemento a Destra")
        Private Shared pSinistra As TipoRiferimento = New TipoRiferimento("SX", "Elemento a Sinistra")

        Private Shared pTelaioBordoSUP As TipoRiferimento = New TipoRiferimento("TBSUP", "Bordo superiore del telaio")
        Private Shared pTelaioBordoINF As TipoRiferimento = New TipoRiferimento("TBINF", "Bordo inferiore del telaio")
        Private Shared pTelaioBordoSX As TipoRiferimento = New TipoRiferimento("TBSX", "Bordo sinistro del telaio")
        Private Shared pTelaioBordoDX As TipoRiferimento = New TipoRiferimento("TBDX", "Bordo destro del telaio")

        ''' <summary>
        ''' Aggiunto a fine novembre 2020
        ''' </summary>
        Private Shared pEsternoTelaioSUP As TipoRiferimento = New TipoRiferimento("ETSUP", "Bordo esterno telaio superiore del serramento")
        Private Shared pEsternoTelaioINF As TipoRiferimento = New TipoRiferimento("ETINF", "Bordo esterno telaio inferiore del serramento")
        Private Shared pEsternoTelaioSX As TipoRiferimento = New TipoRiferimento("ETSX", "Bordo esterno telaio sinistro del serramento")
        Private Shared pEsternoTelaioDX As TipoRiferimento = New TipoRiferimento("ETDX", "Bordo esterno telaio destro del serramento")


        Private Sub New(codice As String, descrizione As String)
            Me.codice = codice
            Me.descrizione = descrizione
        End Sub

        Public Shared ReadOnly Property AdattaAllaLuce_DEPRECATO As TipoRiferimento
            Get
                Return pAdattaAllaLuce_DEPRECATO
            End Get
        End Property

        Public Shared ReadOnly Property RipartizioneDelleLuci As TipoRiferimento
            Get
                Return pRipartizioneDelleLuci
            End Get
        End Property


        Public Shared ReadOnly Property Superiore As TipoRiferimento
            Get
                Return pSuperiore
            End Get
        End Property

        Public Shared ReadOnly Property Inferiore As TipoRiferimento
            Get
                Return pInferiore
            End Get
        End Property


        Public Shared ReadOnly Property Destra As TipoRiferimento
            Get
                Return pDestra
            End Get
        End Property


        Public Shared ReadOnly Property Sinistra As TipoRiferimento
            Get
                Return pSinistra
            End Get
        End Property

        Public Shared ReadOnly Property TelaioBordoSUP As TipoRiferimento
            Get
                Return pTelaioBordoSUP
            End Get
        End Property

        Public Shared ReadOnly Property TelaioBordoINF As TipoRiferimento
            Get
                Return pTelaioBordoINF
            End Get
        End Property


        Public Shared ReadOnly Property TelaioBordoSX As TipoRiferimento
            Get
                Return pTelaioBordoSX
            End Get
        End Property


        Public Shared ReadOnly Property TelaioBordoDX As TipoRiferimento
            Get
                Return pTelaioBordoDX
            End Get
        End Property


        Public Shared ReadOnly Property EsternoTelaioSUP As TipoRiferimento
            Get
                Return pEsternoTelaioSUP
            End Get
        End Property

        Public Shared ReadOnly Property EsternoTelaioINF As TipoRiferimento
            Get
                Return pEsternoTelaioINF
            End Get
        End Property


        Public Shared ReadOnly Property EsternoTelaioSX As TipoRiferimento
            Get
                Return pEsternoTelaioSX
            End Get
        End Property


        Public Shared ReadOnly Property EsternoTelaioDX As TipoRiferimento
            Get
                Return pEsternoTelaioDX
            End Get
        End Property


        Public Function getCodice() As String
            Return Me.codice
        End Function


        ''' <summary>
        ''' Covers all fourteen codes, including AUTO, and returns Nothing for anything else. Here
        ''' "SUP", "INF", "DX" and "SX" are element references, whereas TipoQuota uses BSUP, BINF,
        ''' BDX and BSX for its edges.
        ''' </summary>
        Public Shared Function getRiferimentoFromMC(valoreMC As String) As TipoRiferimento
            Select Case valoreMC
                Case pAdattaAllaLuce_DEPRECATO.codice
                    Return pAdattaAllaLuce_DEPRECATO
                Case pRipartizioneDelleLuci.codice
                    Return pRipartizioneDelleLuci
                Case pSuperiore.codice
                    Return pSuperiore
                Case pInferiore.codice
                    Return pInferiore
                Case pDestra.codice
                    Return pDestra
                Case pSinistra.codice
                    Return pSinistra
                Case pTelaioBordoSUP.codice
                    Return pTelaioBordoSUP
                Case pTelaioBordoINF.codice
                    Return pTelaioBordoINF
                Case pTelaioBordoSX.codice
                    Return pTelaioBordoSX
                Case pTelaioBordoDX.codice
                    Return pTelaioBordoDX
                Case pEsternoTelaioSUP.codice
                    Return pEsternoTelaioSUP
                Case pEsternoTelaioINF.codice
                    Return pEsternoTelaioINF
                Case pEsternoTelaioSX.codice
                    Return pEsternoTelaioSX
                Case pEsternoTelaioDX.codice
                    Return pEsternoTelaioDX
                Case Else
                    Return Nothing
            End Select
        End Function

        ''' <summary>
        ''' Restituisce la lista dei riferimenti possibili
        ''' </summary>
        Public Shared Function getListaRiferiementi() As List(Of TipoRiferimento)
            ' A new list on every call. RIP comes first and AUTO second, followed by the four
            ' element references, the four TB codes and the four ET codes, fourteen in all.
            ' Callers can change the list without affecting later calls.
            Dim listaRiferimentiStandard As New List(Of TipoRiferimento)
            listaRiferimentiStandard.Add(pRipartizioneDelleLuci)
            listaRiferimentiStandard.Add(pAdattaAllaLuce_DEPRECATO)
            listaRiferimentiStandard.Add(pSuperiore)
            listaRiferimentiStandard.Add(pInferiore)
            listaRiferimentiStandard.Add(pDestra)
            listaRiferimentiStandard.Add(pSinistra)

            listaRiferimentiStandard.Add(pTelaioBordoSUP)
            listaRiferimentiStandard.Add(pTelaioBordoINF)
            listaRiferimentiStandard.Add(pTelaioBordoSX)
            listaRiferimentiStandard.Add(pTelaioBordoDX)

            listaRiferimentiStandard.Add(pEsternoTelaioSUP)
            listaRiferimentiStandard.Add(pEsternoTelaioINF)
            listaRiferimentiStandard.Add(pEsternoTelaioSX)
            listaRiferimentiStandard.Add(pEsternoTelaioDX)

            Return listaRiferimentiStandard
        End Function


        Public Shared Operator =(rif1 As TipoRiferimento, rif2 As TipoRiferimento) As Boolean
            If utility.IsNothing(rif1) OrElse utility.IsNothing(rif2) Then Return False
            Return rif1.codice = rif2.codice
        End Operator

        Public Shared Operator <>(rif1 As TipoRiferimento, rif2 As TipoRiferimento) As Boolean
            Return Not (rif1 = rif2)
        End Operator

    End Class


    ''' <summary>
    ''' Two kinds, with the codes P and F.
    ''' </summary>
    Public Class TipoSerramento
        Private codice As String
        Private descrizione As String

        Private Shared pPorta As TipoSerramento = New TipoSerramento("P", "Porta")
        Private Shared pFinestra As TipoSerramento = New TipoSerramento("F", "Finestra")

        Private Sub New(codice As String, descrizione As String)
            Me.codice = codice
            Me.descrizione = descrizione
        End Sub

        Public Shared ReadOnly Property Porta As TipoSerramento
            Get
                Return pPorta
            End Get
        End Property

        Public Shared ReadOnly Property Finestra As TipoSerramento
            Get
                Return pFinestra
            End Get
        End Property


        Public Function getCodice() As String
            Return Me.codice
        End Function

        ''' <summary>
        ''' For example, "F" returns Finestra. Any code other than P or F returns Nothing.
        ''' </summary>
        Public Shared Function getTipo_by_Codice(valoreMC As String) As TipoSerramento
            Select Case valoreMC
                Case pPorta.codice
                    Return pPorta
                Case pFinestra.codice
                    Return pFinestra

                Case Else
                    Return Nothing
            End Select
        End Function

        ''' <summary>
        ''' Code comparison. False whenever utility.IsNothing holds for either side.
        ''' </summary>
        Public Shared Operator =(tser1 As TipoSerramento, tser2 As TipoSerramento) As Boolean
            If utility.IsNothing(tser1) OrElse utility.IsNothing(tser2) Then Return False
            Return tser1.codice = tser2.codice
        End Operator

        Public Shared Operator <>(tser1 As TipoSerramento, tser2 As TipoSerramento) As Boolean
            Return Not (tser1 = tser2)
        End Operator

    End Class

    ''' <summary>
    ''' Outline shape with the codes RT, TR, ARCOREG, ARCORIB and LSS. Two lookups,
    ''' getForma_by_Codice and getRiferimentoFromMC, return the same instance for the same code.
    ''' </summary>
    Public Class FormaSerramento
        Private codice As String
        Private descrizione As String

        ''' <summary>
        ''' Declared before the shape fields and filled lazily by getLista on first use.
        ''' </summary>
        Private Shared _lista As New List(Of FormaSerramento)

        Private Shared pRettangolare As FormaSerramento = New FormaSerramento("RT", "Forma Rettangolare")
        Private Shared pTrapezio As FormaSerramento = New FormaSerramento("TR", "Forma a Trapezio")
        Private Shared pArcoRegolare As FormaSerramento = New FormaSerramento("ARCOREG", "Forma ad Arco regolare")
        Private Shared pArcoRibassato As FormaSerramento = New FormaSerramento("ARCORIB", "Forma ad Arco ribassato")

        Private Shared pLatoSuperioreSagomato As FormaSerramento = New FormaSerramento("LSS", "Lato Superiore Sagomato")

        Private Shared Function getLista() As List(Of FormaSerramento)
            If _lista.Count = 0 Then
                _lista.Add(pRettangolare)
                _lista.Add(pTrapezio)
                _lista.Add(pArcoRegolare)
                _lista.Add(pArcoRibassato)
                _lista.Add(pLatoSuperioreSagomato)
            End If
            Return _lista
        End Function

        ''' <summary>
        ''' List-based lookup, reachable only within the assembly. Codes outside the five return
        ''' Nothing.
        ''' </summary>
        Friend Shared Function getForma_by_Codice(codice As String) As FormaSerramento
            For Each forma As FormaSerramento In FormaSerramento.getLista
                If forma.codice = codice Then Return forma
            Next
            Return Nothing
        End Function

        Private Sub New(codice As String, descrizione As String)
            Me.codice = codice
            Me.descrizione = descrizione
        End Sub

        Public Shared ReadOnly Property Rettangolare As FormaSerramento
            Get
                Return pRettangolare
            End Get
        End Property


        Public Shared ReadOnly Property Trapezio As FormaSerramento
            Get
                Return pTrapezio
            End Get
        End Property


        Public Shared ReadOnly Property ArcoRegolare As FormaSerramento
            Get
                Return pArcoRegolare
            End Get
        End Property

        Public Shared ReadOnly Property ArcoRibassato As FormaSerramento
            Get
                Return pArcoRibassato
            End Get
        End Property

        Public Shared ReadOnly Property LatoSuperioreSagomato As FormaSerramento
            Get
                Return pLatoSuperioreSagomato
            End Get
        End Property


        Public Function getCodice() As String
            Return Me.codice
        End Function

        ''' <summary>
        ''' Select Case lookup over the same five codes as getForma_by_Codice. A new shape must be
        ''' added both to getLista and to this Select Case, or the two lookups will disagree.
        ''' </summary>
        Public Shared Function getRiferimentoFromMC(valoreMC As String) As FormaSerramento
            Select Case valoreMC
                Case pRettangolare.codice
                    Return pRettangolare
                Case pTrapezio.codice
                    Return pTrapezio
                Case pArcoRegolare.codice
                    Return pArcoRegolare
                Case pArcoRibassato.codice
                    Return pArcoRibassato
                Case pLatoSuperioreSagomato.codice
                    Return pLatoSuperioreSagomato

                Case Else
                    Return Nothing
            End Select
        End Function

        Public Shared Operator =(ftel1 As FormaSerramento, ftel2 As FormaSerramento) As Boolean
            If utility.IsNothing(ftel1) OrElse utility.IsNothing(ftel2) Then Return False
            Return ftel1.codice = ftel2.codice
        End Operator

        Public Shared Operator <>(ftel1 As FormaSerramento, ftel2 As FormaSerramento) As Boolean
            Return Not (ftel1 = ftel2)
        End Operator

    End Class

    ''' <summary>
    ''' Measure basis with the codes ET, IT, EA and BT.
    ''' </summary>
    Public Class TipoMisuraSerramento
        Private codice As String
        Private descrizione As String

        Private Shared pEsternoTelaio As TipoMisuraSerramento = New TipoMisuraSerramento("ET", "Esterno Telaio")
        Private Shared pInternoTelaio As TipoMisuraSerramento = New TipoMisuraSerramento("IT", "Interno Telaio")
        Private Shared pEsternoAnte As TipoMisuraSerramento = New TipoMisuraSerramento("EA", "Esterno Ante")
        Private Shared pBattutaTelaio As TipoMisuraSerramento = New TipoMisuraSerramento("BT", "Battuta Telaio")

        Private Sub New(codice As String, descrizione As String)
            Me.codice = codice
            Me.descrizione = descrizione
        End Sub

        Public Shared ReadOnly Property EsternoTelaio As TipoMisuraSerramento
            Get
                Return pEsternoTelaio
            End Get
        End Property

        Public Shared ReadOnly Property InternoTelaio As TipoMisuraSerramento
            Get
                Return pInternoTelaio
            End Get
        End Property

        Public Shared ReadOnly Property EsternoAnte As TipoMisuraSerramento
            Get
                Return pEsternoAnte
            End Get
        End Property

        Public Shared ReadOnly Property BattutaTelaio As TipoMisuraSerramento
            Get
                Return pBattutaTelaio
            End Get
        End Property

        Public Function getCodice() As String
            Return Me.codice
        End Function

        ''' <summary>
        ''' The Case order differs from the declaration order, but the codes are unique, so for
        ''' example "EA" returns EsternoAnte regardless of its position. Unknown codes return
        ''' Nothing.
        ''' </summary>
        Public Shared Function getTipoMisura_by_codice(codice As String) As TipoMisuraSerramento
            Select Case codice
                Case pEsternoTelaio.codice
                    Return pEsternoTelaio
                Case pInternoTelaio.codice
                    Return pInternoTelaio
                Case pBattutaTelaio.codice
                    Return pBattutaTelaio
                Case pEsternoAnte.codice
                    Return pEsternoAnte
                Case Else
                    Return Nothing
            End Select
        End Function

        Public Shared Operator =(tmis1 As TipoMisuraSerramento, tmis2 As TipoMisuraSerramento) As Boolean
            If utility.IsNothing(tmis1) OrElse utility.IsNothing(tmis2) Then Return False
            Return tmis1.codice = tmis2.codice
        End Operator

        Public Shared Operator <>(tmis1 As TipoMisuraSerramento, tmis2 As TipoMisuraSerramento) As Boolean
            Return Not (tmis1 = tmis2)
        End Operator
    End Class

    ''' <summary>
    ''' Subdivision kind with the codes DM, DT, GPM and GPT. The code is exposed both by getCodice
    ''' and by the Codice property, which read the same field.
    ''' </summary>
    Public Class TipoSuddivisione
        Private _codice As String
        Private _descrizione As String

        ''' <summary>
        ''' Four public shared instances. getLista adds them to the list in this same order.
        ''' </summary>
        Public Shared ReadOnly SuddivisioneConMontantini As TipoSuddivisione = New TipoSuddivisione("DM", "Suddivisione con Montantini Centrali")
        Public Shared ReadOnly SuddivisioneConTraversini As TipoSuddivisione = New TipoSuddivisione("DT", "Suddivisione con Traversini Centrali")
        Public Shared ReadOnly SuddivisioneConGriglia_PrevaleMontanti As TipoSuddivisione = New TipoSuddivisione("GPM", "Griglia con Montantini Prevalenti")
        Public Shared ReadOnly SuddivisioneConGriglia_PrevaleTraversi As TipoSuddivisione = New TipoSuddivisione("GPT", "Griglia con Traversini Prevalenti")

        ''' <summary>
        ''' Declared after the shared instances. It is used only by getLista, which runs after all
        ''' shared initializers have finished.
        ''' </summary>
        Private Shared _lista As New List(Of TipoSuddivisione)
        Private Sub New(codice As String, descrizione As String)
            Me._codice = codice
            Me._descrizione = descrizione
        End Sub

        Public Function getCodice() As String
            Return Me._codice
        End Function

        Public ReadOnly Property Codice As String
            Get
                Return Me._codice
            End Get
        End Property

        Public ReadOnly Property Descrizione As String
            Get
                Return Me._descrizione
            End Get
        End Property

        ''' <summary>
        ''' Public, and returns the shared list itself rather than a copy. A caller that adds to or
        ''' removes from it changes what getTipoSuddivisione_by_Codice can find, and once the list
        ''' holds any item it is never refilled.
        ''' </summary>
        Public Shared Function getLista() As List(Of TipoSuddivisione)
            If _lista.Count = 0 Then
                _lista.Add(SuddivisioneConMontantini)
                _lista.Add(SuddivisioneConTraversini)

                _lista.Add(SuddivisioneConGriglia_PrevaleMontanti)
                _lista.Add(SuddivisioneConGriglia_PrevaleTraversi)
            End If
            Return _lista
        End Function

        ''' <summary>
        ''' Linear search by _codice. For example, "GPT" returns
        ''' SuddivisioneConGriglia_PrevaleTraversi, and any other code returns Nothing.
        ''' </summary>
        Friend Shared Function getTipoSuddivisione_by_Codice(codice As String) As TipoSuddivisione
            For Each suddivisione As TipoSuddivisione In TipoSuddivisione.getLista
                If suddivisione._codice = codice Then Return suddivisione
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Code comparison. If utility.IsNothing holds for either operand, = gives False and
        ''' &lt;&gt; gives True.
        ''' </summary>
        Public Shared Operator =(tmis1 As TipoSuddivisione, tmis2 As TipoSuddivisione) As Boolean
            If utility.IsNothing(tmis1) OrElse utility.IsNothing(tmis2) Then Return False
            Return tmis1._codice = tmis2._codice
        End Operator

        Public Shared Operator <>(tmis1 As TipoSuddivisione, tmis2 As TipoSuddivisione) As Boolean
            Return Not (tmis1 = tmis2)
        End Operator
    End Class

End Class
