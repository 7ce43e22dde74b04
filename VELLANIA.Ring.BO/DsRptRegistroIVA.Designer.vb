'''<summary>
'''Strongly typed data set of the VAT register print: one row per document, VAT code and side.
'''</summary>
<Global.System.Serializable(), Global.System.ComponentModel.DesignerCategoryAttribute("code")>
Public Class DsRptRegistroIVA
    Inherits Global.System.Data.DataSet

    Private tableRegistroIvaDataTable As RegistroIvaDataTableDataTable

    Public Sub New()
        MyBase.New
        Me.DataSetName = "DsRptRegistroIVA"
        Me.tableRegistroIvaDataTable = New RegistroIvaDataTableDataTable()
        MyBase.Tables.Add(Me.tableRegistroIvaDataTable)
    End Sub

    Public ReadOnly Property RegistroIvaDataTable() As RegistroIvaDataTableDataTable
        Get
            Return Me.tableRegistroIvaDataTable
        End Get
    End Property

    Public Overrides Function Clone() As Global.System.Data.DataSet
        Dim cln As DsRptRegistroIVA = CType(MyBase.Clone, DsRptRegistroIVA)
        cln.tableRegistroIvaDataTable = CType(cln.Tables("RegistroIvaDataTable"), RegistroIvaDataTableDataTable)
        Return cln
    End Function

    '''<summary>
    '''Represents the strongly named DataTable class.
    '''</summary>
    <Global.System.Serializable()>
    Public Class RegistroIvaDataTableDataTable
        Inherits Global.System.Data.TypedTableBase(Of RegistroIvaDataTableRow)

        Private columnTipoRec As Global.System.Data.DataColumn
        Private columnAbsEntry As Global.System.Data.DataColumn
        Private columnCode As Global.System.Data.DataColumn
        Private columnVatName As Global.System.Data.DataColumn
        Private columnSrcObjAbs As Global.System.Data.DataColumn
        Private columnSrcObjType As Global.System.Data.DataColumn
        Private columnSrcObjTypeStr As Global.System.Data.DataColumn
        Private columnDocNum As Global.System.Data.DataColumn
        Private columnVatPercent As Global.System.Data.DataColumn
        Private columnDocDate As Global.System.Data.DataColumn
        Private columnTaxDate As Global.System.Data.DataColumn
        Private columnCanceled As Global.System.Data.DataColumn
        Private columnCardName As Global.System.Data.DataColumn
        Private columnLicTradNum As Global.System.Data.DataColumn
        Private columnAddID As Global.System.Data.DataColumn
        Private columnNumAtCard As Global.System.Data.DataColumn
        Private columnBaseSum As Global.System.Data.DataColumn
        Private columnVatSum As Global.System.Data.DataColumn
        Private columnDeductSumMenoEqSum As Global.System.Data.DataColumn
        Private columnBaseSumFc As Global.System.Data.DataColumn
        Private columnVatSumFc As Global.System.Data.DataColumn
        Private columnDocCur As Global.System.Data.DataColumn
        Private columnCrditDebit As Global.System.Data.DataColumn
        Private columnSeries As Global.System.Data.DataColumn
        Private columnSeriesName As Global.System.Data.DataColumn

        Public Sub New()
            Me.TableName = "RegistroIvaDataTable"
            Me.InitClass()
        End Sub

        Public ReadOnly Property TipoRecColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnTipoRec
            End Get
        End Property

        Public ReadOnly Property AbsEntryColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnAbsEntry
            End Get
        End Property

        Public ReadOnly Property CodeColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnCode
            End Get
        End Property

        Public ReadOnly Property VatNameColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnVatName
            End Get
        End Property

        Public ReadOnly Property SrcObjAbsColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnSrcObjAbs
            End Get
        End Property

        Public ReadOnly Property SrcObjTypeColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnSrcObjType
            End Get
        End Property

        Public ReadOnly Property SrcObjTypeStrColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnSrcObjTypeStr
            End Get
        End Property

        Public ReadOnly Property DocNumColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnDocNum
            End Get
        End Property

        Public ReadOnly Property VatPercentColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnVatPercent
            End Get
        End Property

        Public ReadOnly Property DocDateColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnDocDate
            End Get
        End Property

        Public ReadOnly Property TaxDateColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnTaxDate
            End Get
        End Property

        Public ReadOnly Property CanceledColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnCanceled
            End Get
        End Property

        Public ReadOnly Property CardNameColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnCardName
            End Get
        End Property

        Public ReadOnly Property LicTradNumColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnLicTradNum
            End Get
        End Property

        Public ReadOnly Property AddIDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnAddID
            End Get
        End Property

        Public ReadOnly Property NumAtCardColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnNumAtCard
            End Get
        End Property

        Public ReadOnly Property BaseSumColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnBaseSum
            End Get
        End Property

        Public ReadOnly Property VatSumColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnVatSum
            End Get
        End Property

        Public ReadOnly Property DeductSumMenoEqSumColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnDeductSumMenoEqSum
            End Get
        End Property

        Public ReadOnly Property BaseSumFcColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnBaseSumFc
            End Get
        End Property

        Public ReadOnly Property VatSumFcColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnVatSumFc
            End Get
        End Property

        Public ReadOnly Property DocCurColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnDocCur
            End Get
        End Property

        Public ReadOnly Property CrditDebitColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnCrditDebit
            End Get
        End Property

        Public ReadOnly Property SeriesColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnSeries
            End Get
        End Property

        Public ReadOnly Property SeriesNameColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnSeriesName
            End Get
        End Property

        Public ReadOnly Property Count() As Integer
            Get
                Return Me.Rows.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As RegistroIvaDataTableRow
            Get
                Return CType(Me.Rows(index), RegistroIvaDataTableRow)
            End Get
        End Property

        Public Overloads Sub AddRegistroIvaDataTableRow(ByVal row As RegistroIvaDataTableRow)
            Me.Rows.Add(row)
        End Sub

        Public Function NewRegistroIvaDataTableRow() As RegistroIvaDataTableRow
            Return CType(Me.NewRow, RegistroIvaDataTableRow)
        End Function

        Public Overrides Function Clone() As Global.System.Data.DataTable
            Dim cln As RegistroIvaDataTableDataTable = CType(MyBase.Clone, RegistroIvaDataTableDataTable)
            cln.InitVars()
            Return cln
        End Function

        Protected Overrides Function CreateInstance() As Global.System.Data.DataTable
            Return New RegistroIvaDataTableDataTable()
        End Function

        Friend Sub InitVars()
            Me.columnTipoRec = MyBase.Columns("TipoRec")
            Me.columnAbsEntry = MyBase.Columns("AbsEntry")
            Me.columnCode = MyBase.Columns("Code")
            Me.columnVatName = MyBase.Columns("VatName")
            Me.columnSrcObjAbs = MyBase.Columns("SrcObjAbs")
            Me.columnSrcObjType = MyBase.Columns("SrcObjType")
            Me.columnSrcObjTypeStr = MyBase.Columns("SrcObjTypeStr")
            Me.columnDocNum = MyBase.Columns("DocNum")
            Me.columnVatPercent = MyBase.Columns("VatPercent")
            Me.columnDocDate = MyBase.Columns("DocDate")
            Me.columnTaxDate = MyBase.Columns("TaxDate")
            Me.columnCanceled = MyBase.Columns("Canceled")
            Me.columnCardName = MyBase.Columns("CardName")
            Me.columnLicTradNum = MyBase.Columns("LicTradNum")
            Me.columnAddID = MyBase.Columns("AddID")
            Me.columnNumAtCard = MyBase.Columns("NumAtCard")
            Me.columnBaseSum = MyBase.Columns("BaseSum")
            Me.columnVatSum = MyBase.Columns("VatSum")
            Me.columnDeductSumMenoEqSum = MyBase.Columns("DeductSumMenoEqSum")
            Me.columnBaseSumFc = MyBase.Columns("BaseSumFc")
            Me.columnVatSumFc = MyBase.Columns("VatSumFc")
            Me.columnDocCur = MyBase.Columns("DocCur")
            Me.columnCrditDebit = MyBase.Columns("CrditDebit")
            Me.columnSeries = MyBase.Columns("Series")
            Me.columnSeriesName = MyBase.Columns("SeriesName")
        End Sub

        Private Sub InitClass()
            Me.columnTipoRec = New Global.System.Data.DataColumn("TipoRec", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnTipoRec)
            Me.columnAbsEntry = New Global.System.Data.DataColumn("AbsEntry", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnAbsEntry)
            Me.columnCode = New Global.System.Data.DataColumn("Code", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnCode)
            Me.columnVatName = New Global.System.Data.DataColumn("VatName", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnVatName)
            Me.columnSrcObjAbs = New Global.System.Data.DataColumn("SrcObjAbs", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnSrcObjAbs)
            Me.columnSrcObjType = New Global.System.Data.DataColumn("SrcObjType", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnSrcObjType)
            Me.columnSrcObjTypeStr = New Global.System.Data.DataColumn("SrcObjTypeStr", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnSrcObjTypeStr)
            Me.columnDocNum = New Global.System.Data.DataColumn("DocNum", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnDocNum)
            Me.columnVatPercent = New Global.System.Data.DataColumn("VatPercent", GetType(Decimal), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnVatPercent)
            Me.columnDocDate = New Global.System.Data.DataColumn("DocDate", GetType(Global.System.DateTime), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnDocDate)
            Me.columnTaxDate = New Global.System.Data.DataColumn("TaxDate", GetType(Global.System.DateTime), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnTaxDate)
            Me.columnCanceled = New Global.System.Data.DataColumn("Canceled", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnCanceled)
            Me.columnCardName = New Global.System.Data.DataColumn("CardName", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnCardName)
            Me.columnLicTradNum = New Global.System.Data.DataColumn("LicTradNum", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnLicTradNum)
            Me.columnAddID = New Global.System.Data.DataColumn("AddID", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnAddID)
            Me.columnNumAtCard = New Global.System.Data.DataColumn("NumAtCard", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnNumAtCard)
            Me.columnBaseSum = New Global.System.Data.DataColumn("BaseSum", GetType(Decimal), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnBaseSum)
            Me.columnVatSum = New Global.System.Data.DataColumn("VatSum", GetType(Decimal), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnVatSum)
            Me.columnDeductSumMenoEqSum = New Global.System.Data.DataColumn("DeductSumMenoEqSum", GetType(Decimal), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnDeductSumMenoEqSum)
            Me.columnBaseSumFc = New Global.System.Data.DataColumn("BaseSumFc", GetType(Decimal), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnBaseSumFc)
            Me.columnVatSumFc = New Global.System.Data.DataColumn("VatSumFc", GetType(Decimal), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnVatSumFc)
            Me.columnDocCur = New Global.System.Data.DataColumn("DocCur", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnDocCur)
            Me.columnCrditDebit = New Global.System.Data.DataColumn("CrditDebit", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnCrditDebit)
            Me.columnSeries = New Global.System.Data.DataColumn("Series", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnSeries)
            Me.columnSeriesName = New Global.System.Data.DataColumn("SeriesName", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnSeriesName)
        End Sub

        Protected Overrides Function NewRowFromBuilder(ByVal builder As Global.System.Data.DataRowBuilder) As Global.System.Data.DataRow
            Return New RegistroIvaDataTableRow(builder)
        End Function

        Protected Overrides Function GetRowType() As Global.System.Type
            Return GetType(RegistroIvaDataTableRow)
        End Function
    End Class

    '''<summary>
    '''Represents strongly named DataRow class.
    '''</summary>
    Partial Public Class RegistroIvaDataTableRow
        Inherits Global.System.Data.DataRow

        Private tableRegistroIvaDataTable As RegistroIvaDataTableDataTable

        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
            Me.tableRegistroIvaDataTable = CType(Me.Table, RegistroIvaDataTableDataTable)
        End Sub

        Public Property TipoRec() As String
            Get
                Try
                    Return CType(Me(Me.tableRegistroIvaDataTable.TipoRecColumn), String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("Il valore della colonna 'TipoRec' nella tabella 'RegistroIvaDataTable' è DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableRegistroIvaDataTable.TipoRecColumn) = value
            End Set
        End Property

        Public Property AbsEntry() As Integer
            Get
                Try
                    Return CType(Me(Me.tableRegistroIvaDataTable.AbsEntryColumn), Integer)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("Il valore della colonna 'AbsEntry' nella tabella 'RegistroIvaDataTable' è DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableRegistroIvaDataTable.AbsEntryColumn) = value
            End Set
        End Property

        Public Property Code() As String
            Get
                Try
                    Return CType(Me(Me.tableRegistroIvaDataTable.CodeColumn), String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("Il valore della colonna 'Code' nella tabella 'RegistroIvaDataTable' è DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableRegistroIvaDataTable.CodeColumn) = value
            End Set
        End Property

        Public Property VatName() As String
            Get
                Try
                    Return CType(Me(Me.tableRegistroIvaDataTable.VatNameColumn), String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("Il valore della colonna 'VatName' nella tabella 'RegistroIvaDataTable' è DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableRegistroIvaDataTable.VatNameColumn) = value
            End Set
        End Property

        Public Property SrcObjAbs() As Integer
            Get
                Try
                    Return CType(Me(Me.tableRegistroIvaDataTable.SrcObjAbsColumn), Integer)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("Il valore della colonna 'SrcObjAbs' nella tabella 'RegistroIvaDataTable' è DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableRegistroIvaDataTable.SrcObjAbsColumn) = value
            End Set
        End Property

        Public Property SrcObjType() As String
            Get
                Try
                    Return CType(Me(Me.tableRegistroIvaDataTable.SrcObjTypeColumn), String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("Il valore della colonna 'SrcObjType' nella tabella 'RegistroIvaDataTable' è DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableRegistroIvaDataTable.SrcObjTypeColumn) = value
            End Set
        End Property

        Public Property SrcObjTypeStr() As String
            Get
                Try
                    Return CType(Me(Me.tableRegistroIvaDataTable.SrcObjTypeStrColumn), String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("Il valore della colonna 'SrcObjTypeStr' nella tabella 'RegistroIvaDataTable' è DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableRegistroIvaDataTable.SrcObjTypeStrColumn) = value
            End Set
        End Property

        Public Property DocNum() As Integer
            Get
                Try
                    Return CType(Me(Me.tableRegistroIvaDataTable.DocNumColumn), Integer)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("Il valore della colonna 'DocNum' nella tabella 'RegistroIvaDataTable' è DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableRegistroIvaDataTable.DocNumColumn) = value
            End Set
        End Property

        Public Property VatPercent() As Decimal
            Get
                Try
                    Return CType(Me(Me.tableRegistroIvaDataTable.VatPercentColumn), Decimal)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("Il valore della colonna 'VatPercent' nella tabella 'RegistroIvaDataTable' è DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableRegistroIvaDataTable.VatPercentColumn) = value
            End Set
        End Property

        Public Property DocDate() As Date
            Get
                Try
                    Return CType(Me(Me.tableRegistroIvaDataTable.DocDateColumn), Date)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("Il valore della colonna 'DocDate' nella tabella 'RegistroIvaDataTable' è DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableRegistroIvaDataTable.DocDateColumn) = value
            End Set
        End Property

        Public Property TaxDate() As Date
            Get
                Try
                    Return CType(Me(Me.tableRegistroIvaDataTable.TaxDateColumn), Date)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("Il valore della colonna 'TaxDate' nella tabella 'RegistroIvaDataTable' è DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableRegistroIvaDataTable.TaxDateColumn) = value
            End Set
        End Property

        Public Property Canceled() As String
            Get
                Try
                    Return CType(Me(Me.tableRegistroIvaDataTable.CanceledColumn), String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("Il valore della colonna 'Canceled' nella tabella 'RegistroIvaDataTable' è DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableRegistroIvaDataTable.CanceledColumn) = value
            End Set
        End Property

        Public Property CardName() As String
            Get
                Try
                    Return CType(Me(Me.tableRegistroIvaDataTable.CardNameColumn), String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("Il valore della colonna 'CardName' nella tabella 'RegistroIvaDataTable' è DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableRegistroIvaDataTable.CardNameColumn) = value
            End Set
        End Property

        Public Property LicTradNum() As String
            Get
                Try
                    Return CType(Me(Me.tableRegistroIvaDataTable.LicTradNumColumn), String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("Il valore della colonna 'LicTradNum' nella tabella 'RegistroIvaDataTable' è DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableRegistroIvaDataTable.LicTradNumColumn) = value
            End Set
        End Property

        Public Property AddID() As String
            Get
                Try
                    Return CType(Me(Me.tableRegistroIvaDataTable.AddIDColumn), String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("Il valore della colonna 'AddID' nella tabella 'RegistroIvaDataTable' è DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableRegistroIvaDataTable.AddIDColumn) = value
            End Set
        End Property

        Public Property NumAtCard() As String
            Get
                Try
                    Return CType(Me(Me.tableRegistroIvaDataTable.NumAtCardColumn), String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("Il valore della colonna 'NumAtCard' nella tabella 'RegistroIvaDataTable' è DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableRegistroIvaDataTable.NumAtCardColumn) = value
            End Set
        End Property

        Public Property BaseSum() As Decimal
            Get
                Try
                    Return CType(Me(Me.tableRegistroIvaDataTable.BaseSumColumn), Decimal)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("Il valore della colonna 'BaseSum' nella tabella 'RegistroIvaDataTable' è DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableRegistroIvaDataTable.BaseSumColumn) = value
            End Set
        End Property

        Public Property VatSum() As Decimal
            Get
                Try
                    Return CType(Me(Me.tableRegistroIvaDataTable.VatSumColumn), Decimal)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("Il valore della colonna 'VatSum' nella tabella 'RegistroIvaDataTable' è DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableRegistroIvaDataTable.VatSumColumn) = value
            End Set
        End Property

        Public Property DeductSumMenoEqSum() As Decimal
            Get
                Try
                    Return CType(Me(Me.tableRegistroIvaDataTable.DeductSumMenoEqSumColumn), Decimal)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("Il valore della colonna 'DeductSumMenoEqSum' nella tabella 'RegistroIvaDataTable' è DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableRegistroIvaDataTable.DeductSumMenoEqSumColumn) = value
            End Set
        End Property

        Public Property BaseSumFc() As Decimal
            Get
                Try
                    Return CType(Me(Me.tableRegistroIvaDataTable.BaseSumFcColumn), Decimal)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("Il valore della colonna 'BaseSumFc' nella tabella 'RegistroIvaDataTable' è DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableRegistroIvaDataTable.BaseSumFcColumn) = value
            End Set
        End Property

        Public Property VatSumFc() As Decimal
            Get
                Try
                    Return CType(Me(Me.tableRegistroIvaDataTable.VatSumFcColumn), Decimal)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("Il valore della colonna 'VatSumFc' nella tabella 'RegistroIvaDataTable' è DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableRegistroIvaDataTable.VatSumFcColumn) = value
            End Set
        End Property

        Public Property DocCur() As String
            Get
                Try
                    Return CType(Me(Me.tableRegistroIvaDataTable.DocCurColumn), String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("Il valore della colonna 'DocCur' nella tabella 'RegistroIvaDataTable' è DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableRegistroIvaDataTable.DocCurColumn) = value
            End Set
        End Property

        Public Property CrditDebit() As String
            Get
                Try
                    Return CType(Me(Me.tableRegistroIvaDataTable.CrditDebitColumn), String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("Il valore della colonna 'CrditDebit' nella tabella 'RegistroIvaDataTable' è DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableRegistroIvaDataTable.CrditDebitColumn) = value
            End Set
        End Property

        Public Property Series() As Integer
            Get
                Try
                    Return CType(Me(Me.tableRegistroIvaDataTable.SeriesColumn), Integer)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("Il valore della colonna 'Series' nella tabella 'RegistroIvaDataTable' è DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableRegistroIvaDataTable.SeriesColumn) = value
            End Set
        End Property

        Public Property SeriesName() As String
            Get
                Try
                    Return CType(Me(Me.tableRegistroIvaDataTable.SeriesNameColumn), String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("Il valore della colonna 'SeriesName' nella tabella 'RegistroIvaDataTable' è DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableRegistroIvaDataTable.SeriesNameColumn) = value
            End Set
        End Property

        Public Function IsTipoRecNull() As Boolean
            Return Me.IsNull(Me.tableRegistroIvaDataTable.TipoRecColumn)
        End Function

        Public Sub SetTipoRecNull()
            Me(Me.tableRegistroIvaDataTable.TipoRecColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsAbsEntryNull() As Boolean
            Return Me.IsNull(Me.tableRegistroIvaDataTable.AbsEntryColumn)
        End Function

        Public Sub SetAbsEntryNull()
            Me(Me.tableRegistroIvaDataTable.AbsEntryColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsCodeNull() As Boolean
            Return Me.IsNull(Me.tableRegistroIvaDataTable.CodeColumn)
        End Function

        Public Sub SetCodeNull()
            Me(Me.tableRegistroIvaDataTable.CodeColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsVatNameNull() As Boolean
            Return Me.IsNull(Me.tableRegistroIvaDataTable.VatNameColumn)
        End Function

        Public Sub SetVatNameNull()
            Me(Me.tableRegistroIvaDataTable.VatNameColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsSrcObjAbsNull() As Boolean
            Return Me.IsNull(Me.tableRegistroIvaDataTable.SrcObjAbsColumn)
        End Function

        Public Sub SetSrcObjAbsNull()
            Me(Me.tableRegistroIvaDataTable.SrcObjAbsColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsSrcObjTypeNull() As Boolean
            Return Me.IsNull(Me.tableRegistroIvaDataTable.SrcObjTypeColumn)
        End Function

        Public Sub SetSrcObjTypeNull()
            Me(Me.tableRegistroIvaDataTable.SrcObjTypeColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsSrcObjTypeStrNull() As Boolean
            Return Me.IsNull(Me.tableRegistroIvaDataTable.SrcObjTypeStrColumn)
        End Function

        Public Sub SetSrcObjTypeStrNull()
            Me(Me.tableRegistroIvaDataTable.SrcObjTypeStrColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsDocNumNull() As Boolean
            Return Me.IsNull(Me.tableRegistroIvaDataTable.DocNumColumn)
        End Function

        Public Sub SetDocNumNull()
            Me(Me.tableRegistroIvaDataTable.DocNumColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsVatPercentNull() As Boolean
            Return Me.IsNull(Me.tableRegistroIvaDataTable.VatPercentColumn)
        End Function

        Public Sub SetVatPercentNull()
            Me(Me.tableRegistroIvaDataTable.VatPercentColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsDocDateNull() As Boolean
            Return Me.IsNull(Me.tableRegistroIvaDataTable.DocDateColumn)
        End Function

        Public Sub SetDocDateNull()
            Me(Me.tableRegistroIvaDataTable.DocDateColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsTaxDateNull() As Boolean
            Return Me.IsNull(Me.tableRegistroIvaDataTable.TaxDateColumn)
        End Function

        Public Sub SetTaxDateNull()
            Me(Me.tableRegistroIvaDataTable.TaxDateColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsCanceledNull() As Boolean
            Return Me.IsNull(Me.tableRegistroIvaDataTable.CanceledColumn)
        End Function

        Public Sub SetCanceledNull()
            Me(Me.tableRegistroIvaDataTable.CanceledColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsCardNameNull() As Boolean
            Return Me.IsNull(Me.tableRegistroIvaDataTable.CardNameColumn)
        End Function

        Public Sub SetCardNameNull()
            Me(Me.tableRegistroIvaDataTable.CardNameColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsLicTradNumNull() As Boolean
            Return Me.IsNull(Me.tableRegistroIvaDataTable.LicTradNumColumn)
        End Function

        Public Sub SetLicTradNumNull()
            Me(Me.tableRegistroIvaDataTable.LicTradNumColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsAddIDNull() As Boolean
            Return Me.IsNull(Me.tableRegistroIvaDataTable.AddIDColumn)
        End Function

        Public Sub SetAddIDNull()
            Me(Me.tableRegistroIvaDataTable.AddIDColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsNumAtCardNull() As Boolean
            Return Me.IsNull(Me.tableRegistroIvaDataTable.NumAtCardColumn)
        End Function

        Public Sub SetNumAtCardNull()
            Me(Me.tableRegistroIvaDataTable.NumAtCardColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsBaseSumNull() As Boolean
            Return Me.IsNull(Me.tableRegistroIvaDataTable.BaseSumColumn)
        End Function

        Public Sub SetBaseSumNull()
            Me(Me.tableRegistroIvaDataTable.BaseSumColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsVatSumNull() As Boolean
            Return Me.IsNull(Me.tableRegistroIvaDataTable.VatSumColumn)
        End Function

        Public Sub SetVatSumNull()
            Me(Me.tableRegistroIvaDataTable.VatSumColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsDeductSumMenoEqSumNull() As Boolean
            Return Me.IsNull(Me.tableRegistroIvaDataTable.DeductSumMenoEqSumColumn)
        End Function

        Public Sub SetDeductSumMenoEqSumNull()
            Me(Me.tableRegistroIvaDataTable.DeductSumMenoEqSumColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsBaseSumFcNull() As Boolean
            Return Me.IsNull(Me.tableRegistroIvaDataTable.BaseSumFcColumn)
        End Function

        Public Sub SetBaseSumFcNull()
            Me(Me.tableRegistroIvaDataTable.BaseSumFcColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsVatSumFcNull() As Boolean
            Return Me.IsNull(Me.tableRegistroIvaDataTable.VatSumFcColumn)
        End Function

        Public Sub SetVatSumFcNull()
            Me(Me.tableRegistroIvaDataTable.VatSumFcColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsDocCurNull() As Boolean
            Return Me.IsNull(Me.tableRegistroIvaDataTable.DocCurColumn)
        End Function

        Public Sub SetDocCurNull()
            Me(Me.tableRegistroIvaDataTable.DocCurColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsCrditDebitNull() As Boolean
            Return Me.IsNull(Me.tableRegistroIvaDataTable.CrditDebitColumn)
        End Function

        Public Sub SetCrditDebitNull()
            Me(Me.tableRegistroIvaDataTable.CrditDebitColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsSeriesNull() As Boolean
            Return Me.IsNull(Me.tableRegistroIvaDataTable.SeriesColumn)
        End Function

        Public Sub SetSeriesNull()
            Me(Me.tableRegistroIvaDataTable.SeriesColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsSeriesNameNull() As Boolean
            Return Me.IsNull(Me.tableRegistroIvaDataTable.SeriesNameColumn)
        End Function

        Public Sub SetSeriesNameNull()
            Me(Me.tableRegistroIvaDataTable.SeriesNameColumn) = Global.System.Convert.DBNull
        End Sub
    End Class
End Class
