''' <summary>
''' Holds one operation record: its position (X, Y, Z), depth, length, article and part, phase, and
''' the face codes that decide where the operation lies. The read-only properties classify the face
''' by checking the manual face code Faccia_CodiceAnagLav first and then rules chosen by sistemaRif.
''' isOpzioneFacciaManuale tells whether that manual code is in use, and getFacciaManuale_ByFase
''' extracts the face for a given phase from it.
''' </summary>
Public Class Lavorazione

    Public origineDeiDati As String
    Public sistemaRif As String
    Public itemParentID As String
    Public serItem As SerItem

    Public Riga As Integer
    Public LavorazioneCodice As String
    Public LavorazioneDesc As String
    Public ArticoloCodice As String
    Public ArticoloDesc As String
    Public Pezzo As String
    Public X As Decimal
    Public Y As Decimal
    Public Z As Decimal
    Public profonditaLavorazine As Decimal
    Public lunghezzaLavorazione As Decimal
    Public offsetCDL_Y As Decimal
    Public gruppoDiLavoro As String
    Public posizioneCaricamento As String
    Public Faccia_CodiceFonteEsterna As String
    Public FaseConSubFase As String
    Public Faccia_CodiceAnagLav As String
    Public Macro As String
    Public Dimensioni As String
    Public Verso As String

    Public puntoVisualizzaLavorazione As myPoint
    Public puntoVisualizzaLavorazioneInizio As myPoint
    Public puntoVisualizzaLavorazioneFine As myPoint
    Public areaDiAzione As String

    ''' <summary>
    ''' These constants are compared with sistemaRif to choose which face-code rules apply.
    ''' </summary>
    Public Const SISTEMA_RIF_AGB As String = "AGB"
    Public Const SISTEMA_RIF_MAICO As String = "MAICO"

    Public Enum tipoLavorazioneENUM
        Telaio
        Anta
    End Enum

    ''' <summary>
    ''' Ferramenta_X and Ferramenta_Y are aliases over the X and Y fields, not separate storage.
    ''' </summary>
    Public Property Ferramenta_X As Decimal
        Get
            Return X
        End Get
        Set(value As Decimal)
            X = value
        End Set
    End Property

    Public Property Ferramenta_Y As Decimal
        Get
            Return Y
        End Get
        Set(value As Decimal)
            Y = value
        End Set
    End Property


    Public ReadOnly Property isLavorazioneSulBordo() As Boolean
        Get

            '..Gestione del CodiceAnafrafica...-------------------------------------
            If Not String.IsNullOrEmpty(Faccia_CodiceAnagLav) Then
                ' A manual code of "0" or "2", or one starting with "0|" or "2|", means an edge
                ' operation whatever sistemaRif is; "2|3" returns True, while "3|0" falls through
                ' to the rules below.
                If Faccia_CodiceAnagLav = "0" OrElse Faccia_CodiceAnagLav = "2" Then
                    Return True
                ElseIf Faccia_CodiceAnagLav.Contains("|") Then
                    If Faccia_CodiceAnagLav.StartsWith("0|") OrElse Faccia_CodiceAnagLav.StartsWith("2|") Then
                        Return True
                    End If
                End If
            End If
            '..........................................................................


            If sistemaRif = SISTEMA_RIF_AGB Then
                '...AGB...------------------------------------------------------------------------
                If (Faccia_CodiceFonteEsterna = "FT2") Then
                    Return True
                Else
                    Return False
                End If
                '--------------------------------------------------------------------------------

            ElseIf sistemaRif = SISTEMA_RIF_MAICO Then
                '...Maico...----------------------------------------------------------------------
                If (Faccia_CodiceAnagLav IsNot Nothing AndAlso Faccia_CodiceAnagLav.StartsWith("#BORDO")) Then
                    Return True
                Else
                    Return False
                End If
                '--------------------------------------------------------------------------------

            Else
                ' Any other or empty sistemaRif uses the same "#BORDO" prefix rule as
                ' SISTEMA_RIF_MAICO.
                If Faccia_CodiceAnagLav IsNot Nothing AndAlso Faccia_CodiceAnagLav.StartsWith("#BORDO") Then Return True Else Return False
            End If

        End Get
    End Property
    Friend Function isOpzioneFacciaManuale() As Boolean
        ' Nothing or an empty code is not manual; any code starting with 0, 2, 3 or 4 is, and so
        ' is "#BORDO:" or "#BORDO :", while plain "#BORDO" without a colon is not.
        If String.IsNullOrEmpty(Faccia_CodiceAnagLav) Then
            Return False
        Else
            If Faccia_CodiceAnagLav.StartsWith("0") OrElse Faccia_CodiceAnagLav.StartsWith("2") OrElse Faccia_CodiceAnagLav.StartsWith("3") OrElse Faccia_CodiceAnagLav.StartsWith("4") Then
                Return True
            ElseIf Faccia_CodiceAnagLav.StartsWith("#BORDO:") OrElse Faccia_CodiceAnagLav.StartsWith("#BORDO :") Then
                Return True
            Else
                Return False
            End If
        End If
    End Function
    Friend Function getFacciaManuale_ByFase(FaseConSubfase As String) As String
        ' Works from Faccia_CodiceAnagLav; at most one of the two "#BORDO" prefixes is stripped.
        Dim faceDaRestituire As String = Faccia_CodiceAnagLav

        Dim DaRimuovere As String = "#BORDO:"
        If faceDaRestituire.StartsWith(DaRimuovere) Then
            faceDaRestituire = faceDaRestituire.Substring(DaRimuovere.Length)
        Else
            DaRimuovere = "#BORDO :"
            If faceDaRestituire.StartsWith(DaRimuovere) Then faceDaRestituire = faceDaRestituire.Substring(DaRimuovere.Length)
        End If

        ' "#BORDO:2|3" becomes "2|3"; phase A returns "2" and any other phase "3"; parts after the
        ' second are ignored, and a code with no "|" is returned whole.
        If faceDaRestituire.Contains("|") Then
            Dim partiDellaFaccia As String() = faceDaRestituire.Split("|")
            If StrutturaSerramento.datiPerLavorazione.isLavorazioneInFaseA(FaseConSubfase) Then
                Return partiDellaFaccia(0)
            Else
                Return partiDellaFaccia(1)
            End If
        Else
            Return faceDaRestituire
        End If
    End Function

    Public ReadOnly Property isLavorazioneSuFacciaInterna() As Boolean
        Get
            '...Gestione del CodiceAnafrafica...-------------------------------------
            If Faccia_CodiceAnagLav = "3" Then
                Return True
                '..........................................................................
            ElseIf sistemaRif = SISTEMA_RIF_AGB Then
                '...AGB...------------------------------------------------------------------------
                If (Faccia_CodiceFonteEsterna = "FT1") Or (Faccia_CodiceFonteEsterna = "FA1") Then
                    Return True
                Else
                    Return False
                End If
                '--------------------------------------------------------------------------------
            ElseIf sistemaRif = SISTEMA_RIF_MAICO Then
                '...Maico...----------------------------------------------------------------------
                If (Faccia_CodiceAnagLav = "#FACCIA_INT") Then
                    Return True
                Else
                    Return False
                End If
            Else
                ' Unlike isLavorazioneSulBordo, any other sistemaRif, Nothing included, raises an
                ' exception unless the code was "3".
                Throw New Exception("Errore In 'Lavorazione.isLavorazioneSulBordo': Da implementare!!")
            End If
        End Get
    End Property

End Class
