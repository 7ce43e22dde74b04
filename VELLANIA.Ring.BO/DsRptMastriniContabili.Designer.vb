'''<summary>
'''Strongly typed data set of the ledger print: the journal lines with their accounts, partners and
'''reconciliations, and the opening balance of each account or partner.
'''</summary>
<Global.System.Serializable(), Global.System.ComponentModel.DesignerCategoryAttribute("code")>
Public Class DsRptMastriniContabili
    Inherits Global.System.Data.DataSet

    Private tableMastriniContabili As MastriniContabiliDataTable
    Private tableSaldiIniziali As SaldiInizialiDataTable

    Public Sub New()
        MyBase.New
        Me.DataSetName = "DsRptMastriniContabili"
        Me.tableMastriniContabili = New MastriniContabiliDataTable()
        MyBase.Tables.Add(Me.tableMastriniContabili)
        Me.tableSaldiIniziali = New SaldiInizialiDataTable()
        MyBase.Tables.Add(Me.tableSaldiIniziali)
    End Sub

    Public ReadOnly Property MastriniContabili() As MastriniContabiliDataTable
        Get
            Return Me.tableMastriniContabili
        End Get
    End Property

    Public ReadOnly Property SaldiIniziali() As SaldiInizialiDataTable
        Get
            Return Me.tableSaldiIniziali
        End Get
    End Property

    Public Overrides Function Clone() As Global.System.Data.DataSet
        Dim cln As DsRptMastriniContabili = CType(MyBase.Clone, DsRptMastriniContabili)
        cln.tableMastriniContabili = CType(cln.Tables("MastriniContabili"), MastriniContabiliDataTable)
        cln.tableSaldiIniziali = CType(cln.Tables("SaldiIniziali"), SaldiInizialiDataTable)
        Return cln
    End Function

    '''<summary>
    '''Represents the strongly named DataTable class.
    '''</summary>
    <Global.System.Serializable()>
    Public Class MastriniContabiliDataTable
        Inherits Global.System.Data.TypedTableBase(Of MastriniContabiliRow)

        Private columnTransId As Global.System.Data.DataColumn
        Private columnLine_ID As Global.System.Data.DataColumn
        Private columnDebit As Global.System.Data.DataColumn
        Private columnCredit As Global.System.Data.DataColumn
        Private columnDueDate As Global.System.Data.DataColumn
        Private columnShortName As Global.System.Data.DataColumn
        Private columnContraAct As Global.System.Data.DataColumn
        Private columnLineMemo As Global.System.Data.DataColumn
        Private columnTransType As Global.System.Data.DataColumn
        Private columnRefDate As Global.System.Data.DataColumn
        Private columnBaseRef As Global.System.Data.DataColumn
        Private columnTaxDate As Global.System.Data.DataColumn
        Private columnBalDueDeb As Global.System.Data.DataColumn
        Private columnOACT_AcctName As Global.System.Data.DataColumn
        Private columnOCRD_CardName As Global.System.Data.DataColumn
        Private columnOCRD1_CardName As Global.System.Data.DataColumn
        Private columnOACT1_AcctName As Global.System.Data.DataColumn
        Private columnSeriesName As Global.System.Data.DataColumn
        Private columnOITR_ReconNum As Global.System.Data.DataColumn
        Private columnReconDate As Global.System.Data.DataColumn
        Private columnITR1_ReconNum As Global.System.Data.DataColumn
        Private columnReconSum As Global.System.Data.DataColumn
        Private columnIsCredit As Global.System.Data.DataColumn
        Private columnBalDueCred As Global.System.Data.DataColumn
        Private columnCreatedBy As Global.System.Data.DataColumn
        Private columnOITR_Canceled As Global.System.Data.DataColumn

        Public Sub New()
            Me.TableName = "MastriniContabili"
            Me.InitClass()
        End Sub

        Public ReadOnly Property TransIdColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnTransId
            End Get
        End Property

        Public ReadOnly Property Line_IDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnLine_ID
            End Get
        End Property

        Public ReadOnly Property DebitColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnDebit
            End Get
        End Property

        Public ReadOnly Property CreditColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnCredit
            End Get
        End Property

        Public ReadOnly Property DueDateColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnDueDate
            End Get
        End Property

        Public ReadOnly Property ShortNameColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnShortName
            End Get
        End Property

        Public ReadOnly Property ContraActColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnContraAct
            End Get
        End Property

        Public ReadOnly Property LineMemoColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnLineMemo
            End Get
        End Property

        Public ReadOnly Property TransTypeColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnTransType
            End Get
        End Property

        Public ReadOnly Property RefDateColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnRefDate
            End Get
        End Property

        Public ReadOnly Property BaseRefColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnBaseRef
            End Get
        End Property

        Public ReadOnly Property TaxDateColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnTaxDate
            End Get
        End Property

        Public ReadOnly Property BalDueDebColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnBalDueDeb
            End Get
        End Property

        Public ReadOnly Property OACT_AcctNameColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnOACT_AcctName
            End Get
        End Property

        Public ReadOnly Property OCRD_CardNameColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnOCRD_CardName
            End Get
        End Property

        Public ReadOnly Property OCRD1_CardNameColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnOCRD1_CardName
            End Get
        End Property

        Public ReadOnly Property OACT1_AcctNameColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnOACT1_AcctName
            End Get
        End Property

        Public ReadOnly Property SeriesNameColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnSeriesName
            End Get
        End Property

        Public ReadOnly Property OITR_ReconNumColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnOITR_ReconNum
            End Get
        End Property

        Public ReadOnly Property ReconDateColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnReconDate
            End Get
        End Property

        Public ReadOnly Property ITR1_ReconNumColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnITR1_ReconNum
            End Get
        End Property

        Public ReadOnly Property ReconSumColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnReconSum
            End Get
        End Property

        Public ReadOnly Property IsCreditColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnIsCredit
            End Get
        End Property

        Public ReadOnly Property BalDueCredColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnBalDueCred
            End Get
        End Property

        Public ReadOnly Property CreatedByColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnCreatedBy
            End Get
        End Property

        Public ReadOnly Property OITR_CanceledColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnOITR_Canceled
            End Get
        End Property

        Public ReadOnly Property Count() As Integer
            Get
                Return Me.Rows.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As MastriniContabiliRow
            Get
                Return CType(Me.Rows(index), MastriniContabiliRow)
            End Get
        End Property

        Public Overloads Sub AddMastriniContabiliRow(ByVal row As MastriniContabiliRow)
            Me.Rows.Add(row)
        End Sub

        Public Function NewMastriniContabiliRow() As MastriniContabiliRow
            Return CType(Me.NewRow, MastriniContabiliRow)
        End Function

        Public Overrides Function Clone() As Global.System.Data.DataTable
            Dim cln As MastriniContabiliDataTable = CType(MyBase.Clone, MastriniContabiliDataTable)
            cln.InitVars()
            Return cln
        End Function

        Protected Overrides Function CreateInstance() As Global.System.Data.DataTable
            Return New MastriniContabiliDataTable()
        End Function

        Friend Sub InitVars()
            Me.columnTransId = MyBase.Columns("TransId")
            Me.columnLine_ID = MyBase.Columns("Line_ID")
            Me.columnDebit = MyBase.Columns("Debit")
            Me.columnCredit = MyBase.Columns("Credit")
            Me.columnDueDate = MyBase.Columns("DueDate")
            Me.columnShortName = MyBase.Columns("ShortName")
            Me.columnContraAct = MyBase.Columns("ContraAct")
            Me.columnLineMemo = MyBase.Columns("LineMemo")
            Me.columnTransType = MyBase.Columns("TransType")
            Me.columnRefDate = MyBase.Columns("RefDate")
            Me.columnBaseRef = MyBase.Columns("BaseRef")
            Me.columnTaxDate = MyBase.Columns("TaxDate")
            Me.columnBalDueDeb = MyBase.Columns("BalDueDeb")
            Me.columnOACT_AcctName = MyBase.Columns("OACT_AcctName")
            Me.columnOCRD_CardName = MyBase.Columns("OCRD_CardName")
            Me.columnOCRD1_CardName = MyBase.Columns("OCRD1_CardName")
            Me.columnOACT1_AcctName = MyBase.Columns("OACT1_AcctName")
            Me.columnSeriesName = MyBase.Columns("SeriesName")
            Me.columnOITR_ReconNum = MyBase.Columns("OITR_ReconNum")
            Me.columnReconDate = MyBase.Columns("ReconDate")
            Me.columnITR1_ReconNum = MyBase.Columns("ITR1_ReconNum")
            Me.columnReconSum = MyBase.Columns("ReconSum")
            Me.columnIsCredit = MyBase.Columns("IsCredit")
            Me.columnBalDueCred = MyBase.Columns("BalDueCred")
            Me.columnCreatedBy = MyBase.Columns("CreatedBy")
            Me.columnOITR_Canceled = MyBase.Columns("OITR_Canceled")
        End Sub

        Private Sub InitClass()
            Me.columnTransId = New Global.System.Data.DataColumn("TransId", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnTransId)
            Me.columnLine_ID = New Global.System.Data.DataColumn("Line_ID", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnLine_ID)
            Me.columnDebit = New Global.System.Data.DataColumn("Debit", GetType(Decimal), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnDebit)
            Me.columnCredit = New Global.System.Data.DataColumn("Credit", GetType(Decimal), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnCredit)
            Me.columnDueDate = New Global.System.Data.DataColumn("DueDate", GetType(Global.System.DateTime), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnDueDate)
            Me.columnShortName = New Global.System.Data.DataColumn("ShortName", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnShortName)
            Me.columnContraAct = New Global.System.Data.DataColumn("ContraAct", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnContraAct)
            Me.columnLineMemo = New Global.System.Data.DataColumn("LineMemo", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnLineMemo)
            Me.columnTransType = New Global.System.Data.DataColumn("TransType", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnTransType)
            Me.columnRefDate = New Global.System.Data.DataColumn("RefDate", GetType(Global.System.DateTime), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnRefDate)
            Me.columnBaseRef = New Global.System.Data.DataColumn("BaseRef", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnBaseRef)
            Me.columnTaxDate = New Global.System.Data.DataColumn("TaxDate", GetType(Global.System.DateTime), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnTaxDate)
            Me.columnBalDueDeb = New Global.System.Data.DataColumn("BalDueDeb", GetType(Decimal), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnBalDueDeb)
            Me.columnOACT_AcctName = New Global.System.Data.DataColumn("OACT_AcctName", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnOACT_AcctName)
            Me.columnOCRD_CardName = New Global.System.Data.DataColumn("OCRD_CardName", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnOCRD_CardName)
            Me.columnOCRD1_CardName = New Global.System.Data.DataColumn("OCRD1_CardName", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnOCRD1_CardName)
            Me.columnOACT1_AcctName = New Global.System.Data.DataColumn("OACT1_AcctName", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnOACT1_AcctName)
            Me.columnSeriesName = New Global.System.Data.DataColumn("SeriesName", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnSeriesName)
            Me.columnOITR_ReconNum = New Global.System.Data.DataColumn("OITR_ReconNum", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnOITR_ReconNum)
            Me.columnReconDate = New Global.System.Data.DataColumn("ReconDate", GetType(Global.System.DateTime), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnReconDate)
            Me.columnITR1_ReconNum = New Global.System.Data.DataColumn("ITR1_ReconNum", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnITR1_ReconNum)
            Me.columnReconSum = New Global.System.Data.DataColumn("ReconSum", GetType(Decimal), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnReconSum)
            Me.columnIsCredit = New Global.System.Data.DataColumn("IsCredit", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnIsCredit)
            Me.columnBalDueCred = New Global.System.Data.DataColumn("BalDueCred", GetType(Decimal), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnBalDueCred)
            Me.columnCreatedBy = New Global.System.Data.DataColumn("CreatedBy", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnCreatedBy)
            Me.columnOITR_Canceled = New Global.System.Data.DataColumn("OITR_Canceled", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnOITR_Canceled)
        End Sub

        Protected Overrides Function NewRowFromBuilder(ByVal builder As Global.System.Data.DataRowBuilder) As Global.System.Data.DataRow
            Return New MastriniContabiliRow(builder)
        End Function

        Protected Overrides Function GetRowType() As Global.System.Type
            Return GetType(MastriniContabiliRow)
        End Function
    End Class

    '''<summary>
    '''Represents strongly named DataRow class.
    '''</summary>
    Partial Public Class MastriniContabiliRow
        Inherits Global.System.Data.DataRow

        Private tableMastriniContabili As MastriniContabiliDataTable

        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
            Me.tableMastriniContabili = CType(Me.Table, MastriniContabiliDataTable)
        End Sub

        Public Property TransId() As Integer
            Get
                Try
                    Return CType(Me(Me.tableMastriniContabili.TransIdColumn), Integer)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("Il valore della colonna 'TransId' nella tabella 'MastriniContabili' è DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableMastriniContabili.TransIdColumn) = value
            End Set
        End Property

        Public Property Line_ID() As Integer
            Get
                Try
                    Return CType(Me(Me.tableMastriniContabili.Line_IDColumn), Integer)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("Il valore della colonna 'Line_ID' nella tabella 'MastriniContabili' è DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableMastriniContabili.Line_IDColumn) = value
            End Set
        End Property

        Public Property Debit() As Decimal
            Get
                Try
                    Return CType(Me(Me.tableMastriniContabili.DebitColumn), Decimal)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("Il valore della colonna 'Debit' nella tabella 'MastriniContabili' è DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableMastriniContabili.DebitColumn) = value
            End Set
        End Property

        Public Property Credit() As Decimal
            Get
                Try
                    Return CType(Me(Me.tableMastriniContabili.CreditColumn), Decimal)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("Il valore della colonna 'Credit' nella tabella 'MastriniContabili' è DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableMastriniContabili.CreditColumn) = value
            End Set
        End Property

        Public Property DueDate() As Date
            Get
                Try
                    Return CType(Me(Me.tableMastriniContabili.DueDateColumn), Date)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("Il valore della colonna 'DueDate' nella tabella 'MastriniContabili' è DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableMastriniContabili.DueDateColumn) = value
            End Set
        End Property

        Public Property ShortName() As String
            Get
                Try
                    Return CType(Me(Me.tableMastriniContabili.ShortNameColumn), String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("Il valore della colonna 'ShortName' nella tabella 'MastriniContabili' è DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableMastriniContabili.ShortNameColumn) = value
            End Set
        End Property

        Public Property ContraAct() As String
            Get
                Try
                    Return CType(Me(Me.tableMastriniContabili.ContraActColumn), String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("Il valore della colonna 'ContraAct' nella tabella 'MastriniContabili' è DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableMastriniContabili.ContraActColumn) = value
            End Set
        End Property

        Public Property LineMemo() As String
            Get
                Try
                    Return CType(Me(Me.tableMastriniContabili.LineMemoColumn), String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("Il valore della colonna 'LineMemo' nella tabella 'MastriniContabili' è DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableMastriniContabili.LineMemoColumn) = value
            End Set
        End Property

        Public Property TransType() As String
            Get
                Try
                    Return CType(Me(Me.tableMastriniContabili.TransTypeColumn), String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("Il valore della colonna 'TransType' nella tabella 'MastriniContabili' è DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableMastriniContabili.TransTypeColumn) = value
            End Set
        End Property

        Public Property RefDate() As Date
            Get
                Try
                    Return CType(Me(Me.tableMastriniContabili.RefDateColumn), Date)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("Il valore della colonna 'RefDate' nella tabella 'MastriniContabili' è DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableMastriniContabili.RefDateColumn) = value
            End Set
        End Property

        Public Property BaseRef() As String
            Get
                Try
                    Return CType(Me(Me.tableMastriniContabili.BaseRefColumn), String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("Il valore della colonna 'BaseRef' nella tabella 'MastriniContabili' è DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableMastriniContabili.BaseRefColumn) = value
            End Set
        End Property

        Public Property TaxDate() As Date
            Get
                Try
                    Return CType(Me(Me.tableMastriniContabili.TaxDateColumn), Date)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("Il valore della colonna 'TaxDate' nella tabella 'MastriniContabili' è DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableMastriniContabili.TaxDateColumn) = value
            End Set
        End Property

        Public Property BalDueDeb() As Decimal
            Get
                Try
                    Return CType(Me(Me.tableMastriniContabili.BalDueDebColumn), Decimal)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("Il valore della colonna 'BalDueDeb' nella tabella 'MastriniContabili' è DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableMastriniContabili.BalDueDebColumn) = value
            End Set
        End Property

        Public Property OACT_AcctName() As String
            Get
                Try
                    Return CType(Me(Me.tableMastriniContabili.OACT_AcctNameColumn), String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("Il valore della colonna 'OACT_AcctName' nella tabella 'MastriniContabili' è DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableMastriniContabili.OACT_AcctNameColumn) = value
            End Set
        End Property

        Public Property OCRD_CardName() As String
            Get
                Try
                    Return CType(Me(Me.tableMastriniContabili.OCRD_CardNameColumn), String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("Il valore della colonna 'OCRD_CardName' nella tabella 'MastriniContabili' è DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableMastriniContabili.OCRD_CardNameColumn) = value
            End Set
        End Property

        Public Property OCRD1_CardName() As String
            Get
                Try
                    Return CType(Me(Me.tableMastriniContabili.OCRD1_CardNameColumn), String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("Il valore della colonna 'OCRD1_CardName' nella tabella 'MastriniContabili' è DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableMastriniContabili.OCRD1_CardNameColumn) = value
            End Set
        End Property

        Public Property OACT1_AcctName() As String
            Get
                Try
                    Return CType(Me(Me.tableMastriniContabili.OACT1_AcctNameColumn), String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("Il valore della colonna 'OACT1_AcctName' nella tabella 'MastriniContabili' è DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableMastriniContabili.OACT1_AcctNameColumn) = value
            End Set
        End Property

        Public Property SeriesName() As String
            Get
                Try
                    Return CType(Me(Me.tableMastriniContabili.SeriesNameColumn), String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("Il valore della colonna 'SeriesName' nella tabella 'MastriniContabili' è DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableMastriniContabili.SeriesNameColumn) = value
            End Set
        End Property

        Public Property OITR_ReconNum() As Integer
            Get
                Try
                    Return CType(Me(Me.tableMastriniContabili.OITR_ReconNumColumn), Integer)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("Il valore della colonna 'OITR_ReconNum' nella tabella 'MastriniContabili' è DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableMastriniContabili.OITR_ReconNumColumn) = value
            End Set
        End Property

        Public Property ReconDate() As Date
            Get
                Try
                    Return CType(Me(Me.tableMastriniContabili.ReconDateColumn), Date)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("Il valore della colonna 'ReconDate' nella tabella 'MastriniContabili' è DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableMastriniContabili.ReconDateColumn) = value
            End Set
        End Property

        Public Property ITR1_ReconNum() As Integer
            Get
                Try
                    Return CType(Me(Me.tableMastriniContabili.ITR1_ReconNumColumn), Integer)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("Il valore della colonna 'ITR1_ReconNum' nella tabella 'MastriniContabili' è DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableMastriniContabili.ITR1_ReconNumColumn) = value
            End Set
        End Property

        Public Property ReconSum() As Decimal
            Get
                Try
                    Return CType(Me(Me.tableMastriniContabili.ReconSumColumn), Decimal)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("Il valore della colonna 'ReconSum' nella tabella 'MastriniContabili' è DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableMastriniContabili.ReconSumColumn) = value
            End Set
        End Property

        Public Property IsCredit() As String
            Get
                Try
                    Return CType(Me(Me.tableMastriniContabili.IsCreditColumn), String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("Il valore della colonna 'IsCredit' nella tabella 'MastriniContabili' è DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableMastriniContabili.IsCreditColumn) = value
            End Set
        End Property

        Public Property BalDueCred() As Decimal
            Get
                Try
                    Return CType(Me(Me.tableMastriniContabili.BalDueCredColumn), Decimal)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("Il valore della colonna 'BalDueCred' nella tabella 'MastriniContabili' è DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableMastriniContabili.BalDueCredColumn) = value
            End Set
        End Property

        Public Property CreatedBy() As Integer
            Get
                Try
                    Return CType(Me(Me.tableMastriniContabili.CreatedByColumn), Integer)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("Il valore della colonna 'CreatedBy' nella tabella 'MastriniContabili' è DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableMastriniContabili.CreatedByColumn) = value
            End Set
        End Property

        Public Property OITR_Canceled() As String
            Get
                Try
                    Return CType(Me(Me.tableMastriniContabili.OITR_CanceledColumn), String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("Il valore della colonna 'OITR_Canceled' nella tabella 'MastriniContabili' è DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableMastriniContabili.OITR_CanceledColumn) = value
            End Set
        End Property

        Public Function IsTransIdNull() As Boolean
            Return Me.IsNull(Me.tableMastriniContabili.TransIdColumn)
        End Function

        Public Sub SetTransIdNull()
            Me(Me.tableMastriniContabili.TransIdColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsLine_IDNull() As Boolean
            Return Me.IsNull(Me.tableMastriniContabili.Line_IDColumn)
        End Function

        Public Sub SetLine_IDNull()
            Me(Me.tableMastriniContabili.Line_IDColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsDebitNull() As Boolean
            Return Me.IsNull(Me.tableMastriniContabili.DebitColumn)
        End Function

        Public Sub SetDebitNull()
            Me(Me.tableMastriniContabili.DebitColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsCreditNull() As Boolean
            Return Me.IsNull(Me.tableMastriniContabili.CreditColumn)
        End Function

        Public Sub SetCreditNull()
            Me(Me.tableMastriniContabili.CreditColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsDueDateNull() As Boolean
            Return Me.IsNull(Me.tableMastriniContabili.DueDateColumn)
        End Function

        Public Sub SetDueDateNull()
            Me(Me.tableMastriniContabili.DueDateColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsShortNameNull() As Boolean
            Return Me.IsNull(Me.tableMastriniContabili.ShortNameColumn)
        End Function

        Public Sub SetShortNameNull()
            Me(Me.tableMastriniContabili.ShortNameColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsContraActNull() As Boolean
            Return Me.IsNull(Me.tableMastriniContabili.ContraActColumn)
        End Function

        Public Sub SetContraActNull()
            Me(Me.tableMastriniContabili.ContraActColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsLineMemoNull() As Boolean
            Return Me.IsNull(Me.tableMastriniContabili.LineMemoColumn)
        End Function

        Public Sub SetLineMemoNull()
            Me(Me.tableMastriniContabili.LineMemoColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsTransTypeNull() As Boolean
            Return Me.IsNull(Me.tableMastriniContabili.TransTypeColumn)
        End Function

        Public Sub SetTransTypeNull()
            Me(Me.tableMastriniContabili.TransTypeColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsRefDateNull() As Boolean
            Return Me.IsNull(Me.tableMastriniContabili.RefDateColumn)
        End Function

        Public Sub SetRefDateNull()
            Me(Me.tableMastriniContabili.RefDateColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsBaseRefNull() As Boolean
            Return Me.IsNull(Me.tableMastriniContabili.BaseRefColumn)
        End Function

        Public Sub SetBaseRefNull()
            Me(Me.tableMastriniContabili.BaseRefColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsTaxDateNull() As Boolean
            Return Me.IsNull(Me.tableMastriniContabili.TaxDateColumn)
        End Function

        Public Sub SetTaxDateNull()
            Me(Me.tableMastriniContabili.TaxDateColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsBalDueDebNull() As Boolean
            Return Me.IsNull(Me.tableMastriniContabili.BalDueDebColumn)
        End Function

        Public Sub SetBalDueDebNull()
            Me(Me.tableMastriniContabili.BalDueDebColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsOACT_AcctNameNull() As Boolean
            Return Me.IsNull(Me.tableMastriniContabili.OACT_AcctNameColumn)
        End Function

        Public Sub SetOACT_AcctNameNull()
            Me(Me.tableMastriniContabili.OACT_AcctNameColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsOCRD_CardNameNull() As Boolean
            Return Me.IsNull(Me.tableMastriniContabili.OCRD_CardNameColumn)
        End Function

        Public Sub SetOCRD_CardNameNull()
            Me(Me.tableMastriniContabili.OCRD_CardNameColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsOCRD1_CardNameNull() As Boolean
            Return Me.IsNull(Me.tableMastriniContabili.OCRD1_CardNameColumn)
        End Function

        Public Sub SetOCRD1_CardNameNull()
            Me(Me.tableMastriniContabili.OCRD1_CardNameColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsOACT1_AcctNameNull() As Boolean
            Return Me.IsNull(Me.tableMastriniContabili.OACT1_AcctNameColumn)
        End Function

        Public Sub SetOACT1_AcctNameNull()
            Me(Me.tableMastriniContabili.OACT1_AcctNameColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsSeriesNameNull() As Boolean
            Return Me.IsNull(Me.tableMastriniContabili.SeriesNameColumn)
        End Function

        Public Sub SetSeriesNameNull()
            Me(Me.tableMastriniContabili.SeriesNameColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsOITR_ReconNumNull() As Boolean
            Return Me.IsNull(Me.tableMastriniContabili.OITR_ReconNumColumn)
        End Function

        Public Sub SetOITR_ReconNumNull()
            Me(Me.tableMastriniContabili.OITR_ReconNumColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsReconDateNull() As Boolean
            Return Me.IsNull(Me.tableMastriniContabili.ReconDateColumn)
        End Function

        Public Sub SetReconDateNull()
            Me(Me.tableMastriniContabili.ReconDateColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsITR1_ReconNumNull() As Boolean
            Return Me.IsNull(Me.tableMastriniContabili.ITR1_ReconNumColumn)
        End Function

        Public Sub SetITR1_ReconNumNull()
            Me(Me.tableMastriniContabili.ITR1_ReconNumColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsReconSumNull() As Boolean
            Return Me.IsNull(Me.tableMastriniContabili.ReconSumColumn)
        End Function

        Public Sub SetReconSumNull()
            Me(Me.tableMastriniContabili.ReconSumColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsIsCreditNull() As Boolean
            Return Me.IsNull(Me.tableMastriniContabili.IsCreditColumn)
        End Function

        Public Sub SetIsCreditNull()
            Me(Me.tableMastriniContabili.IsCreditColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsBalDueCredNull() As Boolean
            Return Me.IsNull(Me.tableMastriniContabili.BalDueCredColumn)
        End Function

        Public Sub SetBalDueCredNull()
            Me(Me.tableMastriniContabili.BalDueCredColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsCreatedByNull() As Boolean
            Return Me.IsNull(Me.tableMastriniContabili.CreatedByColumn)
        End Function

        Public Sub SetCreatedByNull()
            Me(Me.tableMastriniContabili.CreatedByColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsOITR_CanceledNull() As Boolean
            Return Me.IsNull(Me.tableMastriniContabili.OITR_CanceledColumn)
        End Function

        Public Sub SetOITR_CanceledNull()
            Me(Me.tableMastriniContabili.OITR_CanceledColumn) = Global.System.Convert.DBNull
        End Sub
    End Class

    '''<summary>
    '''Represents the strongly named DataTable class.
    '''</summary>
    <Global.System.Serializable()>
    Public Class SaldiInizialiDataTable
        Inherits Global.System.Data.TypedTableBase(Of SaldiInizialiRow)

        Private columnShortName As Global.System.Data.DataColumn
        Private columnSaldoIniziale As Global.System.Data.DataColumn

        Public Sub New()
            Me.TableName = "SaldiIniziali"
            Me.InitClass()
        End Sub

        Public ReadOnly Property ShortNameColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnShortName
            End Get
        End Property

        Public ReadOnly Property SaldoInizialeColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnSaldoIniziale
            End Get
        End Property

        Public ReadOnly Property Count() As Integer
            Get
                Return Me.Rows.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As SaldiInizialiRow
            Get
                Return CType(Me.Rows(index), SaldiInizialiRow)
            End Get
        End Property

        Public Overloads Sub AddSaldiInizialiRow(ByVal row As SaldiInizialiRow)
            Me.Rows.Add(row)
        End Sub

        Public Function NewSaldiInizialiRow() As SaldiInizialiRow
            Return CType(Me.NewRow, SaldiInizialiRow)
        End Function

        Public Overrides Function Clone() As Global.System.Data.DataTable
            Dim cln As SaldiInizialiDataTable = CType(MyBase.Clone, SaldiInizialiDataTable)
            cln.InitVars()
            Return cln
        End Function

        Protected Overrides Function CreateInstance() As Global.System.Data.DataTable
            Return New SaldiInizialiDataTable()
        End Function

        Friend Sub InitVars()
            Me.columnShortName = MyBase.Columns("ShortName")
            Me.columnSaldoIniziale = MyBase.Columns("SaldoIniziale")
        End Sub

        Private Sub InitClass()
            Me.columnShortName = New Global.System.Data.DataColumn("ShortName", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnShortName)
            Me.columnSaldoIniziale = New Global.System.Data.DataColumn("SaldoIniziale", GetType(Decimal), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnSaldoIniziale)
        End Sub

        Protected Overrides Function NewRowFromBuilder(ByVal builder As Global.System.Data.DataRowBuilder) As Global.System.Data.DataRow
            Return New SaldiInizialiRow(builder)
        End Function

        Protected Overrides Function GetRowType() As Global.System.Type
            Return GetType(SaldiInizialiRow)
        End Function
    End Class

    '''<summary>
    '''Represents strongly named DataRow class.
    '''</summary>
    Partial Public Class SaldiInizialiRow
        Inherits Global.System.Data.DataRow

        Private tableSaldiIniziali As SaldiInizialiDataTable

        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
            Me.tableSaldiIniziali = CType(Me.Table, SaldiInizialiDataTable)
        End Sub

        Public Property ShortName() As String
            Get
                Try
                    Return CType(Me(Me.tableSaldiIniziali.ShortNameColumn), String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("Il valore della colonna 'ShortName' nella tabella 'SaldiIniziali' è DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableSaldiIniziali.ShortNameColumn) = value
            End Set
        End Property

        Public Property SaldoIniziale() As Decimal
            Get
                Try
                    Return CType(Me(Me.tableSaldiIniziali.SaldoInizialeColumn), Decimal)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("Il valore della colonna 'SaldoIniziale' nella tabella 'SaldiIniziali' è DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableSaldiIniziali.SaldoInizialeColumn) = value
            End Set
        End Property

        Public Function IsShortNameNull() As Boolean
            Return Me.IsNull(Me.tableSaldiIniziali.ShortNameColumn)
        End Function

        Public Sub SetShortNameNull()
            Me(Me.tableSaldiIniziali.ShortNameColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsSaldoInizialeNull() As Boolean
            Return Me.IsNull(Me.tableSaldiIniziali.SaldoInizialeColumn)
        End Function

        Public Sub SetSaldoInizialeNull()
            Me(Me.tableSaldiIniziali.SaldoInizialeColumn) = Global.System.Convert.DBNull
        End Sub
    End Class
End Class
