' Plain stand-in for the desktop host's data service (IDataManager), which the host hands in and
' which can't be had here. It is given the text of a settings file of plain name=value lines:
' - every line is a construction parameter (#DIV.PAR_SEZIONE_NOMINALE=70), a system parameter
'   (GestSerramenti-TipoOttimizzatore=STD), the answer of one of the host's script functions
'   (DDX_GetCFG()=...) or, for commessa, cliente and quantity, COMMESSA, CLIENTE and QTA_TOT;
' - every line also fills the property store, as an expression (&SER.PR_OTTIMIZZA=S).
' A script's parameters (read through getParametri..._da_VBS) are the lines named after the last
' evaluated expression, a dot and the parameter: DDX_SetParametriPerSOGLIA().Altezza=20.
' A table row's data (getTabledData_...) are the lines named after the row code that the property
' holds, a dot and the column (VET.SPESSORE=24). An unknown name gives Nothing.

Public Class DataManager_HOST
    Implements IDataManager

    Private ReadOnly _settings As New Dictionary(Of String, String)
    ''' <summary>A property's expression and its value are kept apart.</summary>
    Private ReadOnly _expressions As New Dictionary(Of String, String)
    Private ReadOnly _values As New Dictionary(Of String, Object)
    Private _lastExpression As String

    Public Sub New(settingsText As String)
        For Each line As String In settingsText.Split({vbCr, vbLf}, StringSplitOptions.RemoveEmptyEntries)
            Dim pos As Integer = line.IndexOf("=")
            If pos > 0 Then _settings(line.Substring(0, pos).Trim) = line.Substring(pos + 1).Trim
        Next
        For Each kvp In _settings
            setSerValoreSTR(kvp.Key, kvp.Value)
        Next
    End Sub

    Private Function getSetting(name As String) As String
        Dim val As String = Nothing
        _settings.TryGetValue(name, val)
        Return val
    End Function

    Private Shared Function toDEC(val As Object) As Decimal?
        If val Is Nothing OrElse val.ToString = "" Then Return Nothing
        Return Convert.ToDecimal(val, Globalization.CultureInfo.InvariantCulture)
    End Function

#Region "Properties"
    Private Sub setValue(propertyName As String, val As Object)
        _values(propertyName) = val
        _expressions(propertyName) = If(val Is Nothing, Nothing, Convert.ToString(val, Globalization.CultureInfo.InvariantCulture))
    End Sub

    Sub setSerValoreINT(propertyName As String, val As Integer?, Optional propertyErrorMessage As String = Nothing) Implements IDataManager.setSerValoreINT
        setValue(propertyName, val)
    End Sub
    Sub setSerValoreDEC(propertyName As String, val As Decimal?, Optional propertyErrorMessage As String = Nothing) Implements IDataManager.setSerValoreDEC
        setValue(propertyName, val)
    End Sub
    ''' <summary>
    ''' A literal expression is its own value. One that asks for a computed value (#OT to be
    ''' optimised, or a =formula) has none until one is set without altering the expression.
    ''' </summary>
    Sub setSerValoreSTR(propertyName As String, propertyExpression As String, Optional propertyErrorMessage As String = Nothing) Implements IDataManager.setSerValoreSTR
        _expressions(propertyName) = propertyExpression
        Dim calcolato As Boolean = propertyExpression IsNot Nothing AndAlso (propertyExpression.StartsWith("#") OrElse propertyExpression.StartsWith("="))
        _values(propertyName) = If(calcolato, Nothing, propertyExpression)
    End Sub
    Sub setPropertyValue_OttimizzatoAutocalcolatoDEC_SenzaAlterareExpression(propertyName As String, propertyValue As Decimal?, Optional propertyErrorMessage As String = Nothing) Implements IDataManager.setPropertyValue_OttimizzatoAutocalcolatoDEC_SenzaAlterareExpression
        _values(propertyName) = propertyValue
    End Sub

    Function getSerValore(propertyName As String) As valore Implements IDataManager.getSerValore
        Return New valore With {.codice = getSerValoreSTR(propertyName)}
    End Function
    Function getSerValoreINT(propertyName As String) As Integer Implements IDataManager.getSerValoreINT
        Return If(getSerValoreNullableOfINT(propertyName), 0)
    End Function
    Function getSerValoreNullableOfINT(propertyName As String) As Integer? Implements IDataManager.getSerValoreNullableOfINT
        Dim val As Decimal? = getSerValoreNullableOfDEC(propertyName)
        Return If(val.HasValue, CInt(val.Value), Nothing)
    End Function
    Function getSerExpression(propertyName As String) As String Implements IDataManager.getSerExpression
        Dim expression As String = Nothing
        _expressions.TryGetValue(propertyName, expression)
        Return expression
    End Function
    Function getSerValoreDEC(propertyName As String) As Decimal Implements IDataManager.getSerValoreDEC
        Return If(getSerValoreNullableOfDEC(propertyName), 0D)
    End Function
    Function getSerValoreNullableOfDEC(propertyName As String) As Decimal? Implements IDataManager.getSerValoreNullableOfDEC
        Dim val As Object = Nothing
        _values.TryGetValue(propertyName, val)
        Return toDEC(val)
    End Function
    Function getSerValoreSTR(propertyName As String) As String Implements IDataManager.getSerValoreSTR
        Dim val As Object = Nothing
        _values.TryGetValue(propertyName, val)
        Return If(val Is Nothing, Nothing, Convert.ToString(val, Globalization.CultureInfo.InvariantCulture))
    End Function

    ''' <summary>Properties are named "&amp;ID.NAME"; those of items not in the list are dropped.</summary>
    Sub ClearOrphanProperties(existingItemIDList As List(Of String)) Implements IDataManager.ClearOrphanProperties
        For Each propertyName As String In _expressions.Keys.ToList()
            Dim pos As Integer = propertyName.LastIndexOf(".")
            If propertyName.StartsWith("&") AndAlso pos > 1 AndAlso Not existingItemIDList.Contains(propertyName.Substring(1, pos - 1)) Then
                _expressions.Remove(propertyName)
                _values.Remove(propertyName)
            End If
        Next
    End Sub

    ''' <summary>The host recomputes its formulas here; this stand-in stores values directly.</summary>
    Sub refreshObjectsProperties(serItem As SerItem) Implements IDataManager.refreshObjectsProperties
    End Sub
    Sub renameItem(oldID As String, newID As String) Implements IDataManager.renameItem
    End Sub
    Function isUsedItemID(ID As String) As Boolean Implements IDataManager.isUsedItemID
        Return False
    End Function
#End Region

#Region "Settings"
    Function getCommessa() As String Implements IDataManager.getCommessa
        Return getSetting("COMMESSA")
    End Function
    Function getCliente() As String Implements IDataManager.getCliente
        Return getSetting("CLIENTE")
    End Function
    Function getQtaTot() As Integer Implements IDataManager.getQtaTot
        Return If(toDEC(getSetting("QTA_TOT")), 0D)
    End Function

    Function getSysParam_Deprecato(parName As String) As String Implements IDataManager.getSysParam_Deprecato
        Return getSetting(parName)
    End Function
    Function evaluateExpression(expression As String) As Object Implements IDataManager.evaluateExpression
        _lastExpression = expression
        Return getSetting(expression)
    End Function
    Private Function getParametriDellUltimaEspressione() As Dictionary(Of String, String)
        Dim prefix As String = _lastExpression & "."
        Return _settings.Where(Function(kvp) kvp.Key.StartsWith(prefix)).ToDictionary(Function(kvp) kvp.Key.Substring(prefix.Length), Function(kvp) kvp.Value)
    End Function
    Function getParametriPerMaicoWin_da_VBS() As Dictionary(Of String, String) Implements IDataManager.getParametriPerMaicoWin_da_VBS
        Return getParametriDellUltimaEspressione()
    End Function
    Function getParametriGenerici_da_VBS() As Dictionary(Of String, String) Implements IDataManager.getParametriGenerici_da_VBS
        Return getParametriDellUltimaEspressione()
    End Function
    Function getInfoLavorazione_da_VBS() As Object Implements IDataManager.getInfoLavorazione_da_VBS
        Return Nothing
    End Function

    Function getParametroCostruttivo_OBJ(itemID As String, parName As String) As Object Implements IDataManager.getParametroCostruttivo_OBJ
        Return getSetting(parName)
    End Function
    Function getParametroCostruttivo_DEC(itemID As String, parName As String) As Decimal Implements IDataManager.getParametroCostruttivo_DEC
        Return If(toDEC(getSetting(parName)), 0D)
    End Function
    Function getParametroCostruttivo_STR(itemID As String, parName As String) As String Implements IDataManager.getParametroCostruttivo_STR
        Return getSetting(parName)
    End Function
    Function getParametroCostruttivo_NullableOfDEC(itemID As String, parName As String) As Decimal? Implements IDataManager.getParametroCostruttivo_NullableOfDEC
        Return toDEC(getSetting(parName))
    End Function

    Function getTabledData_Parametro(propertyName As String, paramName As String) As Object Implements IDataManager.getTabledData_Parametro
        Return getSetting(getSerValoreSTR(propertyName) & "." & paramName)
    End Function
    Function getTabledData_PesoSpec(propertyName As String) As Decimal Implements IDataManager.getTabledData_PesoSpec
        Return If(toDEC(getTabledData_Parametro(propertyName, "PESO_SPEC")), 0D)
    End Function
    Function getTabledData_Spessore(propertyName As String) As Decimal Implements IDataManager.getTabledData_Spessore
        Return If(toDEC(getTabledData_Parametro(propertyName, "SPESSORE")), 0D)
    End Function
    ''' <summary>The column holds the points as "x,y;x,y;...".</summary>
    Function getTabledData_PolygonFromParameter(propertyName As String, paramName As String) As List(Of Point) Implements IDataManager.getTabledData_PolygonFromParameter
        Dim text As String = getTabledData_Parametro(propertyName, paramName)
        If String.IsNullOrEmpty(text) Then Return Nothing
        Return text.Split(";"c).Select(Function(p) New Point(CInt(p.Split(","c)(0)), CInt(p.Split(","c)(1)))).ToList()
    End Function

    ''' <summary>The host gives its CAD/CAM IDs and a fixed image only when it has them.</summary>
    Function getExternalID_from_CADCAM(AgileID As String) As String Implements IDataManager.getExternalID_from_CADCAM
        Return Nothing
    End Function
    Function getImmagineFullNameFromProperty() As ResourceFullName Implements IDataManager.getImmagineFullNameFromProperty
        Return Nothing
    End Function
#End Region

End Class
