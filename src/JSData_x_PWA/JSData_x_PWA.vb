' Plain data classes describe a company catalog that is filled in code and, judging by the
' JSON-style fields, exchanged with a client. JSCatalogo is the root: it links a JSAzienda to
' lists of articles, tables and required resource references. Each article carries its properties,
' models and resources, and each table carries its rows. Required resources are collected through
' AddRisorsaRif_VerificaSeGiaPresente, which skips an ID already listed, while AddRisorsaRif
' appends without any check.
Namespace JSData_x_PWA

#Region "Structure and Methods Used In DataManager_InterrogazionePG"
Public Class JSAzienda
    Public JSUID As String 'RT_UID 
    Public JSDenominazione As String 'RT_Denominazione
    Public JSPIVA As String 'RT_PIVA
    Public JSCODFISC As String 'RT_CODFISC
End Class


Public Class JSArticolo

    Public JSCodice As String
    Public JSDescrizione As String
    Public JSImmagineRisID As String
    Public JSArticleClass As String

    ''' <summary>
    ''' JSProperties and JSModelli start as Nothing, unlike JSRisorse, so callers must create them
    ''' before adding items.
    ''' </summary>
    Public JSProperties As List(Of JSArtProp)
    Public JSModelli As List(Of JSModelloART)
    Public JSRisorse As New List(Of JSRisorsa)


End Class

Public Class JSArtProp

    Public JSAPropName As String
    Public JSAPropOrder As String
    Public JSAPropMenu As String
    Public JSAPropLabel As String
    Public JSADataType As String
    Public JSAAutoCalcExp As String
    Public JSAPropTables As String

End Class

Public Class JSModelloART
    Public JSModCodice As String
    Public JSModDesc As String
    Public JSModPIM As String
    Public JSModMacroCmd As String


End Class
Public Class JSRisorsa
    Public JSRisID As String
    Public JSRisDesc As String
End Class


Public Class JSTable

    Public JSTabName As String
    Public JSTabDesc As String
    Public JSTabViewTabRif As String
    Public JSTabViewValues As String


    Public JSTableRows As New List(Of JSTableRow)

End Class


Public Class JSTableRow

    Public JSTabRowCodice As String
    Public JSTabRowDesc As String
    ''' <summary>
    ''' Nullable, so a row can carry no colour at all rather than a zero colour value.
    ''' </summary>
    Public JSTabRowColore As Integer?
    Public JSTabRowSistAp As String


End Class

Public Class JSRisorsaRif
    ''' <summary>
    ''' Codes for JSDownloadOpt. A new reference defaults to the required code "R".
    ''' </summary>
    Public Const DOWNLOAD_OPT_REQUIRED = "R"c, DOWNLOAD_OPT_OPTIONAL = "O"c
    Public JSCatalogo As String
    Public JSRisID As String
    Public JSRisDesc As String
    Public JSDownloadOpt As Char = DOWNLOAD_OPT_REQUIRED
End Class

Public Class JSCatalogo
    Public JSAzienda As JSAzienda
    Public JSCatalogoID As String
    Public JSCatalogoDesc As String

    ''' <summary>
    ''' Starts as Nothing and is created on the first AddArticolo call, so readers must allow for a
    ''' catalog with no article list.
    ''' </summary>
    Public JSArticoli As List(Of JSArticolo)

    Public JSTables As List(Of JSTable)

    Public JSRisorseNecessarie As New List(Of JSRisorsaRif)

    Sub AddArticolo(Articolo As JSArticolo)
        ' The list is created lazily the first time an article is added.
        If utility.IsNothing(JSArticoli) Then JSArticoli = New List(Of JSArticolo)
        JSArticoli.Add(Articolo)
    End Sub


    ''' <summary>
    ''' Copies only the ID and description of the resource. Any other data on JSRisorsa is not
    ''' carried into the reference.
    ''' </summary>
    Sub AddRisorsaRif_VerificaSeGiaPresente(Catalogo_SeDiverso As String, JSRisorsa As JSRisorsa)
        AddRisorsaRif_VerificaSeGiaPresente(Catalogo_SeDiverso, JSRisorsa.JSRisID, JSRisorsa.JSRisDesc)
    End Sub
    Sub AddRisorsaRif_VerificaSeGiaPresente(Catalogo_SeDiverso As String, RisorsaID As String, RisorsaDesc As String)

        ' Duplicates are matched on JSRisID alone, ignoring the catalog. If two catalogs share an
        ' ID, only the first reference added is kept. The scan is linear over the list.
        For Each RisRif As JSRisorsaRif In JSRisorseNecessarie
            If RisRif.JSRisID = RisorsaID Then Exit Sub 'se risorsa già presente la escludo
        Next

        Dim RisRifToAdd As New JSRisorsaRif
        RisRifToAdd.JSCatalogo = Catalogo_SeDiverso
        RisRifToAdd.JSRisID = RisorsaID
        RisRifToAdd.JSRisDesc = RisorsaDesc
        ' Every reference added through this path is marked required, whatever option the caller
        ' may have in mind.
        RisRifToAdd.JSDownloadOpt = JSRisorsaRif.DOWNLOAD_OPT_REQUIRED
        AddRisorsaRif(RisRifToAdd)

    End Sub
    ''' <summary>
    ''' Appends with no duplicate check. Mixing this with the checking overloads can still leave the
    ''' same ID listed twice.
    ''' </summary>
    Sub AddRisorsaRif(RisorsaRif As JSRisorsaRif)
        JSRisorseNecessarie.Add(RisorsaRif)
    End Sub


End Class

#End Region
End Namespace
