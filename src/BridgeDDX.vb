' Supplies a window-frame structure's export data as strings and as ordering indices. Most
' instance methods pass a fixed "DDX_..." expression to the data manager taken from the structure
' at construction, and return whatever string it evaluates to. Some of these expressions get an ID
' embedded as a quoted argument. Shared helpers map a joint type to a joint/profile pair. They
' also number a frame's final lights (openings) from 1 in order of their top-left corner, and use
' that order to give each sash a running index.
Imports PelroVan.SOLVODOR3DGeometry

Public Class BridgeDDX

    ''' <summary>
    ''' Read only by getMW. All other data comes through _dataManager.
    ''' </summary>
    Private _StrutturaSerramento As StrutturaSerramento
    ''' <summary>
    ''' Captured once in the constructor, so every expression method uses the manager the structure
    ''' returned at that moment.
    ''' </summary>
    Private _dataManager As IDataManager

    Public Class TipoGiunzioneDDX
        Public TipoGiunzione As TipoGiunzioneDDX_ENUM
        Public TipoProfilo As TipoProfiloDDX_ENUM


        Public Enum TipoProfiloDDX_ENUM
            PrevaleMontante
            PrevaleTraverso
        End Enum

        Public Enum TipoGiunzioneDDX_ENUM

            Controprofilo
            DiagonaleMinizinchen
            Tenone
            ''' <summary>
            ''' Set explicitly to 9, while the other members keep their implicit values 0, 1 and 2.
            ''' </summary>
            NonDefinita = 9
        End Enum
    End Class

    Public Class LuceWithDDXIndex

        Public Luce As Luce
        ''' <summary>
        ''' Stays 0 until getListaLuciOrdinate_by_DDXIndex assigns a 1-based position.
        ''' </summary>
        Public DDXIndex As Integer = 0
    End Class

    ''' <summary>
    ''' Works as a selection sort: each pass picks, among lights not yet placed, the one whose
    ''' top-left point has the smallest X, and on equal X (via isEqual) the larger Y. For example,
    ''' A(0,100), B(0,200) and C(50,100) get the indices B=1, A=2, C=3. Lights with no inner border
    ''' are never chosen, so the result can be shorter than the input, but its indices stay
    ''' consecutive from 1.
    ''' </summary>
    Public Shared Function getListaLuciOrdinate_by_DDXIndex(ListaLuciDaOrdinare As List(Of Luce)) As List(Of LuceWithDDXIndex)

        Dim ListaDaRestituire As New List(Of LuceWithDDXIndex)
        Dim ListaIDLuciGia_Inserite As New List(Of String)

        For IndiceDDX = 1 To ListaLuciDaOrdinare.Count

            Dim LuceTHEONE As Luce = Nothing

            For Each Luce In ListaLuciDaOrdinare

                If IsNothing(Luce.getBordoInterno) Then Continue For

                ' Exclusion works by ID, so two lights that share an ID yield only one entry.
                If ListaIDLuciGia_Inserite.Contains(Luce.ID) Then Continue For

                If IsNothing(LuceTHEONE) Then
                    LuceTHEONE = Luce
                Else
                    Dim EstremoSS_LuceTHEONE As New myPoint
                    Dim EstremoSS_LuceSCANED As New myPoint

                    EstremoSS_LuceTHEONE = LuceTHEONE.getEstremoSuperioreSinistro
                    EstremoSS_LuceSCANED = Luce.getEstremoSuperioreSinistro

                    If isEqual(EstremoSS_LuceSCANED.X, EstremoSS_LuceTHEONE.X) Then
                        If EstremoSS_LuceSCANED.Y > EstremoSS_LuceTHEONE.Y Then LuceTHEONE = Luce
                    Else
                        ' This branch only runs when X differs, so the "<=" acts as a strict
                        ' "smaller X wins".
                        If EstremoSS_LuceSCANED.X <= EstremoSS_LuceTHEONE.X Then LuceTHEONE = Luce
                    End If

                End If

            Next

            ' This is Nothing once every eligible light has been placed; the remaining passes then
            ' add nothing.
            If Not IsNothing(LuceTHEONE) Then

                Dim LuceWithDDXIND As New LuceWithDDXIndex
                LuceWithDDXIND.Luce = LuceTHEONE
                LuceWithDDXIND.DDXIndex = IndiceDDX
                ListaDaRestituire.Add(LuceWithDDXIND)
                ListaIDLuciGia_Inserite.Add(LuceTHEONE.ID)
            End If
        Next

        Return ListaDaRestituire

    End Function


    Friend Sub New(StrutturaSerramento As StrutturaSerramento)
        _StrutturaSerramento = StrutturaSerramento
        _dataManager = StrutturaSerramento.getDataManager
    End Sub

    Public Function getDataManager() As IDataManager

        Return _dataManager

    End Function


    ''' <summary>
    ''' Strips any "&amp;" from the customer name before returning it.
    ''' </summary>
    Friend Function getCustomer() As String
        Return getStringaPulitaDaEventualiCaratteriNonSupportati(_dataManager.getCliente)
    End Function

    Friend Function getCFG() As String
        Return _dataManager.evaluateExpression("DDX_GetCFG()")
    End Function

    Friend Function getMateriale() As String
        Return _dataManager.evaluateExpression("DDX_GetESSENZA()")
    End Function

    Friend Function getHRD() As String
        Return _dataManager.evaluateExpression("DDX_GetHRD()")
    End Function

    Friend Function getHRDCfgExtra() As String
        Return _dataManager.evaluateExpression("DDX_GetHRDCfgExtra()")
    End Function

    Friend Function getHRDLIB() As String
        Return _dataManager.evaluateExpression("DDX_GetHRDLIB()")
    End Function


    Friend Function getCfgPins() As String
        Return _dataManager.evaluateExpression("DDX_GetCfgPINS()")
    End Function

    Friend Function getFileLAV() As String
        Return _dataManager.evaluateExpression("DDX_GetLAV()")
    End Function

    Friend Function getFileLOG() As String
        Return _dataManager.evaluateExpression("DDX_GetLOG()")
    End Function

    Friend Function getFileMAC() As String
        Return _dataManager.evaluateExpression("DDX_GetMAC()")
    End Function

    Friend Function getFinituraInterna() As String
        Return _dataManager.evaluateExpression("DDX_GetFinituraInt()")
    End Function

    Friend Function getFinituraEsterna() As String
        Return _dataManager.evaluateExpression("DDX_GetFinituraEst()")
    End Function

    ''' <summary>
    ''' Returns Nothing when the frame has no main sash group or when any step throws, because the
    ''' exception is swallowed.
    ''' </summary>
    Friend Function getMW() As String
        Try
            Dim GruppoAnte = _StrutturaSerramento.getTelaio.getGruppopAntePrincipale

            If Not IsNothing(GruppoAnte) Then
                Dim MW_Str As String
                ' The group's ID is placed inside double quotes as the expression's single string
                ' argument.
                MW_Str = _dataManager.evaluateExpression("DDX_GetMW_x_GruppoAnte(""" + GruppoAnte.getID + """)")

                Return MW_Str
            End If

        Catch ex As Exception

        End Try

        Return Nothing

    End Function

    Friend Function getProfiloTelaioMuro(LatoID As String) As String
        Return _dataManager.evaluateExpression("DDX_getProfiloTelaioMuro(""" + LatoID + """)")
    End Function

    Friend Function GrpAnte_getPrf_TEL_ANT_INF(GruppoAnteID As String)

        Return _dataManager.evaluateExpression("DDX_GRPAnte_getPrf_TEL_ANT_INF(""" + GruppoAnteID + """)")

    End Function

    Friend Function getNote() As String
        Return _dataManager.evaluateExpression("DDX_getNote()")
    End Function

    Friend Function getSezioneLatoDelTelaio(TelaioID As String, Posizione As String)
        Return _dataManager.evaluateExpression("DDX_getSezioneLatoDelTelaio(""" + TelaioID + """, """ + Posizione + """)")
    End Function

    ''' <summary>
    ''' Both Tenone cases and both Controprofilo cases differ only in which profile prevails:
    ''' vertical joints give PrevaleMontante and horizontal ones give PrevaleTraverso. Diagonale
    ''' always pairs with PrevaleMontante.
    ''' </summary>
    Public Shared Function getTipoGiunzioneDDX(TipoGiunzione As SerramentoTYPE.TipoGiunzione) As TipoGiunzioneDDX
        Dim TipoGiunzioneDaRestituire As New TipoGiunzioneDDX

        Select Case TipoGiunzione

            Case SerramentoTYPE.TipoGiunzione.Diagonale
                TipoGiunzioneDaRestituire.TipoGiunzione = TipoGiunzioneDDX.TipoGiunzioneDDX_ENUM.DiagonaleMinizinchen
                TipoGiunzioneDaRestituire.TipoProfilo = TipoGiunzioneDDX.TipoProfiloDDX_ENUM.PrevaleMontante
            Case SerramentoTYPE.TipoGiunzione.Verticale
                TipoGiunzioneDaRestituire.TipoGiunzione = TipoGiunzioneDDX.TipoGiunzioneDDX_ENUM.Controprofilo
                TipoGiunzioneDaRestituire.TipoProfilo = TipoGiunzioneDDX.TipoProfiloDDX_ENUM.PrevaleMontante
            Case SerramentoTYPE.TipoGiunzione.Orizzontale
                TipoGiunzioneDaRestituire.TipoGiunzione = TipoGiunzioneDDX.TipoGiunzioneDDX_ENUM.Controprofilo
                TipoGiunzioneDaRestituire.TipoProfilo = TipoGiunzioneDDX.TipoProfiloDDX_ENUM.PrevaleTraverso
            Case SerramentoTYPE.TipoGiunzione.TenoneVerticale
                TipoGiunzioneDaRestituire.TipoGiunzione = TipoGiunzioneDDX.TipoGiunzioneDDX_ENUM.Tenone
                TipoGiunzioneDaRestituire.TipoProfilo = TipoGiunzioneDDX.TipoProfiloDDX_ENUM.PrevaleMontante
            Case SerramentoTYPE.TipoGiunzione.TenoneOrizzontale
                TipoGiunzioneDaRestituire.TipoGiunzione = TipoGiunzioneDDX.TipoGiunzioneDDX_ENUM.Tenone
                TipoGiunzioneDaRestituire.TipoProfilo = TipoGiunzioneDDX.TipoProfiloDDX_ENUM.PrevaleTraverso

            ' Any unmapped joint type becomes NonDefinita, still paired with PrevaleMontante, so
            ' the TipoProfilo field is never left unset.
            Case Else
                TipoGiunzioneDaRestituire.TipoGiunzione = TipoGiunzioneDDX.TipoGiunzioneDDX_ENUM.NonDefinita
                TipoGiunzioneDaRestituire.TipoProfilo = TipoGiunzioneDDX.TipoProfiloDDX_ENUM.PrevaleMontante
        End Select

        Return TipoGiunzioneDaRestituire

    End Function

    ''' <summary>
    ''' Null or empty input is returned as is. Otherwise every "&amp;" is removed and no other
    ''' characters are touched.
    ''' </summary>
    Friend Shared Function getStringaPulitaDaEventualiCaratteriNonSupportati(str As String) As String

        If String.IsNullOrEmpty(str) Then Return str

        Return str.Replace("&", "")

    End Function

    ''' <summary>
    ''' Copies the frame's final lights into a list so they can be passed to the ordering routine.
    ''' </summary>
    Friend Shared Function getListaOrdinata_LuciFinaliDelTelaio_ConIndiceDDX(Telaio As Telaio) As IEnumerable(Of LuceWithDDXIndex)

        Dim ListaLuciFinaliDelTelaio As New List(Of Luce)

        For Each Luce In Telaio.getListaLuciFinaliDelTelaio_ConEsplorazioneOttimizzata
            ListaLuciFinaliDelTelaio.Add(Luce)
        Next

        Return getListaLuciOrdinate_by_DDXIndex(ListaLuciFinaliDelTelaio)

    End Function


    ''' <summary>
    ''' Counts sashes across the ordered lights, taking only lights filled with Ante and walking
    ''' each group's sashes in order. For example, if the first such light holds 2 sashes and the
    ''' second holds 3, the second sash of the second light gets index 4. Returns 0 when the sash is
    ''' not found.
    ''' </summary>
    Friend Shared Function getIndiceDDX_dell_Anta(TelaioPrincipale As Telaio, Anta As Anta) As Integer

        Dim ListaOrdinata = getListaOrdinata_LuciFinaliDelTelaio_ConIndiceDDX(TelaioPrincipale)

        Dim IndiceDDX_Anta As Integer = 0
        For Each LuceOrdinata In ListaOrdinata

            If LuceOrdinata.Luce.getTipoRiempimento = Luce.TipoRiempimentoENUM.Ante Then

                ' getAnta is addressed from 1 to getNumeroAnte inclusive.
                For AntaIterator = 1 To LuceOrdinata.Luce.gruppoAnte.getNumeroAnte

                    IndiceDDX_Anta += 1
                    If LuceOrdinata.Luce.gruppoAnte.getAnta(AntaIterator).Equals(Anta) Then Return IndiceDDX_Anta

                Next

            End If

        Next

        Return 0

    End Function


End Class
