''' <summary>
''' Builds fixed multi-line command scripts, one per public shared function, and returns each as a
''' single String. Each function creates its own private generatoreMacroComando, appends one command
''' per addMC call in the order written, and returns the joined text. No mutable state is shared
''' between calls, so repeated calls return identical text. Each script line takes one of three
''' shapes: a property assignment such as SER.L=2000, an ID assignment that binds a name to the
''' object reached by a getter chain, or an add call whose first argument introduces a new name.
''' Names are introduced this way before later lines use them as prefixes.
''' </summary>
Public Class DemoMacroComandiGestioneSerramenti
    ''' <summary>
    ''' Wood colour as "RGB: r, g, b" text, the same format the scripts use for their COLORE values.
    ''' </summary>
    Private Const coloreLegno As String = "RGB: 207, 142, 96"
    ''' <summary>
    ''' Darker variant of coloreLegno: each channel is 40 lower (207-40=167, 142-40=102, 96-40=56).
    ''' </summary>
    Private Const coloreLegnoScuro As String = "RGB: 167, 102, 56"
    ''' <summary>
    ''' Written without spaces after the commas, as in the GRL2.COLORE line further down, so both
    ''' spacings of the RGB text occur in this file.
    ''' </summary>
    Private Const coloreVetro As String = "RGB: 223,255,255"


    ''' <summary>
    ''' Accumulates command lines into one string separated by CR LF. It is private to this class,
    ''' so only the demo functions here create it.
    ''' </summary>
    Private Class generatoreMacroComando
        ''' <summary>
        ''' Holds the script built so far. It is Nothing after construction or clear, and stays
        ''' Nothing or empty until the first non-empty line is added.
        ''' </summary>
        Private mc As String
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Resets the buffer to Nothing, so getMacroComando returns Nothing until another line is
        ''' added.
        ''' </summary>
        Friend Sub clear()
            mc = Nothing
        End Sub


        ''' <summary>
        ''' Appends one line and puts vbCrLf only between lines, never before the first. Because the
        ''' first branch tests IsNullOrEmpty, an empty string added first leaves mc empty and the
        ''' next line replaces it, so leading empty lines vanish. An empty line added after text
        ''' leaves a trailing vbCrLf that the next line then follows. Example: addMC("A") then
        ''' addMC("B") gives "A" &amp; vbCrLf &amp; "B".
        ''' </summary>
        Friend Sub addMC(ByVal riga As String)
            If String.IsNullOrEmpty(mc) Then
                mc = riga
            Else
                mc = mc & vbCrLf & riga
            End If
        End Sub
        ''' <summary>
        ''' Returns the accumulated text as it stands, with no trailing line break unless an empty
        ''' line was added last. It returns Nothing if no non-empty line was ever added. Calling it
        ''' does not reset the buffer, so further addMC calls keep extending the same text.
        ''' </summary>
        Friend Function getMacroComando() As String
            Return mc
        End Function
    End Class

    ''' <summary>
    ''' Script for an ARCORIB shape with unequal side heights (H_SX 2000, H_DX 2300) and FRECCIA
    ''' 400. One montante splits the frame area, glass fills its left part, and a traverso splits
    ''' the right part into an upper and a lower area, each with glass and an inglesina.
    ''' </summary>
    Public Shared Function getMacroComandiPerDemoOLD() As String
        Dim G As New generatoreMacroComando
        ' DEFINIZIONE ID PRINCIPALE E POSIZIONE
        G.addMC("getSerramento().ID=SER")
        G.addMC("getSerramento().POSIZIONE_X=0")
        G.addMC("getSerramento().POSIZIONE_Y=0")
        ' DEFINIZIONE CARATTERISTICHE PRINCIPALI
        G.addMC("SER.TIPO=F")
        G.addMC("SER.FORMA=ARCORIB")
        G.addMC("SER.TIPO_MISURA=ET")
        G.addMC("SER.H_SX=2000")
        G.addMC("SER.H_DX=2300")
        G.addMC("SER.L=2000")
        G.addMC("SER.COLORE=RGB: 207, 142, 96")
        G.addMC("SER.FRECCIA=400")

        ' DEFINIZIONE TELAIO
        G.addMC("SER.addTelaio(TELAIO1)")
        G.addMC("TELAIO1.TIPO_TELAIO=NO_TEL")
        G.addMC("getSerramento().getTelaio().ID=TELAIO1")
        G.addMC("TELAIO1.SEZIONE=100")
        G.addMC("TELAIO1.getLuce1().ID=LUCE1")
        G.addMC("TELAIO1.TIPO_GIUNZIONE=VERT")


        ' Here the montante is added through the bare name LUCE1, whereas the later scripts write
        ' the path TELAIO1.LUCE1.
        G.addMC("LUCE1.addMontante(MNT1,UG)")
        G.addMC("MNT1.RIFERIMENTO=SX")
        G.addMC("MNT1.SEZIONE=70")
        G.addMC("MNT1.DISTANZA=200")
        ' MNT1's right and left areas receive names so that the following lines can fill or split
        ' each one separately.
        G.addMC("MNT1.getLuceDX().ID=LUCE_DX")
        G.addMC("MNT1.getLuceSX().ID=LUCE_SX")

        G.addMC("LUCE_SX.addVetro(VET1)")


        G.addMC("LUCE_DX.addTraverso(TRAV1,UG)")
        G.addMC("TRAV1.RIFERIMENTO=INF")
        G.addMC("TRAV1.SEZIONE=70")
        G.addMC("TRAV1.DISTANZA=1500")
        G.addMC("TRAV1.getLuceSUP().ID=LUCE_SUP")
        G.addMC("LUCE_SUP.addVetro(VETRO2)")
        ' addInglesina takes a new name and a number: 20 here, 30 for GRL2 below.
        G.addMC("LUCE_SUP.addInglesina(GRL1,20)")
        G.addMC("LUCE_SUP.GRL1.R/C=(2,5)")
        G.addMC("TRAV1.getLuceINF().ID=LUCE_INF")
        G.addMC("LUCE_INF.addVetro(VET2)")
        G.addMC("LUCE_INF.addInglesina(GRL2,30)")
        G.addMC("GRL2.R/C=(8,8)")
        ' Spaces surround the equals sign here, unlike most lines, and the colour uses the
        ' unspaced RGB text.
        G.addMC("GRL2.COLORE = RGB: 253,25,25")

        Return G.getMacroComando()
    End Function

    ''' <summary>
    ''' Script for an RT shape, 2000 by 2000. Two montanti and nested traversi and montanti divide
    ''' the frame area into areas named LUCE_DDX_1 to LUCE_DDX_10. LUCE_AUX_* names mark
    ''' intermediate areas that are split again, and no glass is added.
    ''' </summary>
    Public Shared Function getMacroComandiPerDemo1() As String
        Dim G As New generatoreMacroComando
        ' DEFINIZIONE ID PRINCIPALE E POSIZIONE
        G.addMC("getSerramento().ID=SER")
        G.addMC("getSerramento().POSIZIONE_X=0")
        G.addMC("getSerramento().POSIZIONE_Y=0")
        ' DEFINIZIONE CARATTERISTICHE PRINCIPALI
        G.addMC("SER.TIPO=F")
        G.addMC("SER.FORMA=RT")
        G.addMC("SER.TIPO_MISURA=ET")
        G.addMC("SER.H_SX=2000")
        G.addMC("SER.H_DX=2000")
        G.addMC("SER.L=2000")
        G.addMC("SER.COLORE=RGB: 207, 142, 96")

        ' DEFINIZIONE TELAIO
        G.addMC("SER.addTelaio(TELAIO1)")
        G.addMC("TELAIO1.TIPO_TELAIO=NO_TEL")
        G.addMC("getSerramento().getTelaio().ID=TELAIO1")
        G.addMC("TELAIO1.SEZIONE=100")
        G.addMC("TELAIO1.getLuce1().ID=LUCE1")
        G.addMC("TELAIO1.TIPO_GIUNZIONE=VERT")

        ' Montanti verticali
        G.addMC("TELAIO1.LUCE1.addMontante(MNT1,UG)")
        G.addMC("MNT1.RIFERIMENTO=SX")
        G.addMC("MNT1.SEZIONE=70")
        G.addMC("MNT1.DISTANZA=500")

        ' MNT2 uses the same path, RIFERIMENTO, SEZIONE and DISTANZA as MNT1, so the two montanti
        ' differ only by name.
        G.addMC("TELAIO1.LUCE1.addMontante(MNT2,UG)")
        G.addMC("MNT2.RIFERIMENTO=SX")
        G.addMC("MNT2.SEZIONE=70")
        G.addMC("MNT2.DISTANZA=500")

        ' Traversi orizzontali
        G.addMC("MNT1.getLuceSX().ID=LUCE_AUX_2")
        G.addMC("LUCE_AUX_2.addTraverso(TRAV1,UG)")

        G.addMC("TRAV1.RIFERIMENTO=INF")
        G.addMC("TRAV1.SEZIONE=70")
        G.addMC("TRAV1.DISTANZA=1200")
        ' Both areas of TRAV1 receive names. LUCE_AUX_3 is split again by MNT3, while LUCE_DDX_2
        ' keeps its name and is not divided further.
        G.addMC("TRAV1.getLuceINF().ID=LUCE_DDX_2")
        G.addMC("TRAV1.getLuceSUP().ID=LUCE_AUX_3")
        G.addMC("LUCE_AUX_3.addMontante(MNT3,UG)")
        G.addMC("MNT3.RIFERIMENTO=SX")
        G.addMC("MNT3.SEZIONE=70")
        G.addMC("MNT3.DISTANZA=200")
        G.addMC("MNT3.getLuceSX().ID=LUCE_DDX_1")
        G.addMC("MNT3.getLuceDX().ID=LUCE_DDX_3")

        G.addMC("MNT2.getLuceSX().ID=LUCE_AUX_4")
        G.addMC("LUCE_AUX_4.addTraverso(TRAV2,UG)")

        G.addMC("TRAV2.RIFERIMENTO=INF")
        G.addMC("TRAV2.SEZIONE=70")
        G.addMC("TRAV2.DISTANZA=1000")
        G.addMC("TRAV2.getLuceSUP().ID=LUCE_DDX_4")
        G.addMC("TRAV2.getLuceINF().ID=LUCE_AUX_5")
        G.addMC("LUCE_AUX_5.addTraverso(TRAV3,UG)")
        G.addMC("TRAV3.RIFERIMENTO=INF")
        G.addMC("TRAV3.SEZIONE=70")
        G.addMC("TRAV3.DISTANZA=500")
        G.addMC("TRAV3.getLuceSUP().ID=LUCE_DDX_5")
        G.addMC("TRAV3.getLuceINF().ID=LUCE_DDX_6")

        ' MNT2 DX
        G.addMC("MNT2.getLuceDX().ID=LUCE_AUX_6")
        G.addMC("LUCE_AUX_6.addTraverso(TRAV4,UG)")
        G.addMC("TRAV4.RIFERIMENTO=INF")
        G.addMC("TRAV4.SEZIONE=70")
        G.addMC("TRAV4.DISTANZA=800")
        G.addMC("TRAV4.getLuceSUP().ID=LUCE_DDX_7")
        G.addMC("TRAV4.getLuceINF().ID=LUCE_AUX_7")
        G.addMC("LUCE_AUX_7.addMontante(MNT4,UG)")
        G.addMC("MNT4.RIFERIMENTO=SX")
        G.addMC("MNT4.SEZIONE=70")
        G.addMC("MNT4.DISTANZA=300")
        G.addMC("MNT4.getLuceSX().ID=LUCE_DDX_8")
        G.addMC("MNT4.getLuceDX().ID=LUCE_AUX_7")

        G.addMC("LUCE_AUX_7.addMontante(MNT5,UG)")
        G.addMC("MNT5.RIFERIMENTO=SX")
        G.addMC("MNT5.SEZIONE=70")
        ' At 150, MNT5 has the smallest DISTANZA in this script. Its two areas become LUCE_DDX_9
        ' and LUCE_DDX_10, the last names in the sequence.
        G.addMC("MNT5.DISTANZA=150")
        G.addMC("MNT5.getLuceSX().ID=LUCE_DDX_9")
        G.addMC("MNT5.getLuceDX().ID=LUCE_DDX_10")


        Return G.getMacroComando()
    End Function
    ''' <summary>
    ''' Same ARCORIB base as getMacroComandiPerDemoOLD (H_SX 2000, H_DX 2300, FRECCIA 400). Three
    ''' montanti and four traversi divide the area into eight named areas, LUCE_DDX_1 to LUCE_DDX_8,
    ''' and no glass is added.
    ''' </summary>
    Public Shared Function getMacroComandiPerDemo1_esempio1() As String
        Dim G As New generatoreMacroComando
        ' DEFINIZIONE ID PRINCIPALE E POSIZIONE
        G.addMC("getSerramento().ID=SER")
        G.addMC("getSerramento().POSIZIONE_X=0")
        G.addMC("getSerramento().POSIZIONE_Y=0")
        ' DEFINIZIONE CARATTERISTICHE PRINCIPALI
        G.addMC("SER.TIPO=F")
        G.addMC("SER.FORMA=ARCORIB")
        G.addMC("SER.TIPO_MISURA=ET")
        G.addMC("SER.H_SX=2000")
        G.addMC("SER.H_DX=2300")
        G.addMC("SER.L=2000")
        G.addMC("SER.COLORE=RGB: 207, 142, 96")
        G.addMC("SER.FRECCIA=400")

        ' DEFINIZIONE TELAIO
        G.addMC("SER.addTelaio(TELAIO1)")
        G.addMC("TELAIO1.TIPO_TELAIO=NO_TEL")
        G.addMC("getSerramento().getTelaio().ID=TELAIO1")
        G.addMC("TELAIO1.SEZIONE=100")
        G.addMC("TELAIO1.getLuce1().ID=LUCE1")
        G.addMC("TELAIO1.TIPO_GIUNZIONE=VERT")
        ' MONTANTE PRINCIPALE A SX
        G.addMC("TELAIO1.LUCE1.addMontante(MNT1,UG)")
        G.addMC("MNT1.RIFERIMENTO=SX")
        G.addMC("MNT1.SEZIONE=70")
        G.addMC("MNT1.DISTANZA=200")
        G.addMC("MNT1.getLuceSX().ID=LUCE_AUX")

        ' TRAVERSO PRINCIPALE 1
        G.addMC("LUCE_AUX.addTraverso(TRAV1,UG)")
        G.addMC("TRAV1.RIFERIMENTO=INF")
        G.addMC("TRAV1.SEZIONE=70")
        G.addMC("TRAV1.DISTANZA=1500")
        G.addMC("TRAV1.getLuceSUP().ID=LUCE_DDX_1")
        ' TRAV1 leaves LUCE_AUX1 below it. TRAV2, at DISTANZA 500, then splits LUCE_AUX1 into
        ' LUCE_DDX_2 and LUCE_DDX_3.
        G.addMC("TRAV1.getLuceINF().ID=LUCE_AUX1")

        ' TRAVERSO PRINCIPALE 2
        G.addMC("LUCE_AUX1.addTraverso(TRAV2,UG)")
        G.addMC("TRAV2.RIFERIMENTO=INF")
        G.addMC("TRAV2.SEZIONE=70")
        G.addMC("TRAV2.DISTANZA=500")
        G.addMC("TRAV2.getLuceSUP().ID=LUCE_DDX_2")
        G.addMC("TRAV2.getLuceINF().ID=LUCE_DDX_3")


        ' MONTANTE PRINCIPALE A DX
        G.addMC("MNT1.getLuceDX().ID=LUCE_AUX2")

        ' TRAVERSO PRINCIPALE 3
        G.addMC("LUCE_AUX2.addTraverso(TRAV3,UG)")
        G.addMC("TRAV3.RIFERIMENTO=INF")
        G.addMC("TRAV3.SEZIONE=70")
        G.addMC("TRAV3.DISTANZA=1200")
        G.addMC("TRAV3.getLuceSUP().ID=LUCE_DDX_4")
        G.addMC("TRAV3.getLuceINF().ID=LUCE_AUX3")

        ' MONTANTE PER SUDDIVISIONE DDX1-DDX2-DDX3
        G.addMC("LUCE_AUX3.addMontante(MNT2,UG)")
        G.addMC("MNT2.RIFERIMENTO=SX")
        G.addMC("MNT2.SEZIONE=70")
        G.addMC("MNT2.DISTANZA=500")
        G.addMC("MNT2.getLuceSX().ID=LUCE_DDX_5")
        G.addMC("MNT2.getLuceDX().ID=LUCE_AUX4")


        ' TRAVERSO PIU' PICCOLO PER SUDDIVISIONE DDX3-DDX4
        G.addMC("LUCE_AUX4.addTraverso(TRAV4,UG)")
        G.addMC("TRAV4.RIFERIMENTO=INF")
        G.addMC("TRAV4.SEZIONE=70")
        G.addMC("TRAV4.DISTANZA=250")
        ' Unlike the other traversi here, the lower area is named first and kept as LUCE_DDX_7,
        ' while the upper area LUCE_AUX5 is split again by MNT3.
        G.addMC("TRAV4.getLuceINF().ID=LUCE_DDX_7")
        G.addMC("TRAV4.getLuceSUP().ID=LUCE_AUX5")

        G.addMC("LUCE_AUX5.addMontante(MNT3,UG)")
        G.addMC("MNT3.RIFERIMENTO=SX")
        G.addMC("MNT3.SEZIONE=70")
        G.addMC("MNT3.DISTANZA=200")
        G.addMC("MNT3.getLuceSX().ID=LUCE_DDX_6")
        G.addMC("MNT3.getLuceDX().ID=LUCE_DDX_8")

        Return G.getMacroComando()
    End Function
    ''' <summary>
    ''' Script with SER.TIPO=P and an RT shape with heights 2000 and 2300. A montante separates a
    ''' left area, which gets two INF affiancati and glass, from a right area. TRAV1 at 1500 splits
    ''' the right area into an upper group of one anta and a lower group of two ante. Each lower
    ''' anta is divided into glass above and a bugna below.
    ''' </summary>
    Public Shared Function getMacroComandiPerDemo1_OK() As String
        Dim G As New generatoreMacroComando
        ' DEFINIZIONE ID PRINCIPALE E POSIZIONE
        G.addMC("getSerramento().ID=SER")
        G.addMC("getSerramento().POSIZIONE_X=0")
        G.addMC("getSerramento().POSIZIONE_Y=0")
        ' DEFINIZIONE CARATTERISTICHE PRINCIPALI
        G.addMC("SER.TIPO=P")
        G.addMC("SER.FORMA=RT")
        G.addMC("SER.TIPO_MISURA=ET")
        G.addMC("SER.H_SX=2000")
        G.addMC("SER.H_DX=2300")
        G.addMC("SER.L=2000")
        G.addMC("SER.COLORE=RGB: 207, 142, 96")

        ' DEFINIZIONE TELAIO
        G.addMC("SER.addTelaio(TELAIO1)")
        G.addMC("TELAIO1.TIPO_TELAIO=NO_TEL")
        G.addMC("getSerramento().getTelaio().ID=TELAIO1")
        G.addMC("TELAIO1.SEZIONE=100")
        G.addMC("TELAIO1.getLuce1().ID=LUCE1")
        G.addMC("TELAIO1.TIPO_GIUNZIONE=VERT")

        ' MONTANTE PRINCIPALE
        G.addMC("TELAIO1.LUCE1.addMontante(MNT1,UG)")
        G.addMC("MNT1.RIFERIMENTO=SX")
        G.addMC("MNT1.SEZIONE=70")
        G.addMC("MNT1.DISTANZA=200")
        G.addMC("MNT1.getLuceSX().ID=LUCE_SX")
        ' Both affiancati use side INF and SEZIONE 80 and are added to the same area before its
        ' glass.
        G.addMC("LUCE_SX.addAffiancatoInterno(ZOC1,INF)")
        G.addMC("ZOC1.SEZIONE=80")
        G.addMC("LUCE_SX.addAffiancatoInterno(ZOC2,INF)")
        G.addMC("ZOC2.SEZIONE=80")

        G.addMC("LUCE_SX.addVetro(VET1)")

        ' MODIFICA MONTANTE PRINCIPALE
        G.addMC("MNT1.getLuceDX().ID=LUCE_DX")

        ' TRAVERSO PRINCIPALE
        G.addMC("LUCE_DX.addTraverso(TRAV1,UG)")
        G.addMC("TRAV1.RIFERIMENTO=INF")
        G.addMC("TRAV1.SEZIONE=70")
        G.addMC("TRAV1.DISTANZA=1500")
        G.addMC("TRAV1.getLuceSUP().ID=LUCE_SUP")
        G.addMC("TRAV1.getLuceINF().ID=LUCE_INF")

        ' APERTURA SOPRALUCE
        G.addMC("LUCE_SUP.addGruppoAnte(SOPRALUCE)")
        ' Spaces surround the equals sign here, unlike the matching NUMERO_ANTE line of the lower
        ' group.
        G.addMC("SOPRALUCE.NUMERO_ANTE = 1")
        ' In every script here, getAnta picks ante by position starting from 1, up to the
        ' NUMERO_ANTE value set just before.
        G.addMC("SOPRALUCE.getAnta(1).ID=ANTA_SUP")
        G.addMC("ANTA_SUP.getTelaio().SEZIONE=40")
        G.addMC("ANTA_SUP.MODO_APERTURA=VAS")
        G.addMC("ANTA_SUP.getTelaio().getLuce1().ID=LUCE_ANTA_SUP")
        G.addMC("LUCE_ANTA_SUP.addVetro(VETRO1)")

        ' NUMERO_ANTE DELLA LUCE INFERIORE
        G.addMC("LUCE_INF.addGruppoAnte(GRP_ANTE_PRINC)")
        G.addMC("GRP_ANTE_PRINC.NUMERO_ANTE=2")
        G.addMC("GRP_ANTE_PRINC.getAnta(1).ID=ANTA_SX")
        G.addMC("GRP_ANTE_PRINC.getAnta(2).ID=ANTA_DX")
        G.addMC("ANTA_SX.MODO_APERTURA=DX")
        G.addMC("ANTA_SX.L=800")
        ' ANTA_SX gets a frame through addTelaio and is then addressed both as ANTA_SX.A1_TEL and
        ' through getTelaio(). ANTA_DX has no addTelaio line and is reached only through
        ' getTelaio().
        G.addMC("ANTA_SX.addTelaio(A1_TEL)")
        G.addMC("ANTA_SX.A1_TEL.SEZIONE=60")
        G.addMC("ANTA_SX.getTelaio().TIPO_GIUNZIONE=VERT")
        G.addMC("ANTA_DX.MODO_APERTURA=SX")
        G.addMC("ANTA_DX.getTelaio().SEZIONE=60")
        G.addMC("ANTA_DX.getTelaio().TIPO_GIUNZIONE=VERT")

        '---DIVISIONI---
        G.addMC("ANTA_SX.getTelaio().getLuce1().ID=ASX_LUCE1")
        G.addMC("ANTA_DX.getTelaio().getLuce1().ID=ADX_LUCE1")
        ' DIVISIONE LUCE A DX
        G.addMC("ADX_LUCE1.addTraverso(TRAV_ADX,UG)")
        G.addMC("TRAV_ADX.RIFERIMENTO=INF")
        G.addMC("TRAV_ADX.SEZIONE=70")
        G.addMC("TRAV_ADX.DISTANZA=500")
        G.addMC("TRAV_ADX.getLuceSUP().ID=A2_LUCE_SUP")
        G.addMC("TRAV_ADX.getLuceINF().ID=A2_LUCE_INF")
        ' FINALIZZAZIONE DIVISIONE A DX
        G.addMC("A2_LUCE_SUP.addVetro(VET1)")
        ' The second argument of addBugna differs between the two ante: DIAM here, X for the left
        ' anta.
        G.addMC("A2_LUCE_INF.addBugna(BUG1,DIAM)")
        ' DIVISIONE LUCE A SX
        G.addMC("ASX_LUCE1.addTraverso(TRAV_ASX,UG)")
        G.addMC("TRAV_ASX.RIFERIMENTO=INF")
        G.addMC("TRAV_ASX.SEZIONE=70")
        G.addMC("TRAV_ASX.DISTANZA=500")
        G.addMC("TRAV_ASX.getLuceSUP().ID=A1_LUCE_SUP")
        G.addMC("TRAV_ASX.getLuceINF().ID=A1_LUCE_INF")
        ' FINALIZZAZIONE DIVISIONE A SX
        G.addMC("A1_LUCE_SUP.addVetro(VET1)")
        G.addMC("A1_LUCE_INF.addBugna(BUG1,X)")



        Return G.getMacroComando()
    End Function
    ''' <summary>
    ''' Script for a TR shape 1800 wide, with heights 2200 and 2300, built on the layout of
    ''' getMacroComandiPerDemo1_OK. The upper area holds two glazed ante with handle side and
    ''' opening mode set. The lower ante carry inglesine on their glazed upper parts, and the right
    ''' lower anta also gets a handle side and a combined opening mode.
    ''' </summary>
    Public Shared Function getMacroComandiPerDemo2() As String
        Dim G As New generatoreMacroComando
        ' DEFINIZIONE ID PRINCIPALE E POSIZIONE
        G.addMC("getSerramento().ID=SER")
        G.addMC("getSerramento().POSIZIONE_X=0")
        G.addMC("getSerramento().POSIZIONE_Y=0")
        ' DEFINIZIONE CARATTERISTICHE PRINCIPALI
        G.addMC("SER.TIPO=F")
        G.addMC("SER.FORMA=TR")
        G.addMC("SER.TIPO_MISURA=ET")
        G.addMC("SER.H_SX=2200")
        G.addMC("SER.H_DX=2300")

        G.addMC("SER.L=1800")
        ' TIPO_MISURA is set a second time with the same value, ET. The repeat also appears in
        ' most of the scripts that follow.
        G.addMC("SER.TIPO_MISURA=ET")
        G.addMC("SER.COLORE=RGB: 207, 142, 96")

        ' DEFINIZIONE TELAIO
        G.addMC("SER.addTelaio(TELAIO1)")
        G.addMC("TELAIO1.TIPO_TELAIO=NO_TEL")
        G.addMC("getSerramento().getTelaio().ID=TELAIO1")
        G.addMC("TELAIO1.SEZIONE=100")
        G.addMC("TELAIO1.getLuce1().ID=LUCE1")

        ' MONTANTE PRINCIPALE SX
        G.addMC("TELAIO1.LUCE1.addMontante(MNT1,UG)")
        ' Montante properties are reached through the full path TELAIO1.LUCE1.MNT1 here, not
        ' through the bare MNT1 used in the earlier scripts.
        G.addMC("TELAIO1.LUCE1.MNT1.RIFERIMENTO=SX")
        G.addMC("TELAIO1.LUCE1.MNT1.SEZIONE=70")
        G.addMC("TELAIO1.LUCE1.MNT1.DISTANZA=200")

        G.addMC("MNT1.getLuceSX().ID=LUCE_SX")
        G.addMC("LUCE_SX.addAffiancatoInterno(ZOC1,INF)")
        G.addMC("ZOC1.SEZIONE=80")
        G.addMC("LUCE_SX.addAffiancatoInterno(ZOC2,INF)")
        G.addMC("ZOC2.SEZIONE=80")


        G.addMC("LUCE_SX.addVetro(VET1)")

        ' MONTANTE PRINCIPALE DX
        G.addMC("MNT1.getLuceDX().ID=LUCE_DX")

        ' TRAVERSO PRINCIPALE
        G.addMC("LUCE_DX.addTraverso(TRAV1,UG)")
        G.addMC("TRAV1.RIFERIMENTO=INF")
        G.addMC("TRAV1.SEZIONE=70")
        G.addMC("TRAV1.DISTANZA=1500")
        G.addMC("TRAV1.getLuceSUP().ID=LUCE_SUP")
        G.addMC("TRAV1.getLuceINF().ID=LUCE_INF")

        ' APERTURA DOPPIA SOPRALUCE
        G.addMC("LUCE_SUP.addGruppoAnte(SOPRALUCE)")
        ' BATTUTA is assigned on the area LUCE_SUP with 25, whereas getMacroComandiPerDemo2_OK
        ' assigns it on the group SOPRALUCE with 30.
        G.addMC("LUCE_SUP.BATTUTA=25")
        G.addMC("SOPRALUCE.NUMERO_ANTE=2")
        G.addMC("SOPRALUCE.getAnta(1).ID=ANTA_SUP_SX")
        G.addMC("SOPRALUCE.getAnta(2).ID=ANTA_SUP_DX")

        ' Both upper ante get TIPO F, handle side SOP and mode VT. Only their L differs: 700 here
        ' and 650 for ANTA_SUP_DX.
        G.addMC("ANTA_SUP_SX.L=700")
        G.addMC("ANTA_SUP_SX.TIPO=F")
        G.addMC("ANTA_SUP_SX.LATO_MANIGLIA=SOP")
        G.addMC("ANTA_SUP_SX.MODO_APERTURA=VT")
        G.addMC("ANTA_SUP_SX.getTelaio().SEZIONE=50")

        G.addMC("ANTA_SUP_DX.L=650")
        G.addMC("ANTA_SUP_DX.TIPO=F")
        G.addMC("ANTA_SUP_DX.LATO_MANIGLIA=SOP")
        G.addMC("ANTA_SUP_DX.MODO_APERTURA=VT")
        G.addMC("ANTA_SUP_DX.getTelaio().SEZIONE=50")

        '   VETRATA INTERNA
        G.addMC("ANTA_SUP_DX.getTelaio().getLuce1().ID=LUCE_DX_PROVA")
        G.addMC("LUCE_DX_PROVA.addVetro(VETRO1)")
        G.addMC("ANTA_SUP_SX.getTelaio().getLuce1().ID=LUCE_SX_PROVA")
        G.addMC("LUCE_SX_PROVA.addVetro(VETRO2)")

        ' NUMERO_ANTE DELLA LUCE INFERIORE
        G.addMC("LUCE_INF.addGruppoAnte(GRP_ANTE_PRINC)")
        G.addMC("GRP_ANTE_PRINC.NUMERO_ANTE=2")
        G.addMC("GRP_ANTE_PRINC.getAnta(1).ID=ANTA_SX")
        G.addMC("GRP_ANTE_PRINC.getAnta(2).ID=ANTA_DX")

        '---ANTA_SX---
        G.addMC("ANTA_SX.L=700")
        G.addMC("ANTA_SX.TIPO=F")
        ' telaio ANTA_SX
        G.addMC("ANTA_SX.addTelaio(A1_TEL)")
        ' MODO_APERTURA comes after addTelaio here, while ANTA_DX below sets its mode before its
        ' frame section.
        G.addMC("ANTA_SX.MODO_APERTURA=DX")
        G.addMC("ANTA_SX.A1_TEL.SEZIONE=60")

        '---ANTA_DX---
        G.addMC("ANTA_DX.L=550")
        G.addMC("ANTA_DX.TIPO=F")
        G.addMC("ANTA_DX.LATO_MANIGLIA=SX")
        ' Combined mode SXVT, with LATO_MANIGLIA SX set on the line before.
        G.addMC("ANTA_DX.MODO_APERTURA=SXVT")
        G.addMC("ANTA_DX.getTelaio().SEZIONE=60")


        '---DIVISIONI---       ***
        G.addMC("ANTA_SX.getTelaio().getLuce1().ID=ASX_LUCE1")
        G.addMC("ANTA_DX.getTelaio().getLuce1().ID=ADX_LUCE1")
        ' DIVISIONE LUCE A DX
        G.addMC("ADX_LUCE1.addTraverso(TRAV_ADX,UG)")
        G.addMC("TRAV_ADX.RIFERIMENTO=INF")
        G.addMC("TRAV_ADX.SEZIONE=70")
        G.addMC("TRAV_ADX.DISTANZA=500")
        G.addMC("TRAV_ADX.getLuceSUP().ID=A2_LUCE_SUP")
        G.addMC("TRAV_ADX.getLuceINF().ID=A2_LUCE_INF")
        ' FINALIZZAZIONE DIVISIONE A DX
        G.addMC("A2_LUCE_SUP.addVetro(VET1)")
        G.addMC("A2_LUCE_SUP.addInglesina(GRL1,20)")
        G.addMC("GRL1.R/C=(3,3)")
        G.addMC("A2_LUCE_INF.addBugna(BUG1,DIAM)")
        ' DIVISIONE LUCE A SX
        G.addMC("ASX_LUCE1.addTraverso(TRAV_ASX,UG)")
        G.addMC("TRAV_ASX.RIFERIMENTO=INF")
        G.addMC("TRAV_ASX.SEZIONE=70")
        G.addMC("TRAV_ASX.DISTANZA=500")
        G.addMC("TRAV_ASX.getLuceSUP().ID=A1_LUCE_SUP")
        G.addMC("TRAV_ASX.getLuceINF().ID=A1_LUCE_INF")
        ' FINALIZZAZIONE DIVISIONE A SX
        G.addMC("A1_LUCE_SUP.addVetro(VET1)")

        G.addMC("A1_LUCE_SUP.addInglesina(GRL2,20)")
        G.addMC("GRL2.R/C=(3,3)")

        G.addMC("A1_LUCE_INF.addBugna(BUG1,X)")

        Return G.getMacroComando()
    End Function
    ''' <summary>
    ''' Variant of getMacroComandiPerDemo2 with an RT shape and heights 2100 and 2000. The upper
    ''' ante get no opening or handle settings, the lower ante are reached directly through
    ''' LUCE_INF, the lower ante's frame sections are 50, and no inglesine are added.
    ''' </summary>
    Public Shared Function getMacroComandiPerDemo2_OK() As String
        Dim G As New generatoreMacroComando
        ' DEFINIZIONE ID PRINCIPALE E POSIZIONE
        G.addMC("getSerramento().ID=SER")
        G.addMC("getSerramento().POSIZIONE_X=0")
        G.addMC("getSerramento().POSIZIONE_Y=0")
        ' DEFINIZIONE CARATTERISTICHE PRINCIPALI
        G.addMC("SER.TIPO=F")
        G.addMC("SER.FORMA=RT")
        G.addMC("SER.TIPO_MISURA=ET")
        G.addMC("SER.H_SX=2100")
        G.addMC("SER.H_DX=2000")

        G.addMC("SER.L=1800")
        G.addMC("SER.TIPO_MISURA=ET")
        G.addMC("SER.COLORE=RGB: 207, 142, 96")

        ' DEFINIZIONE TELAIO
        G.addMC("SER.addTelaio(TELAIO1)")
        G.addMC("TELAIO1.TIPO_TELAIO=NO_TEL")
        G.addMC("getSerramento().getTelaio().ID=TELAIO1")
        G.addMC("TELAIO1.SEZIONE=100")
        G.addMC("TELAIO1.getLuce1().ID=LUCE1")

        ' MONTANTE PRINCIPALE SX
        G.addMC("TELAIO1.LUCE1.addMontante(MNT1,UG)")
        G.addMC("TELAIO1.LUCE1.MNT1.RIFERIMENTO=SX")
        G.addMC("TELAIO1.LUCE1.MNT1.SEZIONE=70")
        G.addMC("TELAIO1.LUCE1.MNT1.DISTANZA=200")

        G.addMC("MNT1.getLuceSX().ID=LUCE_SX")
        G.addMC("LUCE_SX.addAffiancatoInterno(ZOC1,INF)")
        G.addMC("ZOC1.SEZIONE=80")
        G.addMC("LUCE_SX.addAffiancatoInterno(ZOC2,INF)")
        G.addMC("ZOC2.SEZIONE=80")


        G.addMC("LUCE_SX.addVetro(VET1)")

        ' MONTANTE PRINCIPALE DX
        G.addMC("MNT1.getLuceDX().ID=LUCE_DX")

        ' TRAVERSO PRINCIPALE
        G.addMC("LUCE_DX.addTraverso(TRAV1,UG)")
        G.addMC("TRAV1.RIFERIMENTO=INF")
        G.addMC("TRAV1.SEZIONE=70")
        G.addMC("TRAV1.DISTANZA=1500")
        G.addMC("TRAV1.getLuceSUP().ID=LUCE_SUP")
        G.addMC("TRAV1.getLuceINF().ID=LUCE_INF")

        ' APERTURA DOPPIA SOPRALUCE
        G.addMC("LUCE_SUP.addGruppoAnte(SOPRALUCE)")
        ' BATTUTA is set on the group SOPRALUCE here, not on its area.
        G.addMC("SOPRALUCE.BATTUTA=30")
        G.addMC("SOPRALUCE.NUMERO_ANTE=2")
        G.addMC("SOPRALUCE.getAnta(1).ID=ANTA_SUP_SX")
        G.addMC("SOPRALUCE.getAnta(2).ID=ANTA_SUP_DX")

        G.addMC("ANTA_SUP_SX.L=700")
        G.addMC("ANTA_SUP_SX.TIPO=F")
        G.addMC("ANTA_SUP_SX.getTelaio().SEZIONE=50")

        G.addMC("ANTA_SUP_DX.L=650")
        G.addMC("ANTA_SUP_DX.TIPO=F")
        G.addMC("ANTA_SUP_DX.getTelaio().SEZIONE=50")

        '   VETRATA INTERNA
        G.addMC("ANTA_SUP_DX.getTelaio().getLuce1().ID=LUCE_DX_PROVA")
        G.addMC("LUCE_DX_PROVA.addVetro(VETRO1)")
        G.addMC("ANTA_SUP_SX.getTelaio().getLuce1().ID=LUCE_SX_PROVA")
        G.addMC("LUCE_SX_PROVA.addVetro(VETRO2)")

        ' NUMERO_ANTE DELLA LUCE INFERIORE
        G.addMC("LUCE_INF.NUMERO_ANTE=2")
        G.addMC("LUCE_INF.getAnta(1).ID=ANTA_SX")
        G.addMC("LUCE_INF.getAnta(2).ID=ANTA_DX")

        '---ANTA_SX---
        G.addMC("ANTA_SX.L=700")
        G.addMC("ANTA_SX.TIPO=F")
        ' telaio ANTA_SX
        G.addMC("ANTA_SX.addTelaio(A1_TEL)")
        ' Both lower ante use section 50 here, against 60 in getMacroComandiPerDemo2.
        G.addMC("ANTA_SX.A1_TEL.SEZIONE=50")

        '---ANTA_DX---
        G.addMC("ANTA_DX.L=550")
        G.addMC("ANTA_DX.TIPO=F")
        G.addMC("ANTA_DX.getTelaio().SEZIONE=50")


        '---DIVISIONI---       ***
        G.addMC("ANTA_SX.getTelaio().getLuce1().ID=ASX_LUCE1")
        G.addMC("ANTA_DX.getTelaio().getLuce1().ID=ADX_LUCE1")
        ' DIVISIONE LUCE A DX
        G.addMC("ADX_LUCE1.addTraverso(TRAV_ADX,UG)")
        G.addMC("TRAV_ADX.RIFERIMENTO=INF")
        G.addMC("TRAV_ADX.SEZIONE=70")
        G.addMC("TRAV_ADX.DISTANZA=500")
        G.addMC("TRAV_ADX.getLuceSUP().ID=A2_LUCE_SUP")
        G.addMC("TRAV_ADX.getLuceINF().ID=A2_LUCE_INF")
        ' FINALIZZAZIONE DIVISIONE A DX
        G.addMC("A2_LUCE_SUP.addVetro(VET1)")
        G.addMC("A2_LUCE_INF.addBugna(BUG1,DIAM)")
        ' DIVISIONE LUCE A SX
        G.addMC("ASX_LUCE1.addTraverso(TRAV_ASX,UG)")
        G.addMC("TRAV_ASX.RIFERIMENTO=INF")
        G.addMC("TRAV_ASX.SEZIONE=70")
        G.addMC("TRAV_ASX.DISTANZA=500")
        G.addMC("TRAV_ASX.getLuceSUP().ID=A1_LUCE_SUP")
        G.addMC("TRAV_ASX.getLuceINF().ID=A1_LUCE_INF")
        ' FINALIZZAZIONE DIVISIONE A SX
        G.addMC("A1_LUCE_SUP.addVetro(VET1)")

        G.addMC("A1_LUCE_INF.addBugna(BUG1,X)")
        Return G.getMacroComando()
    End Function
    ''' <summary>
    ''' Script with TIPO P and an RT shape, 1800 by 2000. The left area has glass with a (4,2)
    ''' inglesina. The area above TRAV1 is fixed glass with its own inglesina instead of ante. The
    ''' two lower ante are each split into glass above and a bugna below.
    ''' </summary>
    Public Shared Function getMacroComandiPerDemo3() As String
        Dim G As New generatoreMacroComando
        ' DEFINIZIONE ID PRINCIPALE E POSIZIONE
        G.addMC("getSerramento().ID=SER")
        G.addMC("getSerramento().POSIZIONE_X=0")
        G.addMC("getSerramento().POSIZIONE_Y=0")
        ' DEFINIZIONE CARATTERISTICHE PRINCIPALI
        G.addMC("SER.TIPO=P")
        G.addMC("SER.FORMA=RT")
        G.addMC("SER.TIPO_MISURA=ET")
        G.addMC("SER.H_SX=2000")

        G.addMC("SER.H_DX=2000")

        G.addMC("SER.L=1800")
        G.addMC("SER.TIPO_MISURA=ET")
        G.addMC("SER.COLORE=RGB: 207, 142, 96")

        ' DEFINIZIONE TELAIO
        G.addMC("SER.addTelaio(TELAIO1)")
        G.addMC("TELAIO1.TIPO_TELAIO=NO_TEL")
        G.addMC("getSerramento().getTelaio().ID=TELAIO1")
        G.addMC("TELAIO1.SEZIONE=100")
        G.addMC("TELAIO1.getLuce1().ID=LUCE1")

        ' MONTANTE PRINCIPALE SX
        G.addMC("TELAIO1.LUCE1.addMontante(MNT1,UG)")
        G.addMC("TELAIO1.LUCE1.MNT1.RIFERIMENTO=SX")
        G.addMC("TELAIO1.LUCE1.MNT1.SEZIONE=70")
        G.addMC("TELAIO1.LUCE1.MNT1.DISTANZA=200")

        G.addMC("MNT1.getLuceSX().ID=LUCE_SX")
        G.addMC("LUCE_SX.addAffiancatoInterno(ZOC1,INF)")
        G.addMC("ZOC1.SEZIONE=80")
        G.addMC("LUCE_SX.addAffiancatoInterno(ZOC2,INF)")
        G.addMC("ZOC2.SEZIONE=80")


        G.addMC("LUCE_SX.addVetro(VET1)")
        ' The inglesina is added after the glass in the same area, the same order used in the
        ' other scripts.
        G.addMC("LUCE_SX.addInglesina(GRL1,20)")
        G.addMC("GRL1.R/C=(4,2)")

        ' MONTANTE PRINCIPALE DX
        G.addMC("MNT1.getLuceDX().ID=LUCE_DX")

        ' TRAVERSO PRINCIPALE
        G.addMC("LUCE_DX.addTraverso(TRAV1,UG)")
        G.addMC("TRAV1.RIFERIMENTO=INF")
        G.addMC("TRAV1.SEZIONE=70")
        G.addMC("TRAV1.DISTANZA=1500")
        G.addMC("TRAV1.getLuceSUP().ID=LUCE_SUP")
        G.addMC("TRAV1.getLuceINF().ID=LUCE_INF")

        ' SOPRALUCE VETRATA INTERNA
        G.addMC("LUCE_SUP.addVetro(VET1)")
        G.addMC("LUCE_SUP.addInglesina(GRL2,20)")
        G.addMC("GRL2.R/C=(2,3)")

        'NUMERO_ANTE DELLA LUCE INFERIORE
        G.addMC("LUCE_INF.addGruppoAnte(GRP_ANTE_PRINC)")
        G.addMC("GRP_ANTE_PRINC.NUMERO_ANTE=2")
        G.addMC("GRP_ANTE_PRINC.getAnta(1).ID=ANTA_SX")
        G.addMC("GRP_ANTE_PRINC.getAnta(2).ID=ANTA_DX")

        '---ANTA_SX---
        G.addMC("ANTA_SX.L=700")
        G.addMC("ANTA_SX.TIPO=F")
        ' telaio ANTA_SX
        G.addMC("ANTA_SX.addTelaio(A1_TEL)")
        G.addMC("ANTA_SX.A1_TEL.SEZIONE=50")

        '---ANTA_DX---
        G.addMC("ANTA_SX.MODO_APERTURA=DXVT")
        G.addMC("ANTA_SX.LATO_MANIGLIA=DX")

        G.addMC("ANTA_DX.L=550")
        G.addMC("ANTA_DX.TIPO=F")
        G.addMC("ANTA_DX.getTelaio().SEZIONE=50")
        G.addMC("ANTA_DX.MODO_APERTURA=SXVT")
        '---DIVISIONI---       ***
        G.addMC("ANTA_SX.getTelaio().getLuce1().ID=ASX_LUCE1")
        G.addMC("ANTA_DX.getTelaio().getLuce1().ID=ADX_LUCE1")
        ' DIVISIONE LUCE A DX
        G.addMC("ADX_LUCE1.addTraverso(TRAV_ADX,UG)")
        G.addMC("TRAV_ADX.RIFERIMENTO=INF")
        G.addMC("TRAV_ADX.SEZIONE=70")
        G.addMC("TRAV_ADX.DISTANZA=500")
        G.addMC("TRAV_ADX.getLuceSUP().ID=A2_LUCE_SUP")
        G.addMC("TRAV_ADX.getLuceINF().ID=A2_LUCE_INF")
        ' FINALIZZAZIONE DIVISIONE A DX
        G.addMC("A2_LUCE_SUP.addVetro(VET1)")
        G.addMC("A2_LUCE_INF.addBugna(BUG1,DIAM)")
        ' DIVISIONE LUCE A SX
        G.addMC("ASX_LUCE1.addTraverso(TRAV_ASX,UG)")
        G.addMC("TRAV_ASX.RIFERIMENTO=INF")
        G.addMC("TRAV_ASX.SEZIONE=70")
        G.addMC("TRAV_ASX.DISTANZA=500")
        G.addMC("TRAV_ASX.getLuceSUP().ID=A1_LUCE_SUP")
        G.addMC("TRAV_ASX.getLuceINF().ID=A1_LUCE_INF")
        ' FINALIZZAZIONE DIVISIONE A SX
        G.addMC("A1_LUCE_SUP.addVetro(VET1)")
        G.addMC("A1_LUCE_INF.addBugna(BUG1,X)")

        Return G.getMacroComando()
    End Function
    ''' <summary>
    ''' ARCOREG shape with heights 1800 and 2800, width 1500 and frame type STD. The script stops
    ''' after TRAV_ADX divides ADX_LUCE1, so no glass, bugne or inglesine are added. ASX_LUCE1 is
    ''' named but not divided.
    ''' </summary>
    Public Shared Function getMacroComandiPerDemo4() As String
        Dim G As New generatoreMacroComando
        ' DEFINIZIONE ID PRINCIPALE E POSIZIONE
        G.addMC("getSerramento().ID=SER")
        G.addMC("getSerramento().POSIZIONE_X=0")
        G.addMC("getSerramento().POSIZIONE_Y=0")
        ' DEFINIZIONE CARATTERISTICHE PRINCIPALI
        G.addMC("SER.TIPO=P")
        G.addMC("SER.FORMA=ARCOREG")
        G.addMC("SER.TIPO_MISURA=ET")
        G.addMC("SER.H_SX=1800")
        G.addMC("SER.H_DX=2800")

        G.addMC("SER.L=1500")
        G.addMC("SER.TIPO_MISURA=ET")
        G.addMC("SER.COLORE=RGB: 207, 142, 96")

        ' DEFINIZIONE TELAIO
        G.addMC("SER.addTelaio(TELAIO1)")
        ' Frame type is STD here and in getMacroComandiPerDemo5, and NO_TEL in the earlier
        ' scripts.
        G.addMC("TELAIO1.TIPO_TELAIO=STD")
        G.addMC("getSerramento().getTelaio().ID=TELAIO1")
        G.addMC("TELAIO1.SEZIONE=100")
        G.addMC("TELAIO1.getLuce1().ID=LUCE1")


        ' MONTANTE PRINCIPALE SX
        G.addMC("TELAIO1.LUCE1.addMontante(MNT1,UG)")
        G.addMC("TELAIO1.LUCE1.MNT1.RIFERIMENTO=SX")
        G.addMC("TELAIO1.LUCE1.MNT1.SEZIONE=70")
        G.addMC("TELAIO1.LUCE1.MNT1.DISTANZA=200")

        G.addMC("MNT1.getLuceSX().ID=LUCE_SX")

        G.addMC("LUCE_SX.addAffiancatoInterno(ZOC1,INF)")
        G.addMC("ZOC1.SEZIONE=80")
        G.addMC("LUCE_SX.addAffiancatoInterno(ZOC2,INF)")
        G.addMC("ZOC2.SEZIONE=80")

        ' MONTANTE PRINCIPALE DX
        G.addMC("MNT1.getLuceDX().ID=LUCE_DX")

        ' TRAVERSO PRINCIPALE
        G.addMC("LUCE_DX.addTraverso(TRAV1,UG)")
        G.addMC("TRAV1.RIFERIMENTO=INF")
        G.addMC("TRAV1.SEZIONE=70")
        ' The main traverso uses DISTANZA 1600, against 1500 in the preceding scripts.
        G.addMC("TRAV1.DISTANZA=1600")
        G.addMC("TRAV1.getLuceSUP().ID=LUCE_SUP")
        G.addMC("TRAV1.getLuceINF().ID=LUCE_INF")

        ' NUMERO_ANTE DELLA LUCE INFERIORE
        G.addMC("LUCE_INF.addGruppoAnte(GRP_ANTE_PRINC)")
        G.addMC("GRP_ANTE_PRINC.NUMERO_ANTE=2")
        G.addMC("GRP_ANTE_PRINC.getAnta(1).ID=ANTA_SX")
        G.addMC("GRP_ANTE_PRINC.getAnta(2).ID=ANTA_DX")

        '---ANTA_SX---
        G.addMC("ANTA_SX.L=650")
        G.addMC("ANTA_SX.TIPO=F")
        ' telaio ANTA_SX
        G.addMC("ANTA_SX.addTelaio(A1_TEL)")
        G.addMC("ANTA_SX.A1_TEL.SEZIONE=50")

        '---ANTA_DX---
        G.addMC("ANTA_DX.L=550")
        G.addMC("ANTA_DX.TIPO=F")
        G.addMC("ANTA_DX.getTelaio().SEZIONE=50")

        '---DIVISIONI---       ***

        G.addMC("ANTA_SX.getTelaio().getLuce1().ID=ASX_LUCE1")
        G.addMC("ANTA_DX.getTelaio().getLuce1().ID=ADX_LUCE1")
        ' DIVISIONE LUCE A DX
        G.addMC("ADX_LUCE1.addTraverso(TRAV_ADX,UG)")
        G.addMC("TRAV_ADX.RIFERIMENTO=INF")
        G.addMC("TRAV_ADX.SEZIONE=70")
        G.addMC("TRAV_ADX.DISTANZA=500")
        G.addMC("TRAV_ADX.getLuceSUP().ID=A2_LUCE_SUP")
        G.addMC("TRAV_ADX.getLuceINF().ID=A2_LUCE_INF")

        Return G.getMacroComando()
    End Function
    ''' <summary>
    ''' ARCORIB shape with equal heights of 1800, width 2200 and FRECCIA 400. It uses a darker
    ''' colour and an STD frame with DIAG joints. The group of two ante sits directly in MNT1's
    ''' right area, with no main traverso.
    ''' </summary>
    Public Shared Function getMacroComandiPerDemo5() As String
        Dim G As New generatoreMacroComando
        ' DEFINIZIONE ID PRINCIPALE E POSIZIONE
        G.addMC("getSerramento().ID=SER")
        G.addMC("getSerramento().POSIZIONE_X=0")
        G.addMC("getSerramento().POSIZIONE_Y=0")
        ' DEFINIZIONE CARATTERISTICHE PRINCIPALI
        G.addMC("SER.TIPO=P")
        G.addMC("SER.FORMA=ARCORIB")
        G.addMC("SER.TIPO_MISURA=ET")
        G.addMC("SER.H_SX=1800")
        G.addMC("SER.H_DX=1800")
        G.addMC("SER.L=2200")
        G.addMC("SER.FRECCIA=400")
        G.addMC("SER.TIPO_MISURA=ET")
        ' This colour text differs from both coloreLegno and coloreLegnoScuro.
        G.addMC("SER.COLORE=RGB: 107, 68, 42")

        ' DEFINIZIONE TELAIO
        G.addMC("SER.addTelaio(TELAIO1)")
        G.addMC("TELAIO1.TIPO_TELAIO=STD")
        ' DIAG joint type, whereas the other scripts that set TIPO_GIUNZIONE use VERT. The line
        ' comes right after the addTelaio line that introduces TELAIO1 and before TELAIO1's ID
        ' line.
        G.addMC("TELAIO1.TIPO_GIUNZIONE=DIAG")
        G.addMC("getSerramento().getTelaio().ID=TELAIO1")
        G.addMC("TELAIO1.SEZIONE=100")
        G.addMC("TELAIO1.getLuce1().ID=LUCE1")


        ' MONTANTE PRINCIPALE SX
        G.addMC("TELAIO1.LUCE1.addMontante(MNT1,UG)")
        G.addMC("TELAIO1.LUCE1.MNT1.RIFERIMENTO=SX")
        G.addMC("TELAIO1.LUCE1.MNT1.SEZIONE=70")
        G.addMC("TELAIO1.LUCE1.MNT1.DISTANZA=200")

        G.addMC("MNT1.getLuceSX().ID=LUCE_SX")

        G.addMC("LUCE_SX.addAffiancatoInterno(ZOC1,INF)")
        G.addMC("ZOC1.SEZIONE=80")
        G.addMC("LUCE_SX.addAffiancatoInterno(ZOC2,INF)")
        G.addMC("ZOC2.SEZIONE=80")

        ' MONTANTE PRINCIPALE DX
        G.addMC("MNT1.getLuceDX().ID=LUCE_DX")

        ' GRUPPO_ANTE SENZA TRAVERSO PRINCIPALE
        G.addMC("LUCE_DX.addGruppoAnte(GRP_ANTE_PRINC)")
        G.addMC("GRP_ANTE_PRINC.NUMERO_ANTE=2")
        G.addMC("GRP_ANTE_PRINC.getAnta(1).ID=ANTA_SX")
        G.addMC("GRP_ANTE_PRINC.getAnta(2).ID=ANTA_DX")

        '---ANTA_SX---
        G.addMC("ANTA_SX.L=650")
        G.addMC("ANTA_SX.TIPO=F")
        ' telaio ANTA_SX
        G.addMC("ANTA_SX.addTelaio(A1_TEL)")
        G.addMC("ANTA_SX.A1_TEL.SEZIONE=50")

        '---ANTA_DX---
        G.addMC("ANTA_DX.L=550")
        G.addMC("ANTA_DX.TIPO=F")
        G.addMC("ANTA_DX.getTelaio().SEZIONE=50")

        '---DIVISIONI---       ***

        G.addMC("ANTA_SX.getTelaio().getLuce1().ID=ASX_LUCE1")
        G.addMC("ANTA_DX.getTelaio().getLuce1().ID=ADX_LUCE1")
        ' DIVISIONE LUCE A DX
        G.addMC("ADX_LUCE1.addTraverso(TRAV_ADX,UG)")
        G.addMC("TRAV_ADX.RIFERIMENTO=INF")
        G.addMC("TRAV_ADX.SEZIONE=70")
        G.addMC("TRAV_ADX.DISTANZA=500")
        G.addMC("TRAV_ADX.getLuceSUP().ID=A2_LUCE_SUP")
        G.addMC("TRAV_ADX.getLuceINF().ID=A2_LUCE_INF")


        Return G.getMacroComando()
    End Function
    ''' <summary>
    ''' RT shape, 1500 by 2000, with no frame. It binds the whole area through
    ''' SER.getLuceSerramento() and adds eight affiancati with SEZIONE 80. There are two per side,
    ''' added by cycling through INF, SUP, SX and DX twice.
    ''' </summary>
    Public Shared Function getMacroComandiPerDemo6() As String
        Dim G As New generatoreMacroComando
        ' DEFINIZIONE ID PRINCIPALE E POSIZIONE
        G.addMC("getSerramento().ID=SER")
        G.addMC("getSerramento().POSIZIONE_X=0")
        G.addMC("getSerramento().POSIZIONE_Y=0")
        ' DEFINIZIONE CARATTERISTICHE PRINCIPALI
        G.addMC("SER.TIPO=P")
        G.addMC("SER.FORMA=RT")
        G.addMC("SER.TIPO_MISURA=ET")
        G.addMC("SER.H_SX=2000")

        G.addMC("SER.H_DX=2000")
        G.addMC("SER.L=1500")
        G.addMC("SER.TIPO_MISURA=ET")
        G.addMC("SER.COLORE=RGB: 207, 142, 96")

        ' Seleziono luce serramento e inserisco Affiancati
        G.addMC("SER.getLuceSerramento().ID=LUCE_SER")
        G.addMC("LUCE_SER.addAffiancatoInterno(ZOC1,INF)")
        G.addMC("ZOC1.SEZIONE=80")
        G.addMC("LUCE_SER.addAffiancatoInterno(TRAV_AF1,SUP)")
        G.addMC("TRAV_AF1.SEZIONE=80")
        ' The side argument is one of INF, SUP, SX and DX. Each affiancato gets its SEZIONE on the
        ' line right after it is added.
        G.addMC("LUCE_SER.addAffiancatoInterno(MONT_AF1,SX)")
        G.addMC("MONT_AF1.SEZIONE=80")
        G.addMC("LUCE_SER.addAffiancatoInterno(MONT_AF2,DX)")
        G.addMC("MONT_AF2.SEZIONE=80")
        G.addMC("LUCE_SER.addAffiancatoInterno(ZOC2,INF)")
        G.addMC("ZOC2.SEZIONE=80")
        G.addMC("LUCE_SER.addAffiancatoInterno(TRAV_AF2,SUP)")
        G.addMC("TRAV_AF2.SEZIONE=80")
        G.addMC("LUCE_SER.addAffiancatoInterno(MONT_AF3,SX)")
        G.addMC("MONT_AF3.SEZIONE=80")
        G.addMC("LUCE_SER.addAffiancatoInterno(MONT_AF4,DX)")
        G.addMC("MONT_AF4.SEZIONE=80")

        Return G.getMacroComando()
    End Function
    ''' <summary>
    ''' Same eight affiancati as getMacroComandiPerDemo6, two per side with SEZIONE 80, but added
    ''' grouped by side (SX, DX, INF, SUP) instead of cycling. The two scripts therefore differ only
    ''' in the order of the add lines and in which names go to which side.
    ''' </summary>
    Public Shared Function getMacroComandiPerDemo7() As String
        Dim G As New generatoreMacroComando
        ' DEFINIZIONE ID PRINCIPALE E POSIZIONE
        G.addMC("getSerramento().ID=SER")
        G.addMC("getSerramento().POSIZIONE_X=0")
        G.addMC("getSerramento().POSIZIONE_Y=0")
        ' DEFINIZIONE CARATTERISTICHE PRINCIPALI
        G.addMC("SER.TIPO=P")
        G.addMC("SER.FORMA=RT")
        G.addMC("SER.TIPO_MISURA=ET")
        G.addMC("SER.H_SX=2000")

        G.addMC("SER.H_DX=2000")
        G.addMC("SER.L=1500")
        G.addMC("SER.TIPO_MISURA=ET")
        G.addMC("SER.COLORE=RGB: 207, 142, 96")

        ' Seleziono luce serramento e inserisco Affiancati
        G.addMC("SER.getLuceSerramento().ID=LUCE_SER")
        G.addMC("LUCE_SER.addAffiancatoInterno(MONT_AF1,SX)")
        G.addMC("MONT_AF1.SEZIONE=80")
        ' MONT_AF2 is on SX here, whereas in getMacroComandiPerDemo6 the same name is on DX.
        G.addMC("LUCE_SER.addAffiancatoInterno(MONT_AF2,SX)")
        G.addMC("MONT_AF2.SEZIONE=80")
        G.addMC("LUCE_SER.addAffiancatoInterno(MONT_AF3,DX)")
        G.addMC("MONT_AF3.SEZIONE=80")
        G.addMC("LUCE_SER.addAffiancatoInterno(MONT_AF4,DX)")
        G.addMC("MONT_AF4.SEZIONE=80")
        G.addMC("LUCE_SER.addAffiancatoInterno(ZOC1,INF)")
        G.addMC("ZOC1.SEZIONE=80")
        G.addMC("LUCE_SER.addAffiancatoInterno(ZOC2,INF)")
        G.addMC("ZOC2.SEZIONE=80")
        G.addMC("LUCE_SER.addAffiancatoInterno(TRAV_AF1,SUP)")
        G.addMC("TRAV_AF1.SEZIONE=80")
        G.addMC("LUCE_SER.addAffiancatoInterno(TRAV_AF2,SUP)")
        G.addMC("TRAV_AF2.SEZIONE=80")

        Return G.getMacroComando()
    End Function
    ''' <summary>
    ''' The shortest script: 13 lines, so the returned string holds 12 vbCrLf separators. After the
    ''' base properties it binds LUCE_SER and fills it with the single panel PAN1.
    ''' </summary>
    Public Shared Function getMacroComandiPerDemo8() As String
        Dim G As New generatoreMacroComando
        ' DEFINIZIONE ID PRINCIPALE E POSIZIONE
        G.addMC("getSerramento().ID=SER")
        G.addMC("getSerramento().POSIZIONE_X=0")
        G.addMC("getSerramento().POSIZIONE_Y=0")
        ' DEFINIZIONE CARATTERISTICHE PRINCIPALI
        G.addMC("SER.TIPO=P")
        G.addMC("SER.FORMA=RT")
        G.addMC("SER.TIPO_MISURA=ET")
        G.addMC("SER.H_SX=2000")

        G.addMC("SER.H_DX=2000")
        G.addMC("SER.L=1500")
        G.addMC("SER.TIPO_MISURA=ET")
        G.addMC("SER.COLORE=RGB: 207, 142, 96")
        G.addMC("SER.getLuceSerramento().ID=LUCE_SER")
        G.addMC("LUCE_SER.addPannello(PAN1)")

        Return G.getMacroComando()
    End Function
    ''' <summary>
    ''' Adds only two affiancati to the frameless area, one SX and one DX, both with SEZIONE 100.
    ''' The returned text has 16 lines.
    ''' </summary>
    Public Shared Function getMacroComandiPerDemo9() As String
        Dim G As New generatoreMacroComando
        ' DEFINIZIONE ID PRINCIPALE E POSIZIONE
        G.addMC("getSerramento().ID=SER")
        G.addMC("getSerramento().POSIZIONE_X=0")
        G.addMC("getSerramento().POSIZIONE_Y=0")
        ' DEFINIZIONE CARATTERISTICHE PRINCIPALI
        G.addMC("SER.TIPO=P")
        G.addMC("SER.FORMA=RT")
        G.addMC("SER.TIPO_MISURA=ET")

        G.addMC("SER.H_SX=2000")

        G.addMC("SER.H_DX=2000")
        G.addMC("SER.L=1500")
        G.addMC("SER.TIPO_MISURA=ET")
        G.addMC("SER.COLORE=RGB: 207, 142, 96")
        G.addMC("SER.getLuceSerramento().ID=LUCE_SER")

        G.addMC("LUCE_SER.addAffiancatoInterno(MONT_AF1,SX)")
        G.addMC("MONT_AF1.SEZIONE=100")

        G.addMC("LUCE_SER.addAffiancatoInterno(MONT_AF2,DX)")
        G.addMC("MONT_AF2.SEZIONE=100")

        Return G.getMacroComando()
    End Function
End Class
