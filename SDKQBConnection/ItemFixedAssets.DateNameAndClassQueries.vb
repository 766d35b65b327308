Imports Enumerations

Partial Public Class ItemFixedAssets

    ''' <summary>
    ''' Obtiene la información de uno o todos los objetos ItemFixedAsset contenida en QuickBooks
    ''' </summary>
    ''' <param name="FromModifiedDate">Fecha de inicio de consulta</param>
    ''' <param name="ToModifiedDate">Fecha de fin de consulta</param>
    ''' <param name="MaxReturned">Número máximo de objetos a obtener (todos, si se omite o vale cero)</param>
    ''' <param name="errorMsg">Variable de retorno con mensaje de error. (Cadena vacía si resulta OK)</param>
    ''' <returns>Devuelve una lista genérica de objetos ItemFixedAsset</returns>
    Public Function GetItemFixedAssetsByDateRange(FromModifiedDate As Date, ToModifiedDate As Date, Optional ByVal MaxReturned As Integer = 0, Optional ByRef errorMsg As String = "") As List(Of ItemFixedAsset)
        Try
            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent(TableNameQB & " table: Error: " & errorMsg)
                Return New List(Of ItemFixedAsset)
            End If

            ' Equal dates are rejected as well, so a range that starts and ends at the same
            ' instant never reaches QuickBooks.
            If FromModifiedDate >= ToModifiedDate Then
                errorMsg = "Error: FromModifiedDate cannot be bigger or equal than ToModifiedDate"
                RaiseEvent ErrorEvent(TableNameQB & " table: Error: " & errorMsg)
                Return New List(Of ItemFixedAsset)
            End If

            itemFixedAssetList = New List(Of ItemFixedAsset)

            ' Cancellation is checked right after this status event. A cancel requested by this
            ' point stops the query before any request is built or sent.
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of ItemFixedAsset)
            End If

            ' A fresh builder is used for each request so that elements from an earlier query
            ' cannot leak into this one.
            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly(QBRequest.ItemFixedAssetQueryRq)
                ' A zero or negative MaxReturned writes no element, so -5 behaves like 0 and
                ' returns every match.
                If MaxReturned > 0 Then .CreateElement("MaxReturned", MaxReturned)
                'Filters
                .CreateElement("FromModifiedDate", .QBFormatDate(FromModifiedDate.ToString))
                .CreateElement("ToModifiedDate", .QBFormatDate(ToModifiedDate.ToString))
                ' OwnerID 0 asks QuickBooks to return the public custom fields with each item.
                .CreateElement("OwnerID", "0")
                .EndAggregate(QBRequest.ItemFixedAssetQueryRq)

                gResponse = .NewSendRequest()
            End With

            ' The builder is replaced once the response is held, so later users of the shared
            ' builder start from an empty request.
            gXmlBuilder = New XMLBLDR

            RaiseEvent StatusEvent("QuickBooks Queried")
            ' A cancel seen here throws away a response that has already arrived. The public
            ' status fields are not updated.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of ItemFixedAsset)
            End If

            ' An empty or Nothing response is treated as a failed send. The "=" comparison treats
            ' Nothing and "" as equal.
            If gResponse = vbNullString Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent(TableNameQB & " table: Error: " & errorMsg)
                Return New List(Of ItemFixedAsset)
            End If

            ' This loads the status code, severity and message for this table into the shared
            ' status values read below.
            GetAttributes(TableNameQB)
            ' Only "0" counts as success. Any other code, even one without error severity, takes
            ' the error path and returns an empty list.
            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
                ' The walker fills the field list, so the caller receives that instance.
                WalkItemFixedAssetQueryRs(itemFixedAssetList, "", False, False)
                Return itemFixedAssetList
            End If

            errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
            RaiseEvent ErrorEvent(TableNameQB & " table: Error: " & errorMsg)
            Return New List(Of ItemFixedAsset)
        Catch ex As Exception
            ' errorMsg gets a fixed "ItemFixedAsset" prefix, while the event text is built from
            ' TableNameQB. The two texts match only while that constant keeps this value.
            errorMsg = "ItemFixedAsset" & " table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent(TableNameQB & " table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of ItemFixedAsset)
        End Try
    End Function

    ''' <summary>
    ''' Obtiene la información de un objeto ItemFixedAsset por Name
    ''' </summary>
    ''' <param name="Name">Filtro.Name que identifica el objeto ItemFixedAsset a extraer.</param>
    ''' <param name="MatchCriterion">Filtro.Criterio de selección. Valores del enumerado qbMatchCriterion. miStartsWith o miEndsWith.</param>
    ''' <param name="MaxReturned">Número máximo de objetos a obtener (todos, si se omite o vale cero)</param>
    ''' <param name="errorMsg">Variable de retorno con mensaje de error. (Cadena vacía si resulta OK)</param>
    ''' <returns>Devuelve una lista genérica de objetos ItemFixedAsset</returns>
    Public Function GetItemFixedAssetByName(Name As String, MatchCriterion As qbMatchCriterion, Optional ByVal MaxReturned As Integer = 0, Optional ByRef errorMsg As String = "") As List(Of ItemFixedAsset)
        Try
            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent(TableNameQB & " table: Error: " & errorMsg)
                Return New List(Of ItemFixedAsset)
            End If

            ' The list is reset before the cancel check, so a cancelled call still empties the
            ' previous results.
            itemFixedAssetList = New List(Of ItemFixedAsset)

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of ItemFixedAsset)
            End If

            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly(QBRequest.ItemFixedAssetQueryRq)
                If MaxReturned > 0 Then .CreateElement("MaxReturned", MaxReturned)
                'Filters
                .OpenAggregateOnly(QBFilterRequest.NameFilter)
                ' The enum code is translated to its qbXML tag text through the shared enum table.
                ' A code missing from that table cannot be sent as given.
                .CreateElement("MatchCriterion", gEnum.GetQBEnumByEnumType(EnumType.qbMatchCriterion).GetEnumXMLtagByCode(MatchCriterion))
                .CreateElement("Name", Name)
                .EndAggregate(QBFilterRequest.NameFilter)
                .CreateElement("OwnerID", "0")
                .EndAggregate(QBRequest.ItemFixedAssetQueryRq)

                gResponse = .NewSendRequest()
            End With

            gXmlBuilder = New XMLBLDR

            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of ItemFixedAsset)
            End If

            If gResponse = vbNullString Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent(TableNameQB & " table: Error: " & errorMsg)
                Return New List(Of ItemFixedAsset)
            End If

            GetAttributes(TableNameQB)
            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
                WalkItemFixedAssetQueryRs(itemFixedAssetList, "", False, False)
                Return itemFixedAssetList
            End If

            errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
            RaiseEvent ErrorEvent(TableNameQB & " table: Error: " & errorMsg)
            Return New List(Of ItemFixedAsset)
        Catch ex As Exception
            errorMsg = "ItemFixedAsset" & " table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent(TableNameQB & " table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of ItemFixedAsset)
        End Try
    End Function

    ''' <summary>
    ''' Obtiene la información de uno o todos los objetos ItemFixedAsset por Name que esté entre el rango de los valores proporcionados.
    ''' </summary>
    ''' <param name="FromName">Filtro.NameRange.FromName. Para recoger objetos a partir de un valor. If "", omits</param>
    ''' <param name="ToName">Filtro.NameRange.ToName. Para recoger objetos hasta un valor. If "", omits</param>
    ''' <param name="MaxReturned">Número máximo de objetos a obtener (todos, si se omite o vale cero)</param>
    ''' <param name="errorMsg">Variable de retorno con mensaje de error. (Cadena vacía si resulta OK)</param>
    ''' <returns>Devuelve una lista genérica de objetos ItemFixedAsset</returns>
    Public Function GetItemFixedAssetByNameRange(FromName As String, ToName As String, Optional ByVal MaxReturned As Integer = 0, Optional ByRef errorMsg As String = "") As List(Of ItemFixedAsset)
        Try
            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent(TableNameQB & " table: Error: " & errorMsg)
                Return New List(Of ItemFixedAsset)
            End If

            itemFixedAssetList = New List(Of ItemFixedAsset)

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of ItemFixedAsset)
            End If

            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly(QBRequest.ItemFixedAssetQueryRq)
                If MaxReturned > 0 Then .CreateElement("MaxReturned", MaxReturned)
                'Filters
                .OpenAggregateOnly(QBFilterRequest.NameRangeFilter)
                ' An empty bound is left out, so that end of the range stays open. No check orders
                ' FromName against ToName.
                If FromName <> "" Then .CreateElement("FromName", FromName)
                If ToName <> "" Then .CreateElement("ToName", ToName)
                .EndAggregate(QBFilterRequest.NameRangeFilter)
                .CreateElement("OwnerID", "0")
                .EndAggregate(QBRequest.ItemFixedAssetQueryRq)

                gResponse = .NewSendRequest()
            End With

            gXmlBuilder = New XMLBLDR

            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of ItemFixedAsset)
            End If

            If gResponse = vbNullString Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent(TableNameQB & " table: Error: " & errorMsg)
                Return New List(Of ItemFixedAsset)
            End If

            GetAttributes(TableNameQB)
            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
                WalkItemFixedAssetQueryRs(itemFixedAssetList, "", False, False)
                Return itemFixedAssetList
            End If

            errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
            RaiseEvent ErrorEvent(TableNameQB & " table: Error: " & errorMsg)
            Return New List(Of ItemFixedAsset)
        Catch ex As Exception
            errorMsg = "ItemFixedAsset" & " table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent(TableNameQB & " table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of ItemFixedAsset)
        End Try
    End Function

    ''' <summary>
    ''' Obtiene la información de uno o todos los objetos ItemFixedAsset por ListID asociada a la clase en jerarquías de QuickBooks.
    ''' </summary>
    ''' <param name="ListID">Filtro.ClassFilter.ListID. Identificador interno de la clase a extraer.</param>
    ''' <param name="ListIDs">Una lista de Filtro.ClassFilter.ListID. Lista de identificadores internos de clases a extraer.</param>
    ''' <param name="MaxReturned">Número máximo de objetos a obtener (todos, si se omite o vale cero)</param>
    ''' <param name="errorMsg">Variable de retorno con mensaje de error. (Cadena vacía si resulta OK)</param>
    ''' <returns>Devuelve una lista genérica de objetos ItemFixedAsset</returns>
    Public Function GetItemFixedAssetByClassListIDs(ListID As String, Optional ByVal ListIDs As List(Of String) = Nothing, Optional ByVal MaxReturned As Integer = 0, Optional ByRef errorMsg As String = "") As List(Of ItemFixedAsset)
        Try
            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent(TableNameQB & " table: Error: " & errorMsg)
                Return New List(Of ItemFixedAsset)
            End If

            itemFixedAssetList = New List(Of ItemFixedAsset)
            Dim ListaListIDs As New List(Of String)

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of ItemFixedAsset)
            End If

            Dim listOfListIDs As New List(Of String)
            ' When ListIDs is given, a copy of it is used and ListID is appended to the copy, so
            ' the caller's list is left unchanged.
            If Not IsNothing(ListIDs) Then listOfListIDs = New List(Of String)(ListIDs)
            ' A Nothing ListID is skipped. An empty string is not Nothing, so it is added as an
            ' empty ListID element.
            If Not IsNothing(ListID) Then listOfListIDs.Add(ListID)

            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly(QBRequest.ItemFixedAssetQueryRq)
                ' In the class filter queries, MaxReturned is written before the filter aggregate.
                ' In the name queries it comes after.
                If MaxReturned > 0 Then .CreateElement("MaxReturned", MaxReturned)
                'Filters
                .OpenAggregateOnly(QBFilterRequest.ClassFilter)
                ' With no IDs at all, the ClassFilter aggregate is sent with no children.
                For Each foo As String In listOfListIDs
                    .CreateElement("ListID", foo)
                Next
                .EndAggregate(QBFilterRequest.ClassFilter)
                .CreateElement("OwnerID", "0")
                .EndAggregate(QBRequest.ItemFixedAssetQueryRq)

                gResponse = .NewSendRequest()
            End With

            gXmlBuilder = New XMLBLDR

            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of ItemFixedAsset)
            End If

            If gResponse = vbNullString Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent(TableNameQB & " table: Error: " & errorMsg)
                Return New List(Of ItemFixedAsset)
            End If

            GetAttributes(TableNameQB)
            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
                WalkItemFixedAssetQueryRs(itemFixedAssetList, "", False, False)
                Return itemFixedAssetList
            End If

            errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
            RaiseEvent ErrorEvent(TableNameQB & " table: Error: " & errorMsg)
            Return New List(Of ItemFixedAsset)
        Catch ex As Exception
            errorMsg = "ItemFixedAsset" & " table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent(TableNameQB & " table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of ItemFixedAsset)
        End Try
    End Function

    ''' <summary>
    ''' Obtiene la información de uno o todos los objetos ItemFixedAsset por FullName asociada a la clase en jerarquías de QuickBooks.
    ''' </summary>
    ''' <param name="FullName">Filtro.ClassFilter.FullName. Identificador interno completo de la clase a extraer.</param>
    ''' <param name="FullNames">Una lista de Filtro.ClassFilter.FullName. Lista de identificadores internos completos de clases a extraer</param>
    ''' <param name="MaxReturned">Número máximo de objetos a obtener (todos, si se omite o vale cero)</param>
    ''' <param name="errorMsg">Variable de retorno con mensaje de error. (Cadena vacía si resulta OK)</param>
    ''' <returns>Devuelve una lista genérica de objetos ItemFixedAsset</returns>
    Public Function GetItemFixedAssetByClassFullNames(FullName As String, Optional ByVal FullNames As List(Of String) = Nothing, Optional ByVal MaxReturned As Integer = 0, Optional ByRef errorMsg As String = "") As List(Of ItemFixedAsset)
        Try
            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent(TableNameQB & " table: Error: " & errorMsg)
                Return New List(Of ItemFixedAsset)
            End If

            itemFixedAssetList = New List(Of ItemFixedAsset)
            Dim ListaFullNames As New List(Of String)

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of ItemFixedAsset)
            End If

            Dim listOfFullNames As New List(Of String)
            ' When FullNames is given, FullName is appended to a copy of it, so the caller's list
            ' is left unchanged.
            If Not IsNothing(FullNames) Then listOfFullNames = New List(Of String)(FullNames)
            ' A Nothing FullName is skipped. An empty string is still added as an empty FullName
            ' element.
            If Not IsNothing(FullName) Then listOfFullNames.Add(FullName)

            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly(QBRequest.ItemFixedAssetQueryRq)
                If MaxReturned > 0 Then .CreateElement("MaxReturned", MaxReturned)
                'Filters
                .OpenAggregateOnly(QBFilterRequest.ClassFilter)
                ' With neither argument given, the ClassFilter aggregate is sent empty.
                For Each foo As String In listOfFullNames
                    .CreateElement("FullName", foo)
                Next
                .EndAggregate(QBFilterRequest.ClassFilter)
                .CreateElement("OwnerID", "0")
                .EndAggregate(QBRequest.ItemFixedAssetQueryRq)

                gResponse = .NewSendRequest()
            End With

            gXmlBuilder = New XMLBLDR

            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of ItemFixedAsset)
            End If

            If gResponse = vbNullString Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent(TableNameQB & " table: Error: " & errorMsg)
                Return New List(Of ItemFixedAsset)
            End If

            GetAttributes(TableNameQB)
            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
                WalkItemFixedAssetQueryRs(itemFixedAssetList, "", False, False)
                Return itemFixedAssetList
            End If

            errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
            RaiseEvent ErrorEvent(TableNameQB & " table: Error: " & errorMsg)
            Return New List(Of ItemFixedAsset)
        Catch ex As Exception
            errorMsg = "ItemFixedAsset" & " table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent(TableNameQB & " table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of ItemFixedAsset)
        End Try
    End Function

End Class
