' A test IDataManager keeps every property value in memory, in one dictionary keyed by property
' name. The typed setters all upsert into that dictionary, and the typed getters read it back with
' TryGetValue. The variable passed to TryGetValue converts each stored value to the requested
' type. Because every type shares one slot per name, the last setter called for a name wins,
' whichever type it wrote. ResetAll empties the store, so later reads return the getters'
' defaults.
Imports System.Drawing

#Region "DATA MANAGER di TEST"
Public Class DataManager_TEST
    Implements IDataManager


    ''' <summary>
    ''' The single store shared by all typed setters and getters. Values are boxed as Object, and
    ''' keys use the default case-sensitive string comparison, so "L" and "l" are separate
    ''' properties.
    ''' </summary>
    Dim dictProperty As New Dictionary(Of String, Object)

    ''' <summary>
    ''' After this call, getSerValoreINT and getSerValoreDEC return 0, and the string and nullable
    ''' getters return Nothing.
    ''' </summary>
    Sub ResetAll()
        dictProperty.Clear()
    End Sub
    Sub renameItem(oldID As String, newID As String) Implements IDataManager.renameItem

    End Sub

    Sub setSerValoreINT(propertyName As String, val As Integer?, Optional propertyErrorMessage As String = Nothing) Implements IDataManager.setSerValoreINT

        ' Upsert: an existing name is overwritten in place, and a new one is added. A Nothing
        ' value is stored as Nothing rather than removing the key.
        If (dictProperty.ContainsKey(propertyName)) Then
            dictProperty(propertyName) = val
        Else
            dictProperty.Add(propertyName, val)
        End If

    End Sub
    Sub setSerValoreDEC(propertyName As String, val As Decimal?, Optional propertyErrorMessage As String = Nothing) Implements IDataManager.setSerValoreDEC

        ' This overwrites whatever type was stored before. For example, setSerValoreINT("L", 5)
        ' followed by setSerValoreDEC("L", 2.5) leaves the Decimal 2.5 under "L".
        If (dictProperty.ContainsKey(propertyName)) Then
            dictProperty(propertyName) = val
        Else
            dictProperty.Add(propertyName, val)
        End If

    End Sub
    Sub setSerValoreSTR(propertyName As String, propertyExpression As String, Optional propertyErrorMessage As String = Nothing) Implements IDataManager.setSerValoreSTR

        ' The expression text is stored as given, not evaluated. Both getSerExpression and
        ' getSerValoreSTR return it unchanged.
        If (dictProperty.ContainsKey(propertyName)) Then
            dictProperty(propertyName) = propertyExpression
        Else
            dictProperty.Add(propertyName, propertyExpression)
        End If

    End Sub

    Sub setPropertyValue_OttimizzatoAutocalcolatoDEC_SenzaAlterareExpression(propertyName As String, propertyValue As Decimal?, Optional propertyErrorMessage As String = Nothing) Implements IDataManager.setPropertyValue_OttimizzatoAutocalcolatoDEC_SenzaAlterareExpression

        ' Writes to the same slot as setSerValoreDEC, so no separate expression is kept for the
        ' name.
        If (dictProperty.ContainsKey(propertyName)) Then
            dictProperty(propertyName) = propertyValue
        Else
            dictProperty.Add(propertyName, propertyValue)
        End If
    End Sub


    Sub refreshObjectsProperties(serItem As SerItem) Implements IDataManager.refreshObjectsProperties

    End Sub
    Sub ClearOrphanProperties(existingItemIDList As List(Of String)) Implements IDataManager.ClearOrphanProperties

    End Sub

    Function isUsedItemID(ID As String) As Boolean Implements IDataManager.isUsedItemID

    End Function
    Function getCommessa() As String Implements IDataManager.getCommessa

    End Function

    Function getCliente() As String Implements IDataManager.getCliente

    End Function

    Function getQtaTot() As Integer Implements IDataManager.getQtaTot

    End Function


    Function getSerValore(propertyName As String) As valore Implements IDataManager.getSerValore
        Dim stringVal As String
        ' A missing key leaves stringVal as Nothing, so the returned valore has codice Nothing
        ' rather than failing.
        dictProperty.TryGetValue(propertyName, stringVal)
        Return New valore With {.codice = stringVal}
    End Function
    Function getSerValoreINT(propertyName As String) As Integer Implements IDataManager.getSerValoreINT
        Dim IntegerVal As Integer
        ' TryGetValue hands back an Object, which is converted to Integer when copied into
        ' IntegerVal. A missing key or a stored Nothing both become 0. The nullable getter below
        ' keeps them as Nothing instead.
        dictProperty.TryGetValue(propertyName, IntegerVal)
        Return IntegerVal
    End Function
    Function getSerValoreNullableOfINT(propertyName As String) As Integer? Implements IDataManager.getSerValoreNullableOfINT
        Dim NullableIntegerVal As Integer?
        ' Unlike getSerValoreINT, a missing or null entry comes back as Nothing, so callers can
        ' tell "unset" from 0.
        dictProperty.TryGetValue(propertyName, NullableIntegerVal)
        Return NullableIntegerVal
    End Function
    Function getSerExpression(propertyName As String) As String Implements IDataManager.getSerExpression
        Dim StringVal As String
        ' Reads the same slot as getSerValoreSTR, with identical results.
        dictProperty.TryGetValue(propertyName, StringVal)
        Return StringVal
    End Function

    Function getSerValoreDEC(propertyName As String) As Decimal Implements IDataManager.getSerValoreDEC
        Dim DecVal As Decimal
        ' A missing key or a stored Nothing yields 0D. Use getSerValoreNullableOfDEC to tell these
        ' apart from a real zero.
        dictProperty.TryGetValue(propertyName, DecVal)
        Return DecVal
    End Function
    Function getSerValoreNullableOfDEC(propertyName As String) As Decimal? Implements IDataManager.getSerValoreNullableOfDEC
        Dim NullableDecVal As Decimal?
        dictProperty.TryGetValue(propertyName, NullableDecVal)
        Return NullableDecVal
    End Function
    Function getSerValoreSTR(propertyName As String) As String Implements IDataManager.getSerValoreSTR
        Dim StringVal As String
        ' A missing key returns Nothing, not an empty string.
        dictProperty.TryGetValue(propertyName, StringVal)
        Return StringVal
    End Function


    Function getTabledData_PesoSpec(propertyName As String) As Decimal Implements IDataManager.getTabledData_PesoSpec

    End Function
    Function getTabledData_Spessore(propertyName As String) As Decimal Implements IDataManager.getTabledData_Spessore

    End Function

    Function getTabledData_Parametro(propertyName As String, paramName As String) As Object Implements IDataManager.getTabledData_Parametro

    End Function

    Function getTabledData_PolygonFromParameter(propertyName As String, paramName As String) As List(Of Point) Implements IDataManager.getTabledData_PolygonFromParameter

    End Function
    Function getSysParam_Deprecato(parName As String) As String Implements IDataManager.getSysParam_Deprecato

    End Function
    Function evaluateExpression(expression As String) As Object Implements IDataManager.evaluateExpression

    End Function

    Function getImmagineFullNameFromProperty() As ResourceFullName Implements IDataManager.getImmagineFullNameFromProperty

    End Function

    Function getParametroCostruttivo_OBJ(itemID As String, parName As String) As Object Implements IDataManager.getParametroCostruttivo_OBJ

    End Function

    Function getParametroCostruttivo_DEC(itemID As String, parName As String) As Decimal Implements IDataManager.getParametroCostruttivo_DEC

    End Function
    Function getParametroCostruttivo_STR(itemID As String, parName As String) As String Implements IDataManager.getParametroCostruttivo_STR

    End Function
    Function getParametroCostruttivo_NullableOfDEC(itemID As String, parName As String) As Decimal? Implements IDataManager.getParametroCostruttivo_NullableOfDEC

    End Function

    Function getExternalID_from_CADCAM(AgileID As String) As String Implements IDataManager.getExternalID_from_CADCAM

    End Function


    Function getParametriPerMaicoWin_da_VBS() As Dictionary(Of String, String) Implements IDataManager.getParametriPerMaicoWin_da_VBS

    End Function
    Function getParametriGenerici_da_VBS() As Dictionary(Of String, String) Implements IDataManager.getParametriGenerici_da_VBS

    End Function

    Function getInfoLavorazione_da_VBS() As Object Implements IDataManager.getInfoLavorazione_da_VBS

    End Function

End Class
#End Region



Public Class DMRilievoMisure

End Class
