Imports System.Globalization

''' <summary>
''' Lavora con i dati ricevuti come input dalla dll D.D.X. relativi 
''' alla parte di interfaccia grafica
''' </summary>
''' <remarks></remarks>
Public Class DDX_ResultParser

    Private _InfoDaElaborare As String
    Private _ListaNodiPrinc As List(Of NodoPrincipale)
    ''' <summary>
    ''' Nesting is # for main nodes, * for elements and , for properties, each part starting with
    ''' its name and ':'. For example "#W:*P:H:1200," gives node W, element P and property H with
    ''' value 1200.
    ''' </summary>
    Const Separatore_NodoPrincipale As String = "#"
    Const Separatore_NodoSecondario As String = "*"
    Const Separatore_NodoProprieta As String = ","
    Const Separatore_NodoGeometria As String = ";"


    ''' <summary>
    ''' All parsing runs here; a reply starting with err or ERR gives an empty list.
    ''' </summary>
    Public Sub New(ByVal testoInInput As String)
        Me._ListaNodiPrinc = New List(Of NodoPrincipale)
        Me._InfoDaElaborare = testoInInput
        Me._ListaNodiPrinc.Clear()
        Me.parse_ElementiPrincipali()

    End Sub

    ''' <summary>
    ''' Returns the internal list itself, so changes made by the caller show up here.
    ''' </summary>
    Public Function getLista_ElementiPrincipali() As List(Of NodoPrincipale)
        Return Me._ListaNodiPrinc
    End Function

    Private Sub parse_ElementiPrincipali()
        Dim nodoPrimario As NodoPrincipale
        For Each stringaByNodoPrinc As String In getListaString_BySeparatoreNodo(Me._InfoDaElaborare, Separatore_NodoPrincipale)
            nodoPrimario = New NodoPrincipale
            ' The loop variable is passed ByRef: this call cuts the name and its ':' off, so it
            ' must come before the rest is parsed.
            nodoPrimario.nomeDaDDX = ottieniStringa_FinoATermine(stringaByNodoPrinc, ":")
            nodoPrimario.listaSubNodi = getLista_Elementi(stringaByNodoPrinc)
            Me._ListaNodiPrinc.Add(nodoPrimario)
        Next
    End Sub


    Private Function getLista_Elementi(ByVal testo As String) As List(Of SubNodo)
        Dim listaElem As New List(Of SubNodo)
        Dim elemento As SubNodo
        For Each stringaByNodoSub As String In getListaString_BySeparatoreNodo(testo, Separatore_NodoSecondario)
            elemento = New SubNodo
            elemento.nomeDaDDX = ottieniStringa_FinoATermine(stringaByNodoSub, ":")
            elemento.listaProprieta = getLista_Proprieta(stringaByNodoSub)
            listaElem.Add(elemento)
        Next
        Return listaElem
    End Function

    Private Function getLista_Proprieta(ByVal testo As String) As List(Of ProprietaElemento)
        Dim listaProprieta As New List(Of ProprietaElemento)
        Dim proprietà As ProprietaElemento
        For Each stringa As String In getListaString_BySeparatoreNodo(testo, Separatore_NodoProprieta)
            proprietà = New ProprietaElemento
            proprietà.nomeDaDDX = ottieniStringa_FinoATermine(stringa, ":")
            ' Only the text after the first ':' remains, so valore holds no name.
            proprietà.valore = stringa
            listaProprieta.Add(proprietà)
        Next
        Return listaProprieta
    End Function

    ''' <summary>
    ''' mi permette di separare le informazioni all'interno dell'info testo che ricevo dal risultato della dll.
    ''' ritorna un elenco di stringhe 
    ''' </summary>
    ''' <param name="testo"></param>
    ''' <param name="tipoNodo">indica quale è il carattere che indica la divisione nei nodoi (Separatore_Nodo ???)</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function getListaString_BySeparatoreNodo(ByVal testo As String, ByVal tipoNodo As String) As List(Of String)
        Dim lista As New List(Of String)
        Dim parentesiAperte As Integer = 0
        Dim elem As String = ""
        Dim flagDaContinuare As Boolean = True
        Dim stringaOttenuta As String
        While flagDaContinuare
            ' testo is a local copy. Each call consumes one segment, and the first Nothing ends
            ' the list, so nothing after an err segment or an empty result is read.
            stringaOttenuta = ottieniStringa_FinoATermine(testo, tipoNodo)
            If utility.IsNothing(stringaOttenuta) Then
                flagDaContinuare = False
            Else
                lista.Add(stringaOttenuta)
            End If
        End While

        Return lista
    End Function

    ''' <summary>
    ''' restituisce la stringa fino al termine di delimitazione indicato.
    ''' modifica in INPUT la variabile stringa che deve essere analizzata, rimuovendo la parte già elaborata
    ''' </summary>
    ''' <param name="testo"></param>
    ''' <param name="termine"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function ottieniStringa_FinoATermine(ByRef testo As String, ByVal termine As String) As String
        Dim stringa As String = Nothing
        Dim pos As Integer = 0
        Dim flag As Boolean = True
        If String.IsNullOrEmpty(termine) Or String.IsNullOrEmpty(testo) Then
            Return Nothing
        End If

        If testo.StartsWith("err") Or testo.StartsWith("ERR") Then
            Return Nothing
        End If

        ' Only one leading separator is skipped; the trim below keeps the closing separator for
        ' the next call to skip.
        If testo.Length > 0 AndAlso testo(pos) = termine Then
            pos = 1 'sposto il cursore e quindi tolgo il primo carattere
        End If

        While flag 'scorro finchè non trovo il termine dato o esco dalla lunghezza del testo
            If pos + 1 > testo.Length Then
                flag = False
            ElseIf testo(pos) = termine Then
                flag = False
            Else
                stringa = stringa & testo(pos)
                pos = pos + 1
            End If
        End While

        If Not utility.IsNothing(stringa) Then 'sistemo il testo lasciando in testo la parte successiva al delimitatore inserito
            ' Removes the segment plus one character: "#ab#cd" leaves "#cd", "ab#cd" leaves "cd".
            testo = utility.Right(testo, testo.Length - stringa.Length - 1)
        End If
        Return stringa
    End Function


    Public Class NodoPrincipale
        Public nomeDaDDX As String
        Public listaSubNodi As New List(Of SubNodo)
    End Class

    Public Class SubNodo
        Public nomeDaDDX As String
        Public listaProprieta As New List(Of ProprietaElemento)
    End Class

    Public Class ProprietaElemento
        Public nomeDaDDX As String
        Public valore As String
    End Class

    Public Class Geometria
        Public nomeDaDDX As String
        Public puntoOrigine As New myPoint
        Public lati As New List(Of Linea)

        ''' <summary>
        ''' Items are split on ';' and told apart by their first two letters. Other prefixes are
        ''' ignored, a later OR replaces an earlier one, and sides keep reply order.
        ''' </summary>
        Public Shared Function getGeometria_FromString(ByVal valore As String) As Geometria
            Dim listaStr As List(Of String)
            Dim linea As Linea
            Dim GEO As New Geometria
            listaStr = getListaString_BySeparatoreNodo(valore, Separatore_NodoGeometria)
            For Each elem As String In listaStr
                Select Case CStr(Left(elem, 2))
                    Case "OR" 'è il punto di partenza
                        GEO.puntoOrigine = getPuntoOrigine_OfGeometria(elem)
                    Case "AR" 'è un arco
                        GEO.lati.Add(getLineaArco_OfGeometria(elem))
                    Case "LI" ' è una linea retta.
                        GEO.lati.Add(getLineaRetta_OfGeometria(elem))
                End Select
            Next
            Return GEO
        End Function


        Private Shared Function getLineaArco_OfGeometria(ByVal valore As String) As Linea
            Dim linea As New Linea
            ' Start 4 skips three letters and length Len-4 also drops the last character: a
            ' 10-character item keeps positions 4 to 9.
            valore = Mid(valore, 4, valore.Length - 4)  'rimuove i primi caratteri ARC.
            linea.nomeTipo = getStringa_FinoANumero(valore).TrimEnd
            ' Seven numbers in order: start X Y, end X Y, centre X Y, radius. A missing one throws
            ' FormatException.
            linea.puntoIniziale.X = getNumero_FinoASpazio(valore)
            linea.puntoIniziale.Y = getNumero_FinoASpazio(valore)
            linea.puntoFinale.X = getNumero_FinoASpazio(valore)
            linea.puntoFinale.Y = getNumero_FinoASpazio(valore)
            linea.centro.X = getNumero_FinoASpazio(valore)
            linea.centro.Y = getNumero_FinoASpazio(valore)
            linea.raggio = getNumero_FinoASpazio(valore)
            Return linea
        End Function


        Private Shared Function getPuntoOrigine_OfGeometria(ByVal valore As String) As myPoint


            Dim punto As New myPoint
            valore = Mid(valore, 4, valore.Length - 4) 'rimuove i primi caratteri ORI.


            ' X is the text up to the first space; all the rest, trimmed, is Y.
            punto.X = getDecimal_FromString(ottieniStringa_FinoATermine(valore, " "))
            punto.Y = getDecimal_FromString(valore.Trim)
            Return punto
        End Function

        Private Shared Function getLineaRetta_OfGeometria(ByVal valore As String) As Linea
            Dim linea As New Linea
            valore = Mid(valore, 4, valore.Length - 4)  'rimuove i primi caratteri LIN.

            linea.nomeTipo = getStringa_FinoANumero(valore)
            linea.puntoIniziale.X = getNumero_FinoASpazio(valore)
            linea.puntoIniziale.Y = getNumero_FinoASpazio(valore)
            linea.puntoFinale.X = getNumero_FinoASpazio(valore)
            linea.puntoFinale.Y = getNumero_FinoASpazio(valore)

            linea.raggio = 0
            ' Straight sides have no centre, so readers of centro must allow Nothing; raggio is 0.
            linea.centro = Nothing ' è una retta non ha punto centrale
            Return linea
        End Function


        ''' <summary>
        ''' Stops at the first digit or '-', so a type name containing either is cut there.
        ''' </summary>
        Private Shared Function getStringa_FinoANumero(ByRef valore As String) As String

            Dim stringa As String
            Dim pos As Integer = 0
            Dim elem As String = ""
            Dim flag As Boolean = True

            While flag 'scorro finchè non trovo un numero o esco dalla lunghezza del testo
                If pos > valore.Length - 1 Then
                    flag = False
                ElseIf Char.IsDigit(valore(pos)) OrElse valore(pos) = "-" Then
                    flag = False
                Else
                    elem = elem & valore(pos)
                    pos = pos + 1
                End If
            End While

            stringa = elem.TrimStart
            If Not utility.IsNothing(stringa) Then 'sistemo il testo lasciando in testo la parte successiva al delimitatore inserito
                ' Uses the untrimmed length so the leading spaces leave valore too.
                valore = utility.Right(valore, valore.Length - elem.Length)
            End If
            Return stringa
        End Function

        Private Shared Function getNumero_FinoASpazio(ByRef valore As String) As Decimal

            Dim stringa As String
            Dim pos As Integer = 0
            Dim elem As String = ""
            Dim flag As Boolean = True

            ' Spaces before and after a token are skipped, so runs of spaces count as one
            ' separator.
            valore = valore.TrimStart

            While flag 'scorro finchè non trovo il termine dato o esco dalla lunghezza del testo
                If pos > valore.Length - 1 Then
                    flag = False
                ElseIf valore(pos) = " " Then
                    flag = False
                Else
                    elem = elem & valore(pos)
                    pos = pos + 1
                End If
            End While

            If Not utility.IsNothing(elem) Then
                valore = utility.Right(valore, valore.Length - elem.Length)
                valore = valore.TrimStart

            End If


            Return getDecimal_FromString(elem)
        End Function
        Private Shared Function getDecimal_FromString(ByVal str As String) As Decimal
            ' The fixed English culture makes '.' the decimal point on any machine. Null gives 0;
            ' empty or non-numeric text throws FormatException.
            Dim culture As New CultureInfo("en")
            Return Convert.ToDecimal(str, culture)
        End Function
    End Class

    Public Class Linea
        Public devImputString As String
        Public nomeTipo As String
        Public puntoIniziale As New myPoint
        Public puntoFinale As New myPoint
        Public centro As New myPoint
        Public raggio As Decimal
    End Class
End Class
