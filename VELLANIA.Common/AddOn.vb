Imports System.Runtime.InteropServices
Imports SAPbobsCOM
Imports SAPbouiCOM
Imports System.Globalization
Imports VELLANIA.Common.Eccezioni
Imports VELLANIA.Common.DAL

''' <summary>
''' Class containing the most common methods for AddOns, including functions to manipulate the UI and handle menus
''' </summary>
''' <remarks></remarks>
Partial Public Class AddOn

    ''' <summary>
    ''' Data nulla convenzionale (30/12/1899). In DB, i campi data non valorizzati vengono creati a questo valore.
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property NULL_DATE As Date = #12/30/1899#

#Region "Proprietà private"

    ''' <summary>
    ''' Company object for the currently active Company schema
    ''' </summary>
    ''' <remarks></remarks>
    Friend Shared Company As SAPbobsCOM.Company

#End Region

#Region "Connessione"

    Private Shared _connected As Boolean = False

    Public Shared ReadOnly Property Connected As Boolean
        Get
            Return _connected
        End Get
    End Property

    ''' <summary>
    ''' Inizializza l'oggetto di connessione alla company.
    ''' Utilizzato dagli AddOn Standard per inserire l'oggetto Company gestito dall'AddOn stesso.
    ''' </summary>
    ''' <param name="sboCompany">Oggetto sboCompany gestito dall'AddOn</param>
    ''' <remarks></remarks>
    Public Shared Sub InitializeCompany(ByVal sboCompany As SAPbobsCOM.Company)
        ' This replaces the shared Company without disconnecting the previous one. It does not
        ' touch _connected or DataContextBase.
        Company = sboCompany
    End Sub

#End Region


    ''' <summary>
    ''' Get the current active Company
    ''' </summary>
    ''' <returns>The Company object currently logged inside</returns>
    ''' <remarks>Primarily used by UI Activation code</remarks>
    Public Shared Function GetCompany() As SAPbobsCOM.Company
        Return Company
    End Function

#Region "User"
    ''' <summary>
    ''' Check if User is SuperUser
    ''' </summary>
    ''' <param name="userId">User Id</param>
    ''' <returns>True if User is SuperUser, otherwise False</returns>
    ''' <remarks></remarks>
    Public Shared Function LoggedAsSuperUser(ByVal userId As Integer) As Boolean
        Dim sboUsr As SAPbobsCOM.Users
        Dim IsSuperUser As Boolean
        sboUsr = Company.GetBusinessObject(BoObjectTypes.oUsers)

        ' An unknown user ID is reported as not a superuser.
        If sboUsr.GetByKey(userId) Then
            IsSuperUser = (sboUsr.Superuser = BoYesNoEnum.tYES)
        Else
            IsSuperUser = False
        End If

        Return IsSuperUser
    End Function

#End Region

#Region "DATE"

    ''' <summary>
    ''' Convert DateTime to string
    ''' </summary>
    ''' <param name="d">Date</param>
    ''' <returns>Date converted to String</returns>
    ''' <remarks></remarks>
    Public Shared Function DateToString(d As DateTime) As String
        Dim sboBob As SAPbobsCOM.SBObob
        sboBob = Company.GetBusinessObject(BoObjectTypes.BoBridge)
        Try
            ' The date is formatted by the company's DI API bridge, not by the machine culture.
            ' The result is the first field of the returned recordset.
            Return sboBob.Format_DateToString(d).Fields.Item(0).Value
        Finally
            sboBob = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Converte una stringa in data. 
    ''' 'OK: il formato della data è indipendento da quello macchina, memorizzati sul db ....
    ''' </summary>
    ''' <param name="s">Stringa da convetire in data</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function StringToDate(ByVal s As String) As DateTime
        'Tentativo 1: se SAP conosce la data
        Dim d As Date? = StringToNullableDate(s)
        ' Throws only for blank input or a string that converts to NULL_DATE. An unparseable
        ' string comes back from StringToB1NullDate as DateTime.MinValue, which is not NULL_DATE,
        ' so it is returned as is.
        If d.HasValue Then
            Return d
        Else
            Throw New ApplicationException(String.Format("'{0}' non è una data valida.", s))
        End If
    End Function

    ''' <summary>
    ''' Converte una stringa in data. 
    ''' 'OK: il formato della data è indipendento da quello macchina, memorizzati sul db ....
    ''' Se la data è in formato di null_date (30/12/1899) si ritorna nothing.
    ''' </summary>
    ''' <param name="s">Stringa da convetire in data</param>
    ''' <returns></returns>
    Public Shared Function StringToNullableDate(ByVal s As String) As Date?
        If String.IsNullOrWhiteSpace(s) Then
            Return Nothing
        Else
            Dim d As Date = StringToB1NullDate(s)
            ' NULL_DATE is the value stored for an empty date, so it maps to Nothing, like a blank
            ' string.
            If d = AddOn.NULL_DATE Then
                Return Nothing
            Else
                Return d
            End If
        End If
    End Function

    ''' <summary>
    ''' Converte una stringa in data. 
    ''' 'OK: il formato della data è indipendento da quello macchina, memorizzati sul db ....
    ''' Se il formato è incorretto ritorna DateTime.MinValue
    ''' </summary>
    ''' <param name="strValue">Stringa da convetire in data</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function StringToB1NullDate(ByVal strValue As String) As DateTime
        Dim sboBob As SAPbobsCOM.SBObob

        sboBob = Company.GetBusinessObject(BoObjectTypes.BoBridge)
        Try
            ' Any failure in the conversion yields DateTime.MinValue, never an exception.
            Return sboBob.Format_StringToDate(strValue).Fields.Item(0).Value
        Catch
            Return DateTime.MinValue
        Finally
            sboBob = Nothing
        End Try

    End Function

#End Region

    ''' <summary>
    ''' Convert a Double to String applying formatting defined in AP
    ''' </summary>
    ''' <param name="value">Double to convert</param>
    ''' <param name="precision">Define the kind of precision</param>
    ''' <returns>String formatted according to AP</returns>
    ''' <remarks></remarks>
    Public Shared Function MoneyToString(ByVal value As Double, ByVal precision As BoMoneyPrecisionTypes) As String
        Dim sboBob As SAPbobsCOM.SBObob
        sboBob = Company.GetBusinessObject(BoObjectTypes.BoBridge)
        Try
            ' Formatting follows the company settings for the given precision. The text is read
            ' from the first field of the result.
            Return sboBob.Format_MoneyToString(value, precision).Fields.Item(0).Value
        Finally
            sboBob = Nothing
        End Try
    End Function

    Public Shared Function UdsStringToDecimal(ByVal udsString As String) As Decimal
        ' The format is fixed to "." as decimal separator with no grouping, independent of the
        ' machine culture. For example, "1234.5" parses to 1234.5.
        Dim p As NumberFormatInfo = CType(CultureInfo.InvariantCulture.NumberFormat.Clone(), NumberFormatInfo)
        p.NumberDecimalSeparator = "."
        p.NumberGroupSeparator = ""
        Return Decimal.Parse(udsString, p)
    End Function

    ''' <summary>
    ''' An integer written in a data source; an empty or unreadable value gives defaultValue.
    ''' </summary>
    Public Shared Function UdsStringToInteger(ByVal udsString As String, ByVal defaultValue As Integer) As Integer
        Dim value As Integer
        Return If(Integer.TryParse(udsString, NumberStyles.Integer, CultureInfo.InvariantCulture, value), value, defaultValue)
    End Function

    Public Shared Function DecimalToUdsString(ByVal value As Decimal) As String
        Dim p As NumberFormatInfo = CType(CultureInfo.InvariantCulture.NumberFormat.Clone(), NumberFormatInfo)
        p.NumberDecimalSeparator = "."
        p.NumberGroupSeparator = ""
        ' "N" with 6 decimals and no group separator gives 1234.5 as "1234.500000". Extra decimals
        ' are rounded: 0.1234567 gives "0.123457".
        p.NumberDecimalDigits = 6
        Return value.ToString("N", p)
    End Function




#Region "MsgBackupHistory"

    Public Shared Function GetLastBackupDate(ByVal databaseName As String) As Date?
        Return MsdbBackupSetDM.GetLastBackupDate(databaseName)
    End Function

#End Region

#Region "Campagna - Companies data"

    ''' <summary>
    ''' Connette lo oggetto Company, usato in qualsiasi processo dell'add-on.
    ''' </summary>
    ''' <param name="server">Server Name</param>
    ''' <param name="dbName">Database Name</param>
    ''' <param name="integratedSecurity">Indica se deve essere usata l'autenticazione di Windows</param>
    ''' <param name="dbType">Tipo Database</param>
    ''' <param name="userName">Database Username</param>
    ''' <param name="password">Database Password</param>
    ''' <param name="b1UserName">SAP BusinessOne Username</param>
    ''' <param name="b1Password">SAP BusinessOne Password</param>
    ''' <remarks></remarks>
    Public Shared Sub ConnectCompany(ByVal server As String,
                               ByVal dbName As String,
                               ByVal integratedSecurity As Boolean,
                               ByVal dbType As BoDataServerTypes,
                               ByVal userName As String, ByVal password As String,
                               ByVal b1UserName As String, ByVal b1Password As String)
        'Disconnessione dall'oggetto company se connesso
        DisposeCompany()

        'Inizializzazione connessione
        Company = New SAPbobsCOM.Company()

        'Dati connessione verso SAP Business One Server
        Company.Server = server
        Company.CompanyDB = dbName
        Company.DbServerType = dbType
        Company.UseTrusted = integratedSecurity
        ' With Windows authentication, the database user and password are not set at all.
        If Not integratedSecurity Then
            Company.DbUserName = userName
            Company.DbPassword = password
        End If
        Company.UserName = b1UserName
        Company.Password = b1Password

        'Connessione a SAP Business One tramite Oggetto company
        If Company.Connect <> 0 Then
            Throw New ApplicationException("Errore durante la connessione a SAP: " & Company.GetLastErrorDescription() & "(" & Company.GetLastErrorCode() & ")")
        End If

        DataContextBase.Initialize(Company)
    End Sub

    ''' <summary>
    ''' Ottieni l'elenco di tutti i database collegati ad una SAP Server 
    ''' </summary>
    ''' <param name="server">Server Name</param>
    ''' <param name="dbType">Tipo Server</param>
    ''' <returns>Lista di stringhe con i nomi dei Database</returns>
    ''' <remarks></remarks>
    Public Shared Function GetDbList(ByVal server As String, ByVal dbType As BoDataServerTypes) As IList(Of String)
        Dim dbList As List(Of String) = New List(Of String)()
        Dim oTemp As SAPbobsCOM.Company
        oTemp = New SAPbobsCOM.Company()
        oTemp.Server = server
        oTemp.DbServerType = dbType
        ' The temporary Company is never connected. Only the server and server type are set before
        ' the company list is read, and the first column of each row is taken.
        Dim oRs As SAPbobsCOM.Recordset = oTemp.GetCompanyList()
        While oRs.EoF = False
            dbList.Add(oRs.Fields.Item(0).Value.ToString())
            oRs.MoveNext()
        End While
        System.GC.Collect()
        Return dbList
    End Function

    ''' <summary>
    ''' The company databases on the connected company's server: database name (key) and company name (value).
    ''' </summary>
    Public Shared Function GetDbList() As IList(Of (key As String, value As String))
        Dim dbList As New List(Of (key As String, value As String))
        Dim oRs As SAPbobsCOM.Recordset = Company.GetCompanyList()
        While Not oRs.EoF
            dbList.Add((oRs.Fields.Item(0).Value.ToString(), oRs.Fields.Item(1).Value.ToString()))
            oRs.MoveNext()
        End While
        Return dbList
    End Function

    ''' <summary>
    ''' Restituisce gli errori dell'elemento 'Company', oltre lo errore generato dalle customizzazioni.
    ''' Viene utilizzato principalmente per visualizzare gli errori causati da aggiornamenti db
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetLastCompanyErrorCodeAndDescription() As String
        Dim errCode As Integer
        Dim errDesc As String = ""
        Company.GetLastError(errCode, errDesc)
        ' An error code of 0 gives an empty string, not a message.
        If errCode <> 0 Then
            Return String.Format("Company error code: {0}, Company error description: {1}", errCode, errDesc)
        Else
            Return ""
        End If
    End Function

#End Region

#Region "Utils"

    Public Shared Function DateIsNull(ByVal data As System.Nullable(Of Date)) As Boolean
        ' Both a missing value and NULL_DATE count as no date.
        Return Not data.HasValue OrElse data = AddOn.NULL_DATE
    End Function

    Public Shared Function DateIsNotNull(ByVal data As System.Nullable(Of Date)) As Boolean
        Return Not DateIsNull(data)
    End Function

#End Region

#Region "Company Service"

    Public Shared Function GetAdminInfo() As AdminInfo
        Return Company.GetCompanyService().GetAdminInfo()
    End Function
#End Region

#Region "Type Company and Application"

    Public Shared Sub DisposeCompany()
        ' Safe to call with no Company. The connection is closed only if it is open, and the
        ' shared reference is always cleared.
        If Company IsNot Nothing Then
            If Company.Connected Then Company.Disconnect()
            System.GC.Collect()
            Company = Nothing
        End If
    End Sub

#End Region


End Class
