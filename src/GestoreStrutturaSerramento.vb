''' <summary>
''' Keeps one window structure (StrutturaSerramento), built with a reference back to this manager,
''' together with an optional DDX structure and a CAD/CAM ID mapping that are always set as a pair.
''' impostaStrutturaSerramento is the main build path: it expands demo macro keys, applies the macro
''' commands, numbers the nesting depth of every item, generates the elements, and then has the data
''' manager drop properties whose item IDs no longer exist. The PIM methods either return a single
''' draw command for an image resource read from a property, or build the PIM dynamically and
''' resolve the item at a clicked point. Inner-border queries are routed to the DDX main frame or to
''' a DDX sash found through the mapping.
''' </summary>
Public Class GestoreStrutturaSerramento

    Private _serramento As StrutturaSerramento = Nothing

    Private _dataManager As IDataManager
    Private _GestImg As New GestoreImmagineSerramento


    Private _CADCAM_Mapping As Dictionary(Of String, String) = Nothing
    Private _DDX_StrutturaSerramento As DDX_StrutturaSerramento = Nothing

    ''' <summary>
    ''' The parameterless constructor is private, so every instance must be given a data manager,
    ''' although Nothing is accepted and checked before cleanup.
    ''' </summary>
    Private Sub New()

    End Sub

    Public Sub New(dm As IDataManager)
        _dataManager = dm
        ' Passing Me gives the structure a reference back to this manager from the moment it
        ' exists.
        _serramento = New StrutturaSerramento(Me)
    End Sub

    Public Sub ResetAll()
        If Not utility.IsNothing(_serramento) Then
            _serramento.ResetAll()
        End If
    End Sub

    Public Function getDataManager() As IDataManager
        Return _dataManager
    End Function

    Public Function getStrutturaSerramento() As StrutturaSerramento
        Return _serramento
    End Function

    ''' <summary>
    ''' Passing Nothing for the structure makes hasStrutturaDDX return False; passing Nothing for
    ''' the mapping makes getDddxID_from_Mapping return Nothing for every item.
    ''' </summary>
    Public Sub setDDX_StrutturaSerramento(DDX_StrutturaSerramento As DDX_StrutturaSerramento, CADCAM_Mapping As Dictionary(Of String, String))
        _CADCAM_Mapping = CADCAM_Mapping
        _DDX_StrutturaSerramento = DDX_StrutturaSerramento
    End Sub

    Public Function hasStrutturaDDX() As Boolean
        Return Not utility.IsNothing(_DDX_StrutturaSerramento)
    End Function

    Public Function getDDX_StrutturaSerramento() As DDX_StrutturaSerramento
        Return _DDX_StrutturaSerramento
    End Function

    Public Sub impostaStrutturaSerramento(macroComandi As String)
        developer.AAA_GestioneScuri_DaSistemareSubito()
        ' The match is trimmed and case-insensitive, so " macro:demo3" is replaced by the demo 3
        ' script; a value with the prefix but no matching case, such as "MACRO:DEMO10", is left
        ' unchanged and applied as it is.
        If Not (utility.IsNothing(macroComandi)) AndAlso macroComandi.Trim.ToUpper.StartsWith("MACRO:DEMO") Then
            Select Case macroComandi.Trim.ToUpper
                Case "MACRO:DEMO1" : macroComandi = DemoMacroComandiGestioneSerramenti.getMacroComandiPerDemo1()
                Case "MACRO:DEMO2" : macroComandi = DemoMacroComandiGestioneSerramenti.getMacroComandiPerDemo2()
                Case "MACRO:DEMO3" : macroComandi = DemoMacroComandiGestioneSerramenti.getMacroComandiPerDemo3()
                Case "MACRO:DEMO4" : macroComandi = DemoMacroComandiGestioneSerramenti.getMacroComandiPerDemo4()
                Case "MACRO:DEMO5" : macroComandi = DemoMacroComandiGestioneSerramenti.getMacroComandiPerDemo5()
                Case "MACRO:DEMO6" : macroComandi = DemoMacroComandiGestioneSerramenti.getMacroComandiPerDemo6()
                Case "MACRO:DEMO7" : macroComandi = DemoMacroComandiGestioneSerramenti.getMacroComandiPerDemo7()
                Case "MACRO:DEMO8" : macroComandi = DemoMacroComandiGestioneSerramenti.getMacroComandiPerDemo8()
                Case "MACRO:DEMO9" : macroComandi = DemoMacroComandiGestioneSerramenti.getMacroComandiPerDemo9()
            End Select
        End If

        ' Macros are applied first because the depth numbering and element generation below both
        ' walk the tree these commands build.
        _serramento.applicaMacroComandi(macroComandi)
        ' The root item gets level 1, its direct children level 2, and so on.
        AssegnaLivelloDiAnnidamentoDegliSerItems_RIC(_serramento.getSerramento, 1)


        Dim geneSerr As New GeneratoreElementiSerramento
        geneSerr.generaElementi(_serramento)


        ' Cleanup runs only after generation, so the ID list reflects the final tree; without a
        ' data manager it is skipped.
        If Not utility.IsNothing(_dataManager) Then
            Dim listID As List(Of String) = _serramento.getListOfAllExistingSubItemsID()
            _dataManager.ClearOrphanProperties(listID)
        End If
    End Sub

    ''' <summary>
    ''' Applies commands only, with no depth numbering, element generation or property cleanup.
    ''' </summary>
    Public Sub applicaMacrocomandi(macroComandi As String)
        _serramento.applicaMacroComandi(macroComandi)
    End Sub
    Public Sub forzaGenerazioneElementiGraficiPerDisegnoLavorazioni()
        GeneratoreElementiSerramento.generaElementiGrafici_x_Lavorazioni(_serramento)
    End Sub

    Public Function getMC_from_Struttura() As String
        Return _serramento.getMacroComandi()
    End Function

    ''' <summary>
    ''' The defaults of -999 mean no point was clicked, because a selection is looked up only when
    ''' both coordinates are above -999.
    ''' </summary>
    Public Function GetPIMSerramento(opzioni As List(Of String), Optional selectObject_X As Integer = -999, Optional selectObject_Y As Integer = -999) As ProductInformationModeling
        Return GetPIMSerramento_con_OggettoSelezionato(opzioni, selectObject_X, selectObject_Y)
    End Function

    Public Function GetPIMSerramento_ConHL_x_OggettoSelezionato(opzioni As List(Of String), selectObject_X As Integer, selectObject_Y As Integer) As ProductInformationModeling
        Dim pim As ProductInformationModeling
        pim = GetPIMSerramento_con_OggettoSelezionato(opzioni, selectObject_X, selectObject_Y)
        ' Only the dynamic branch assigns ItemSelezionato, so the highlight update applies only to
        ' dynamically generated images.
        If Not utility.IsNothing(pim.ItemSelezionato) Then
            _GestImg.AggiornaProductInformationModeling_x_SerItemSelezionato(pim.ItemSelezionato)
        End If
        Return pim
    End Function

    Public Function GetPIMSerramento_con_OggettoSelezionato(opzioni As List(Of String), selectObject_X As Integer, selectObject_Y As Integer) As ProductInformationModeling

        Dim immaginePresaDaLaProperty As ResourceFullName
        immaginePresaDaLaProperty = getDataManager.getImmagineFullNameFromProperty

        ' An image resource stored in the property takes precedence over dynamic drawing.
        If Not utility.IsNothing(immaginePresaDaLaProperty) Then
            '..Genero la risorsa. --------------------------------------
            Dim DrawCmd As New DrawCmd
            DrawCmd.DrawType = "DI"
            DrawCmd.Catalog = immaginePresaDaLaProperty.Catalogo
            DrawCmd.ResourceName = immaginePresaDaLaProperty.ResourceName
            ' The returned PIM holds one element with one draw command; the click coordinates are
            ' ignored and no selected item is set.
            Dim pim As New ProductInformationModeling
            Dim pimLine As New ProductInformationModeling.PIMElement
            pimLine.DrawingCommands.Add(DrawCmd)
            pim.PIMElements.Add(pimLine)
            Return pim
            '........................................................
        Else
            '..Calcolo dinamico dell'immagine. -------------------------


            Dim pim As ProductInformationModeling
            pim = _GestImg.GeneraPIM(_serramento, opzioni)

            Dim elemSelezionato As Elemento = Nothing
            ' A click at (120, 45) triggers the hit test, while (-999, 45) does not, leaving the
            ' selection fields as GeneraPIM produced them.
            If selectObject_X > -999 AndAlso selectObject_Y > -999 Then
                elemSelezionato = _GestImg.getOggettoSelezionato(_serramento, selectObject_X, selectObject_Y).elementoSelezionato

                ' When nothing is hit, all three selection fields are cleared together so they
                ' stay consistent.
                If utility.IsNothing(elemSelezionato) Then
                    pim.ItemSelezionato = Nothing
                    pim.ItemSelezionato_ID = Nothing
                    pim.ItemSelezionato_Tipo = Nothing
                Else
                    pim.ItemSelezionato = elemSelezionato.rifSerramentoItem
                    pim.ItemSelezionato_ID = elemSelezionato.rifSerramentoItem.getID
                    pim.ItemSelezionato_Tipo = elemSelezionato.rifSerramentoItem.getItemTypeCode
                End If
            End If

            Return pim
        End If

    End Function


    ''' <summary>
    ''' Depth-first recursion over first-level sub-items, covers included, so each level is the
    ''' parent's plus one.
    ''' </summary>
    Private Shared Sub AssegnaLivelloDiAnnidamentoDegliSerItems_RIC(serItem As SerItem, livelloDiPartenza As Integer)
        serItem._livelloDiAnnidamento = livelloDiPartenza
        Dim opt As New SerItem.Opzioni_x_GetSubItemsDiPrimoLivello : opt.optIncludiCover = True
        For Each itemFiglio As SerItem In serItem.getListOfSubItemsDiPrimoLivello(opt)
            AssegnaLivelloDiAnnidamentoDegliSerItems_RIC(itemFiglio, livelloDiPartenza + 1)
        Next
    End Sub


    ''' <summary>
    ''' Lookup is by the item's ID; Nothing is returned both when no mapping was set and when the ID
    ''' is absent.
    ''' </summary>
    Friend Function getDddxID_from_Mapping(SerItem As SerItem) As String
        If utility.IsNothing(_CADCAM_Mapping) Then
            Return Nothing
        Else
            If _CADCAM_Mapping.ContainsKey(SerItem.getID) Then
                Return _CADCAM_Mapping.Item(SerItem.getID)
            Else
                Return Nothing
            End If
        End If
    End Function


    ''' <summary>
    ''' The main window frame reads the DDX main frame, and any other frame is treated as a sash
    ''' frame; both paths read _DDX_StrutturaSerramento, so setDDX_StrutturaSerramento must have
    ''' been called first.
    ''' </summary>
    Friend Function getBordoInternoTelaio_da_DDX(TelaioDaAnalizzare As Telaio) As Bordo

        '...........................................................
        If TelaioDaAnalizzare.isTelaioDelSerramento Then
            Return getBordoInternoTelaioPrincipale_da_DDX(TelaioDaAnalizzare)
        Else
            Return getBordoInternoTelaioAnta_da_DDX(TelaioDaAnalizzare)
        End If
        '...........................................................

    End Function

    Private Function getBordoInternoTelaioPrincipale_da_DDX(TelaioDaAnalizzare As Telaio) As Bordo
        Return _DDX_StrutturaSerramento.getTelaioPrincipale.getBordoInterno(_serramento)
    End Function


    Private Function getBordoInternoTelaioAnta_da_DDX(TelaioDellAntaDaAnalizzare As Telaio) As Bordo
        ' If the sash has no entry in the mapping, Nothing is passed to getAnta as the DDX ID.
        Dim ddxID_anta As String = getDddxID_from_Mapping(TelaioDellAntaDaAnalizzare)
        Return _DDX_StrutturaSerramento.getAnta(ddxID_anta).getBordoInterno(_serramento)
    End Function


End Class
