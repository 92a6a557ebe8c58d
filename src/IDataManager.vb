' Declares, without implementing, the services the serramento code asks of its host. These cover
' item IDs, job and customer data, and typed reads and writes of named Ser properties. They also
' cover tabled data, system parameters, expression evaluation, per-item construction parameters
' and VBS-supplied dictionaries. The only caller shown is GestSerParametri, which uses
' getSysParam_Deprecato.
Imports System.Drawing

Public Interface IDataManager

    Function isUsedItemID(ByVal ID As String) As Boolean
    Sub renameItem(ByVal oldID As String, ByVal newID As String)

    Function getCommessa() As String
    Function getCliente() As String

    Function getQtaTot() As Integer

    ''' <summary>
    ''' These setters take nullable values, so Nothing can be passed as a value. Each also takes an
    ''' optional error message tied to the property.
    ''' </summary>
    Sub setSerValoreINT(ByVal propertyName As String, ByVal val As Integer?, Optional ByVal propertyErrorMessage As String = Nothing)
    Sub setSerValoreDEC(ByVal propertyName As String, ByVal val As Decimal?, Optional ByVal propertyErrorMessage As String = Nothing)
    Sub setSerValoreSTR(ByVal propertyName As String, ByVal propertyExpression As String, Optional ByVal propertyErrorMessage As String = Nothing)
    Sub setPropertyValue_OttimizzatoAutocalcolatoDEC_SenzaAlterareExpression(ByVal propertyName As String, ByVal propertyValue As Decimal?, Optional ByVal propertyErrorMessage As String = Nothing)

    ''' <summary>
    ''' Returns the whole valore record (codice, descrizione, macroComando), whereas the typed
    ''' getters below return a single converted value.
    ''' </summary>
    Function getSerValore(ByVal propertyName As String) As valore
    Function getSerValoreINT(ByVal propertyName As String) As Integer
    Function getSerValoreNullableOfINT(ByVal propertyName As String) As Integer?
    Function getSerExpression(ByVal propertyName As String) As String
    Function getSerValoreDEC(ByVal propertyName As String) As Decimal
    Function getSerValoreNullableOfDEC(ByVal propertyName As String) As Decimal?
    Function getSerValoreSTR(ByVal propertyName As String) As String

    Function getTabledData_PesoSpec(ByVal propertyName As String) As Decimal
    Function getTabledData_Spessore(ByVal propertyName As String) As Decimal
    Function getTabledData_Parametro(ByVal propertyName As String, ByVal paramName As String) As Object
    ''' <summary>
    ''' System.Drawing is imported for this method, which returns the polygon as a list of Point.
    ''' </summary>
    Function getTabledData_PolygonFromParameter(ByVal propertyName As String, ByVal paramName As String) As List(Of Point)

    ''' <summary>
    ''' Returns a raw string, and callers parse it themselves. For example, GestSerParametri applies
    ''' CDec to the tolerance and upper-cases the optimiser type.
    ''' </summary>
    Function getSysParam_Deprecato(ByVal parName As String) As String
    Function evaluateExpression(ByVal expression As String) As Object

    Sub refreshObjectsProperties(ByVal serItem As SerItem)
    Sub ClearOrphanProperties(ByVal existingItemIDList As List(Of String))

    Function getImmagineFullNameFromProperty() As PelroVan.ResourceFullName

    ''' <summary>
    ''' The same parameter can be read as Object, Decimal, String or nullable Decimal, all keyed by
    ''' item ID and parameter name.
    ''' </summary>
    Function getParametroCostruttivo_OBJ(ByVal itemID As String, ByVal parName As String) As Object
    Function getParametroCostruttivo_DEC(ByVal itemID As String, ByVal parName As String) As Decimal
    Function getParametroCostruttivo_STR(ByVal itemID As String, ByVal parName As String) As String
    Function getParametroCostruttivo_NullableOfDEC(ByVal itemID As String, ByVal parName As String) As Decimal?

    Function getExternalID_from_CADCAM(ByVal AgileID As String) As String

    Function getParametriPerMaicoWin_da_VBS() As Dictionary(Of String, String)
    Function getParametriGenerici_da_VBS() As Dictionary(Of String, String)
    ''' <summary>
    ''' This method has no As clause, so it is typed as returning Object.
    ''' </summary>
    Function getInfoLavorazione_da_VBS()

End Interface
