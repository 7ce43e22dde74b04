' Creates, alters and removes user-defined metadata in an SAP Business One company through DI API
' objects obtained from AddOn.Company: user tables, user fields and their valid values, keys,
' UDOs, formatted searches and user queries. Each operation follows the same cycle. It gets a
' metadata object, sets its properties, calls Add, Update or Remove, and releases the COM object
' with ComUtils.Release. A non-zero result then becomes an exception built from the company's last
' error code and description. Duplicate-creation errors go through the shared
' Throw*AlreadyExistsException switches, which choose between a typed exception and a normal
' return. Removal and change methods first resolve names to numeric keys with the lookup
' functions, which return negative sentinels when nothing matches.
Imports PRINOFEN.Common.AppFX.Utils
Imports SAPbobsCOM
Imports VELLANIA.Common.DAL
Imports VELLANIA.Common.Servizi

Public Class DbUtil


#Region "Populate Database"

    ''' <summary>
    ''' Shared across the whole process. When True, a duplicate user field raises
    ''' FieldAlreadyExistsException. When False, the add (and the -2035 branch of
    ''' RemoveFieldValidValues) calls PrintErrorInDebugWindow and returns without error.
    ''' </summary>
    Public Shared Property ThrowFieldAlreadyExistsException As Boolean = True

    ''' <summary>
    ''' Same switch for AddUserTable, applied when the company reports error -2035.
    ''' </summary>
    Public Shared Property ThrowTableAlreadyExistsException As Boolean = True


    ''' <summary>
    ''' Same switch for AddUserKey, which treats error code -1 as the duplicate case.
    ''' </summary>
    Public Shared Property ThrowKeyAlreadyExistsException As Boolean = True

    ''' <summary>
    ''' Same switch for AddUserQuery. When False, a duplicate makes it return -1 instead of a query
    ''' key.
    ''' </summary>
    Public Shared Property ThrowQueryAlreadyExistsException As Boolean = True

    ''' <summary>
    ''' Same switch for AddUDO, applied when the company reports error -2035.
    ''' </summary>
    Public Shared Property ThrowUDOAlreadyExistsException As Boolean = True


    ''' <summary>
    ''' Creates a user table of the given type by filling a fresh UserTablesMD and calling Add,
    ''' which returns 0 on success. Error -2035 is handled as an existing table according to
    ''' ThrowTableAlreadyExistsException. Any other failure becomes an ApplicationException carrying
    ''' the code and description.
    ''' </summary>
    Public Shared Sub AddUserTable(ByVal Name As String, ByVal Description As String, ByVal Type As SAPbobsCOM.BoUTBTableType)

        Dim oUserTablesMD As SAPbobsCOM.UserTablesMD
        oUserTablesMD = AddOn.Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserTables)
        oUserTablesMD.TableName = Name
        oUserTablesMD.TableDescription = Description
        oUserTablesMD.TableType = Type

        Dim Result As Integer
        Result = oUserTablesMD.Add()

        ' Released before the result is examined. The error code and text are read from
        ' AddOn.Company, not from this object.
        ComUtils.Release(oUserTablesMD)

        ' Integer to Boolean conversion: any non-zero result counts as a failure.
        If Result Then
            If AddOn.Company.GetLastErrorCode = -2035 Then
                If ThrowTableAlreadyExistsException Then
                    Throw New TableAlreadyExistsException
                Else
                    PrintErrorInDebugWindow(String.Format("AddUserTable '{0}'", Name))
                End If
            Else
                Throw New ApplicationException(AddOn.Company.GetLastErrorCode & " " & AddOn.Company.GetLastErrorDescription)
            End If
        End If

    End Sub

    ''' <summary>
    ''' The AddUserField overloads only supply defaults to _AddUserField: no subtype, no edit size,
    ''' no valid values, an empty linked table, not mandatory and no default value. For example,
    ''' AddUserField(t, f, d, type, 30) passes editSize 30 and leaves everything else at those
    ''' defaults.
    ''' </summary>
    Public Shared Sub AddUserField(ByVal tableName As String, ByVal fieldName As String, ByVal fieldDescription As String, ByVal fieldType As BoFieldTypes)
        _AddUserField(tableName, fieldName, fieldDescription, fieldType, Nothing, Nothing, Nothing, "", False, Nothing)
    End Sub

    Public Shared Sub AddUserField(ByVal tableName As String, ByVal fieldName As String, ByVal fieldDescription As String, ByVal fieldType As BoFieldTypes, mandatory As Boolean)
        _AddUserField(tableName, fieldName, fieldDescription, fieldType, Nothing, Nothing, Nothing, "", mandatory, Nothing)
    End Sub


    Public Shared Sub AddUserField(ByVal tableName As String, ByVal fieldName As String, ByVal fieldDescription As String, ByVal fieldType As BoFieldTypes, editSize As Integer)
        _AddUserField(tableName, fieldName, fieldDescription, fieldType, Nothing, editSize, Nothing, "", False, Nothing)
    End Sub

    Public Shared Sub AddUserField(ByVal tableName As String, ByVal fieldName As String, ByVal fieldDescription As String, ByVal fieldType As BoFieldTypes, editSize As Integer, mandatory As Boolean)
        _AddUserField(tableName, fieldName, fieldDescription, fieldType, Nothing, editSize, Nothing, "", mandatory, Nothing)
    End Sub

    ''' <summary>
    ''' An empty linkedTable means no link, because only a non-empty value is set on the field.
    ''' </summary>
    Public Shared Sub AddUserField(ByVal tableName As String, ByVal fieldName As String, ByVal fieldDescription As String, ByVal fieldType As BoFieldTypes, editSize As Integer, ByVal linkedTable As String)
        _AddUserField(tableName, fieldName, fieldDescription, fieldType, Nothing, editSize, Nothing, linkedTable, False, Nothing)
    End Sub


    Public Shared Sub AddUserField(ByVal tableName As String, ByVal fieldName As String, ByVal fieldDescription As String, ByVal fieldType As BoFieldTypes, editSize As Integer, ByVal linkedTable As String, mandatory As Boolean)
        _AddUserField(tableName, fieldName, fieldDescription, fieldType, Nothing, editSize, Nothing, linkedTable, mandatory, Nothing)
    End Sub

    Public Shared Sub AddUserField(ByVal tableName As String, ByVal fieldName As String, ByVal fieldDescription As String, ByVal fieldType As BoFieldTypes, editSize As Integer, ByVal values As Hashtable)
        _AddUserField(tableName, fieldName, fieldDescription, fieldType, Nothing, editSize, values, "", False, Nothing)
    End Sub

    ''' <summary>
    ''' The default value is passed on, but the field stays non-mandatory.
    ''' </summary>
    Public Shared Sub AddUserField(ByVal tableName As String, ByVal fieldName As String, ByVal fieldDescription As String, ByVal fieldType As BoFieldTypes, editSize As Integer, ByVal values As Hashtable, ByVal defaultValue As String)
        _AddUserField(tableName, fieldName, fieldDescription, fieldType, Nothing, editSize, values, "", False, defaultValue)
    End Sub

    Public Shared Sub AddUserField(ByVal tableName As String, ByVal fieldName As String, ByVal fieldDescription As String, ByVal fieldType As BoFieldTypes, editSize As Integer, ByVal values As Hashtable, ByVal defaultValue As String, mandatory As Boolean)
        _AddUserField(tableName, fieldName, fieldDescription, fieldType, Nothing, editSize, values, "", mandatory, defaultValue)
    End Sub


    ''' <summary>
    ''' The only overload that sets a subtype. Edit size is left to the DI API default.
    ''' </summary>
    Public Shared Sub AddUserField(ByVal tableName As String, ByVal fieldName As String, ByVal fieldDescription As String, ByVal fieldType As BoFieldTypes, fieldSubType As BoFldSubTypes)
        _AddUserField(tableName, fieldName, fieldDescription, fieldType, fieldSubType, Nothing, Nothing, "", False, Nothing)
    End Sub

    ''' <summary>
    ''' Builds one UserFieldsMD from the arguments and adds it. The nullable subtype and edit size
    ''' are applied only when they have a value, so overloads that pass Nothing keep the DI API
    ''' defaults.
    ''' </summary>
    Private Shared Sub _AddUserField(ByVal tableName As String, ByVal fieldName As String, ByVal fieldDescription As String, ByVal fieldType As BoFieldTypes, _
                                     ByVal fieldSubType As BoFldSubTypes?, ByVal editSize As Integer?, ByVal values As Hashtable, ByVal linkedTable As String, _
                                     mandatory As Boolean, defaultValue As String)

        Dim oUserFieldsMD As SAPbobsCOM.UserFieldsMD
        oUserFieldsMD = AddOn.Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserFields)

        With oUserFieldsMD
            .TableName = tableName
            .Name = fieldName
            .Description = fieldDescription
            .Type = fieldType
            ' A mandatory field takes defaultValue here. The later non-Nothing check assigns it
            ' again, so both paths end with the same default whenever one is given.
            If mandatory Then
                .Mandatory = BoYesNoEnum.tYES
                .DefaultValue = defaultValue
            Else
                .Mandatory = BoYesNoEnum.tNO
            End If


            If fieldSubType.HasValue Then
                .SubType = fieldSubType.Value
            End If

            If editSize.HasValue Then
                .EditSize = editSize.Value
            End If

            If values IsNot Nothing Then

                ' ValidValues already holds one line. The first entry fills it, and each later
                ' entry first appends a line with Add, so three entries mean two Add calls.
                ' Hashtable enumeration does not follow insertion order, so the stored order of
                ' values can differ from the order they were put in.
                Dim fisrt As Boolean = True

                For Each keyValue As DictionaryEntry In values
                    With .ValidValues
                        If Not fisrt Then
                            .Add()
                        End If
                        .Value = keyValue.Key.ToString
                        .Description = keyValue.Value.ToString
                        fisrt = False
                    End With
                Next

            End If

            If linkedTable <> "" Then
                .LinkedTable = linkedTable
            End If


            If defaultValue IsNot Nothing Then
                .DefaultValue = defaultValue
            End If

        End With


        Dim Result As Integer
        Result = oUserFieldsMD.Add()

        ComUtils.Release(oUserFieldsMD)

        If Result Then
            ' -2035 is handled as an existing field, governed by ThrowFieldAlreadyExistsException.
            If AddOn.Company.GetLastErrorCode = -2035 Then
                If ThrowFieldAlreadyExistsException Then
                    Throw New FieldAlreadyExistsException
                Else
                    PrintErrorInDebugWindow(String.Format("AddUserField '{0}.{1}'", tableName, fieldName))
                End If
            ElseIf AddOn.Company.GetLastErrorCode = -5002 Then
                If GetUserFieldID(tableName, fieldName) = -1 Then
                    Throw New ApplicationException(AddOn.Company.GetLastErrorCode & " " & AddOn.Company.GetLastErrorDescription)
                Else
                    If ThrowFieldAlreadyExistsException Then
                        Throw New FieldAlreadyExistsException
                    Else
                        PrintErrorInDebugWindow(String.Format("AddUserField '{0}.{1}'", tableName, fieldName))
                    End If
                End If
            Else
                Throw New ApplicationException(AddOn.Company.GetLastErrorCode & " " & AddOn.Company.GetLastErrorDescription)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Appends valid values to an existing user field. The field is loaded by table name and the
    ''' numeric ID from GetUserFieldID. Each entry calls Add first, so new lines go after the stored
    ''' ones, and Update then writes the whole field back. A field that cannot be loaded throws
    ''' before Update.
    ''' </summary>
    Public Shared Sub AddFieldValidValues(ByVal tableName As String, ByVal fieldName As String, ByVal values As Hashtable)
        Dim oUserFieldsMD As SAPbobsCOM.UserFieldsMD
        oUserFieldsMD = AddOn.Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserFields)

        If oUserFieldsMD.GetByKey(tableName, GetUserFieldID(tableName, fieldName)) Then
            For Each keyValue As DictionaryEntry In values
                With oUserFieldsMD.ValidValues
                    .Add()
                    .Value = keyValue.Key.ToString
                    .Description = keyValue.Value.ToString
                End With
            Next
        Else
            Throw New ApplicationException("Campo utente " & fieldName & " in tabella " & tableName & " non trovato.")
        End If

        Dim Result As Integer
        Result = oUserFieldsMD.Update()

        ComUtils.Release(oUserFieldsMD)

        If Result Then Throw New ApplicationException(AddOn.Company.GetLastErrorCode & " " & AddOn.Company.GetLastErrorDescription)
    End Sub

    ''' <summary>
    ''' Deletes one valid value whose Value equals value exactly, then writes the field back with
    ''' Update.
    ''' </summary>
    Public Shared Sub RemoveFieldValidValues(ByVal tableName As String, ByVal fieldName As String, ByVal value As String)
        Dim oUserFieldsMD As SAPbobsCOM.UserFieldsMD
        oUserFieldsMD = AddOn.Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserFields)

        If oUserFieldsMD.GetByKey(tableName, GetUserFieldID(tableName, fieldName)) Then

            ' Walks from the last line down and stops at the first match, so with duplicate values
            ' only the last one is deleted. If nothing matches, Update still runs with the list
            ' unchanged.
            For i As Integer = oUserFieldsMD.ValidValues.Count - 1 To 0 Step -1
                oUserFieldsMD.ValidValues.SetCurrentLine(i)

                If oUserFieldsMD.ValidValues.Value = value Then
                    oUserFieldsMD.ValidValues.Delete()
                    Exit For
                End If
            Next
        Else
            Throw New ApplicationException("Campo utente " & fieldName & " in tabella " & tableName & " non trovato.")
        End If

        Dim Result As Integer
        Result = oUserFieldsMD.Update()

        ComUtils.Release(oUserFieldsMD)

        If Result Then
            If AddOn.Company.GetLastErrorCode = -2035 Then
                If ThrowFieldAlreadyExistsException Then
                    Throw New FieldAlreadyExistsException
                Else
                    PrintErrorInDebugWindow(String.Format("RemoveFieldValidValues '{0}.{1}.{2}'", tableName, fieldName, value))
                End If
            Else
                Throw New ApplicationException(AddOn.Company.GetLastErrorCode & " " & AddOn.Company.GetLastErrorDescription)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Overload that always creates a unique key.
    ''' </summary>
    Public Shared Sub AddUserKey(ByVal tableName As String, ByVal keyName As String, ByVal ParamArray fields As String())
        AddUserKey(tableName, keyName, True, fields)
    End Sub

    ''' <summary>
    ''' Creates a user key over the given column aliases, passed as a ParamArray. univoco selects a
    ''' unique or non-unique key.
    ''' </summary>
    Public Shared Sub AddUserKey(ByVal tableName As String, ByVal keyName As String, univoco As Boolean, ByVal ParamArray fields As String())

        Dim oUserKeysMD As SAPbobsCOM.UserKeysMD
        oUserKeysMD = AddOn.Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserKeys)
        With oUserKeysMD
            .TableName = tableName
            .KeyName = keyName
            If univoco Then
                .Unique = SAPbobsCOM.BoYesNoEnum.tYES
            Else
                .Unique = SAPbobsCOM.BoYesNoEnum.tNO
            End If

            ' As with valid values, the first column fills the existing element line and each
            ' further column adds a line first. With no fields, no column alias is set.
            Dim fisrt As Boolean = True
            For Each field As String In fields
                If Not fisrt Then .Elements.Add()
                .Elements.ColumnAlias = field
                fisrt = False
            Next
        End With

        Dim Result As Integer
        Result = oUserKeysMD.Add()
        ComUtils.Release(oUserKeysMD)
        If Result Then
            ' Error code -1 is treated as an existing key and routed through
            ' ThrowKeyAlreadyExistsException.
            If AddOn.Company.GetLastErrorCode = -1 Then
                If ThrowKeyAlreadyExistsException Then
                    Throw New KeyAlreadyExistsException
                Else
                    PrintErrorInDebugWindow(String.Format("AddUserKey '{0}.{1}'", tableName, keyName))
                End If
            Else
                Throw New ApplicationException(AddOn.Company.GetLastErrorCode & " " & AddOn.Company.GetLastErrorDescription)
            End If
        End If

    End Sub

#End Region

#Region "Rollback Database"

    ''' <summary>
    ''' Removes a user field by name. The name is first resolved to its numeric ID, and -1 means no
    ''' such field, which throws before any COM object is created.
    ''' </summary>
    Public Shared Sub RemoveUserField(ByVal tableName As String, ByVal fieldName As String)
        Dim fieldId As Integer = DbUtil.GetUserFieldID(tableName, fieldName)

        If fieldId = -1 Then
            Throw New ApplicationException(String.Format("{0}.{1}: campo non trovato.", tableName, fieldName))
        End If

        Dim oUserFieldsMD As SAPbobsCOM.UserFieldsMD
        oUserFieldsMD = AddOn.Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserFields)
        Try
            ' If GetByKey does not load the field, no Remove is attempted and the method returns
            ' normally.
            If oUserFieldsMD.GetByKey(tableName, fieldId) Then
                If oUserFieldsMD.Remove() <> 0 Then _
                    Throw New ApplicationException(AddOn.Company.GetLastErrorCode & " " & AddOn.Company.GetLastErrorDescription)
            End If
        Catch ex As Exception
            ' The catch rethrows unchanged. The Finally block releases the COM object on both
            ' success and failure, and the other removal methods use the same shape.
            Throw
        Finally
            ComUtils.Release(oUserFieldsMD)
        End Try

    End Sub

    ''' <summary>
    ''' Removes a user table. Unlike RemoveUserField, a table that GetByKey cannot load raises an
    ''' ApplicationException.
    ''' </summary>
    Public Shared Sub RemoveUserTable(ByVal tableName As String)
        Dim oUserTablesMD As SAPbobsCOM.UserTablesMD
        oUserTablesMD = AddOn.Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserTables)

        Try
            If oUserTablesMD.GetByKey(tableName) Then
                If oUserTablesMD.Remove() <> 0 Then _
                    Throw New ApplicationException(AddOn.Company.GetLastErrorCode & " " & AddOn.Company.GetLastErrorDescription)
            Else
                Throw New ApplicationException(String.Format("{0}: tabella non trovata.", tableName))
            End If
        Catch ex As Exception
            Throw
        Finally
            ComUtils.Release(oUserTablesMD)
        End Try




    End Sub

    ''' <summary>
    ''' Loads the permission tree entry by ID and removes it. Only the return code of Remove decides
    ''' success, and the GetByKey result is not examined.
    ''' </summary>
    Public Shared Sub RemoveUserPermissionTree(ByVal permissionID As String)

        Dim oUserPermissionTree As SAPbobsCOM.UserPermissionTree
        oUserPermissionTree = AddOn.Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserPermissionTree)
        Try
            oUserPermissionTree.GetByKey(permissionID)

            If oUserPermissionTree.Remove() <> 0 Then
                Throw New ApplicationException(AddOn.Company.GetLastErrorCode & " " & AddOn.Company.GetLastErrorDescription)
            End If
        Catch ex As Exception
            Throw
        Finally
            ComUtils.Release(oUserPermissionTree)
        End Try
    End Sub

    ''' <summary>
    ''' Removes a user-defined object by its code. As with the permission tree, only the result of
    ''' Remove is checked, and the object is released in Finally.
    ''' </summary>
    Public Shared Sub RemoveUDO(ByVal UdoCode As String)
        Dim oUserObjectsMD As SAPbobsCOM.UserObjectsMD
        oUserObjectsMD = AddOn.Company.GetBusinessObject(BoObjectTypes.oUserObjectsMD)
        Try
            oUserObjectsMD.GetByKey(UdoCode)
            If oUserObjectsMD.Remove() <> 0 Then
                Throw New ApplicationException(AddOn.Company.GetLastErrorCode & " " & AddOn.Company.GetLastErrorDescription)
            End If
        Catch ex As Exception
            Throw
        Finally
            ComUtils.Release(oUserObjectsMD)
        End Try
    End Sub

    ''' <summary>
    ''' Removes a user key by name. ServiziUserKey.GetKeyIdByName maps the name to a key ID, and a
    ''' result of -1 is taken as not found.
    ''' </summary>
    Public Shared Sub RemoveUserKey(ByVal tableName As String, ByVal keyName As String)
        Dim keyId As Integer = ServiziUserKey.GetKeyIdByName(tableName, keyName)

        If keyId = -1 Then
            Throw New ApplicationException(String.Format("{0}.{1}: key non trovata.", tableName, keyName))
        End If

        Dim oUserKeysMD As SAPbobsCOM.UserKeysMD
        oUserKeysMD = AddOn.Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserKeys)
        Try
            oUserKeysMD.GetByKey(tableName, keyId)
            If oUserKeysMD.Remove() <> 0 Then _
                Throw New ApplicationException(AddOn.Company.GetLastErrorCode & " " & AddOn.Company.GetLastErrorDescription)
        Catch ex As Exception
            Throw
        Finally
            ComUtils.Release(oUserKeysMD)
        End Try
    End Sub

#End Region

#Region "Add/Change Field Properties"

    ''' <summary>
    ''' Returns the numeric FieldID of a user field by reading CUFD for the table and alias, or -1
    ''' when no row matches. Single quotes in both names are doubled before being placed in the SQL
    ''' literal, so A'B becomes A''B. The methods here that load, change or remove a field by name
    ''' all depend on this ID.
    ''' </summary>
    Public Shared Function GetUserFieldID(ByVal tableName As String, ByVal fieldName As String) As Integer
        Dim returnValue As Integer = -1
        Dim rs As Recordset

        rs = B1Helper.ExecuteQuery("SELECT ""FieldID"" FROM ""CUFD"" WHERE ""TableID"" = '" & Replace(tableName, "'", "''") & "' AND ""AliasID"" = '" & Replace(fieldName, "'", "''") & "'")

        ' Only the first row's first column is read and converted to Integer.
        If Not rs.EoF Then
            returnValue = rs.Fields.Item(0).Value
        End If

        ComUtils.Release(rs)

        Return returnValue
    End Function

    ''' <summary>
    ''' Loads the field by its ID, replaces only the description and writes it back with Update. A
    ''' field that cannot be loaded throws an ApplicationException.
    ''' </summary>
    Public Shared Sub ChangeFieldDescription(ByVal tableName As String, ByVal fieldName As String, ByVal newDescription As String)
        Dim oUserFieldsMD As SAPbobsCOM.UserFieldsMD
        oUserFieldsMD = AddOn.Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserFields)

        If oUserFieldsMD.GetByKey(tableName, GetUserFieldID(tableName, fieldName)) Then
            oUserFieldsMD.Description = newDescription

            Dim Result As Integer
            Result = oUserFieldsMD.Update()

            ComUtils.Release(oUserFieldsMD)

            If Result Then Throw New ApplicationException(AddOn.Company.GetLastErrorCode & " " & AddOn.Company.GetLastErrorDescription)
        Else
            Throw New ApplicationException("Campo utente " & fieldName & " in tabella " & tableName & " non trovato.")
        End If

    End Sub

    ''' <summary>
    ''' Same pattern as ChangeFieldDescription, changing only EditSize. A field that cannot be
    ''' loaded throws.
    ''' </summary>
    Public Shared Sub ChangeFieldEditSize(ByVal tableName As String, ByVal fieldName As String, ByVal newSize As Integer)
        Dim oUserFieldsMD As SAPbobsCOM.UserFieldsMD
        oUserFieldsMD = AddOn.Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserFields)

        If oUserFieldsMD.GetByKey(tableName, GetUserFieldID(tableName, fieldName)) Then
            oUserFieldsMD.EditSize = newSize

            Dim Result As Integer
            Result = oUserFieldsMD.Update()

            ComUtils.Release(oUserFieldsMD)

            If Result Then Throw New ApplicationException(AddOn.Company.GetLastErrorCode & " " & AddOn.Company.GetLastErrorDescription)
        Else
            Throw New ApplicationException("Campo utente " & fieldName & " in tabella " & tableName & " non trovato.")
        End If
    End Sub

    ''' <summary>
    ''' Adds a UserObjectsMD that the caller has already filled in. The object is released here, so
    ''' the caller must not use it after this call.
    ''' </summary>
    Public Shared Sub AddUDO(ByVal oUserObjectMD As SAPbobsCOM.UserObjectsMD)
        ' The code is copied before Add and Release so that it can still be reported after the
        ' object is gone.
        Dim UDOcode As String = oUserObjectMD.Code
        Dim Result As Integer
        Result = oUserObjectMD.Add()
        ComUtils.Release(oUserObjectMD)

        If Result Then
            ' -2035 is treated as an existing UDO, governed by ThrowUDOAlreadyExistsException.
            If AddOn.Company.GetLastErrorCode = -2035 Then
                If ThrowUDOAlreadyExistsException Then
                    Throw New UDOAlreadyExistsException
                Else
                    PrintErrorInDebugWindow(String.Format("AddUDO '{0}'", UDOcode))
                End If
            Else
                Throw New ApplicationException(AddOn.Company.GetLastErrorCode & " " & AddOn.Company.GetLastErrorDescription)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Attaches a query to a form item with no column and no refresh field. Because colonna is
    ''' False, ByField ends up tYES.
    ''' </summary>
    Public Shared Sub AddFormattedSearch(ByVal formType As String, ByVal itemID As String, ByVal queryId As Integer)
        _AddFormattedSearch(formType, itemID, queryId, "", "", False)
    End Sub

    Public Shared Sub AddFormattedSearch(ByVal formType As String, ByVal itemID As String, ByVal queryId As Integer, ByVal columnID As String, ByVal fieldID As String, ByVal colonna As Boolean)
        _AddFormattedSearch(formType, itemID, queryId, columnID, fieldID, colonna)
    End Sub

    ''' <summary>
    ''' Registers a formatted search that runs user query queryId on the given item of the form
    ''' type. An empty columnID leaves the column unset. A non-empty fieldID sets that field and
    ''' turns on both Refresh and ForceRefresh.
    ''' </summary>
    Private Shared Sub _AddFormattedSearch(ByVal formType As String, ByVal itemID As String, ByVal queryId As Integer, ByVal columnID As String, ByVal fieldID As String, colonna As Boolean)

        Dim oFormattedSearches As SAPbobsCOM.FormattedSearches
        oFormattedSearches = AddOn.Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oFormattedSearches)

        With oFormattedSearches
            .Action = BoFormattedSearchActionEnum.bofsaQuery
            .FormID = formType
            .ItemID = itemID
            .QueryID = queryId
            If columnID <> "" Then
                .ColumnID = columnID
            End If

            If fieldID <> "" Then
                .ForceRefresh = BoYesNoEnum.tYES
                .Refresh = BoYesNoEnum.tYES
                .FieldID = fieldID
            End If

            ' colonna maps inversely onto ByField: True gives tNO and False gives tYES.
            If colonna Then
                .ByField = BoYesNoEnum.tNO
            Else
                .ByField = BoYesNoEnum.tYES
            End If
        End With

        Dim Result As Integer
        Result = oFormattedSearches.Add()
        ComUtils.Release(oFormattedSearches)

        If Result <> 0 Then Throw New ApplicationException(AddOn.Company.GetLastErrorCode & " " & AddOn.Company.GetLastErrorDescription)
    End Sub

    ''' <summary>
    ''' Removes a formatted search found by form type, item and column through
    ''' ServiziFormattedSearch.GetIndex. A result of -1 throws before any COM object is created.
    ''' </summary>
    Public Shared Sub RemoveFormattedSearch(ByVal formType As String, ByVal itemID As String, ByVal columnID As String)
        Dim index As Integer = ServiziFormattedSearch.GetIndex(formType, itemID, columnID)

        If index = -1 Then
            Throw New ApplicationException(String.Format("{0}.{1}.{2}: formatted search non trovata.", formType, itemID, columnID))
        End If

        Dim oFormattedSearches As SAPbobsCOM.FormattedSearches
        oFormattedSearches = AddOn.Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oFormattedSearches)
        Try
            oFormattedSearches.GetByKey(index)
            If oFormattedSearches.Remove() <> 0 Then _
                Throw New ApplicationException(AddOn.Company.GetLastErrorCode & " " & AddOn.Company.GetLastErrorDescription)
        Catch ex As Exception
            Throw
        Finally
            ComUtils.Release(oFormattedSearches)
        End Try

    End Sub

#End Region

#Region "Query"

    ''' <summary>
    ''' Creates a user query in the given category and returns its internal key. Error -5002 is
    ''' handled as an existing query: it throws QueryAlreadyExistsException or, with the switch off,
    ''' returns -1. Any other failure throws an ApplicationException.
    ''' </summary>
    Public Shared Function AddUserQuery(queryCategory As Integer, queryDescription As String, queryText As String) As Integer

        Dim returnValue As Integer
        Dim Result As Integer

        Dim oUserQueries As SAPbobsCOM.UserQueries
        oUserQueries = AddOn.Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserQueries)
        With oUserQueries
            .QueryCategory = queryCategory
            .QueryDescription = queryDescription
            .Query = queryText
        End With

        Result = oUserQueries.Add()
        ComUtils.Release(oUserQueries)

        If Result Then
            If AddOn.Company.GetLastErrorCode = -5002 Then
                If ThrowQueryAlreadyExistsException Then
                    Throw New QueryAlreadyExistsException
                Else
                    PrintErrorInDebugWindow(String.Format("AddUserQuery '{0}'", queryDescription))
                    returnValue = -1
                End If
            Else
                Throw New ApplicationException(AddOn.Company.GetLastErrorCode & " " & AddOn.Company.GetLastErrorDescription)
            End If
        Else
            ' The new object key can hold several tab-separated parts, and only the first is
            ' converted to Integer. For example, "15", a tab, then "3" returns 15.
            returnValue = AddOn.Company.GetNewObjectKey.Split(vbTab)(0)
        End If

        Return returnValue
    End Function

    ''' <summary>
    ''' Looks up a query category ID by exact name in OQCN and returns -3 when none matches, the
    ''' value RemoveUserQuery tests for. Single quotes in the name are doubled for the SQL literal.
    ''' </summary>
    Public Shared Function GetQueryCategoryCode(ByVal catName As String) As Integer
        Dim returnValue As Integer

        Dim rs As SAPbobsCOM.Recordset

        rs = AddOn.Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset)

        Dim strSql As String
        strSql = "SELECT ""CategoryId"" FROM ""OQCN"" WHERE ""CatName"" = '" & Replace(catName, "'", "''") & "'"
        Try
            rs.DoQuery(strSql)

            If rs.EoF Then
                returnValue = -3
            Else
                returnValue = rs.Fields.Item("CategoryId").Value
            End If
        Catch ex As Exception
            Throw
        Finally
            ComUtils.Release(rs)
        End Try

        Return returnValue
    End Function

    ''' <summary>
    ''' Looks up a query's internal key by category and name in OUQR and returns -1 when none
    ''' matches. The category number is concatenated unquoted, while the name is quoted with its
    ''' single quotes doubled.
    ''' </summary>
    Public Shared Function GetQueryID(ByVal queryCategory As Integer, ByVal queryName As String) As Integer
        Dim returnValue As Integer

        Dim rs As SAPbobsCOM.Recordset

        rs = AddOn.Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset)

        Dim strSql As String
        strSql = "SELECT ""IntrnalKey"" FROM ""OUQR"" WHERE ""QCategory"" = " & queryCategory & " AND " & """QName"" = '" & Replace(queryName, "'", "''") & "'"
        Try
            rs.DoQuery(strSql)

            If rs.EoF Then
                returnValue = -1
            Else
                returnValue = rs.Fields.Item("IntrnalKey").Value
            End If
        Catch ex As Exception
            Throw
        Finally
            ComUtils.Release(rs)
        End Try

        Return returnValue

    End Function

    ''' <summary>
    ''' Removes a user query by category name and query name. Both names are resolved to numbers
    ''' first, each with its own not-found sentinel (-3 and -1). UserQueries is then loaded by query
    ''' ID and category before Remove.
    ''' </summary>
    Public Shared Sub RemoveUserQuery(ByVal catName As String, ByVal queryName As String)
        Dim categoryCode As Integer = DbUtil.GetQueryCategoryCode(catName)

        If categoryCode = -3 Then
            Throw New ApplicationException(String.Format("{0}: categoria query non trovata.", catName))
        End If

        Dim queryId As Integer = DbUtil.GetQueryID(categoryCode, queryName)

        If queryId = -1 Then
            Throw New ApplicationException(String.Format("{0}: query non trovata.", queryName))
        End If

        Dim oUserQueries As SAPbobsCOM.UserQueries
        oUserQueries = AddOn.Company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.oUserQueries)
        Try
            oUserQueries.GetByKey(queryId, categoryCode)
            If oUserQueries.Remove() <> 0 Then _
                    Throw New ApplicationException(AddOn.Company.GetLastErrorCode & " " & AddOn.Company.GetLastErrorDescription)
        Catch ex As Exception
            Throw
        Finally
            ComUtils.Release(oUserQueries)
        End Try
    End Sub

    Private Shared Sub PrintErrorInDebugWindow(operazione As String)

    End Sub

#End Region

End Class
