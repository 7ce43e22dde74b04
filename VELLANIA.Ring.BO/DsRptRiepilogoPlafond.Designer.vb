'''<summary>
'''Strongly typed data set of the plafond summary: the plafond figures of each VAT settlement of a year.
'''</summary>
<Global.System.Serializable(), Global.System.ComponentModel.DesignerCategoryAttribute("code")>
Public Class DsRptRiepilogoPlafond
    Inherits Global.System.Data.DataSet

    Private tableLiquidazioneIva As LiquidazioneIvaDataTable

    Public Sub New()
        MyBase.New
        Me.DataSetName = "DsRptRiepilogoPlafond"
        Me.tableLiquidazioneIva = New LiquidazioneIvaDataTable()
        MyBase.Tables.Add(Me.tableLiquidazioneIva)
    End Sub

    Public ReadOnly Property LiquidazioneIva() As LiquidazioneIvaDataTable
        Get
            Return Me.tableLiquidazioneIva
        End Get
    End Property

    Public Overrides Function Clone() As Global.System.Data.DataSet
        Dim cln As DsRptRiepilogoPlafond = CType(MyBase.Clone, DsRptRiepilogoPlafond)
        cln.tableLiquidazioneIva = CType(cln.Tables("LiquidazioneIva"), LiquidazioneIvaDataTable)
        Return cln
    End Function

    '''<summary>
    '''Represents the strongly named DataTable class.
    '''</summary>
    <Global.System.Serializable()>
    Public Class LiquidazioneIvaDataTable
        Inherits Global.System.Data.TypedTableBase(Of LiquidazioneIvaRow)

        Private columnU_Periodo As Global.System.Data.DataColumn
        Private columnU_Anno As Global.System.Data.DataColumn
        Private columnU_PlafondIniziale As Global.System.Data.DataColumn
        Private columnU_PlafondValAcq As Global.System.Data.DataColumn
        Private columnU_PlafondValGrp1 As Global.System.Data.DataColumn
        Private columnU_PlafondValGrp2 As Global.System.Data.DataColumn

        Public Sub New()
            Me.TableName = "LiquidazioneIva"
            Me.InitClass()
        End Sub

        Public ReadOnly Property U_PeriodoColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnU_Periodo
            End Get
        End Property

        Public ReadOnly Property U_AnnoColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnU_Anno
            End Get
        End Property

        Public ReadOnly Property U_PlafondInizialeColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnU_PlafondIniziale
            End Get
        End Property

        Public ReadOnly Property U_PlafondValAcqColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnU_PlafondValAcq
            End Get
        End Property

        Public ReadOnly Property U_PlafondValGrp1Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnU_PlafondValGrp1
            End Get
        End Property

        Public ReadOnly Property U_PlafondValGrp2Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnU_PlafondValGrp2
            End Get
        End Property

        Public ReadOnly Property Count() As Integer
            Get
                Return Me.Rows.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As LiquidazioneIvaRow
            Get
                Return CType(Me.Rows(index), LiquidazioneIvaRow)
            End Get
        End Property

        Public Overloads Sub AddLiquidazioneIvaRow(ByVal row As LiquidazioneIvaRow)
            Me.Rows.Add(row)
        End Sub

        Public Function NewLiquidazioneIvaRow() As LiquidazioneIvaRow
            Return CType(Me.NewRow, LiquidazioneIvaRow)
        End Function

        Public Overrides Function Clone() As Global.System.Data.DataTable
            Dim cln As LiquidazioneIvaDataTable = CType(MyBase.Clone, LiquidazioneIvaDataTable)
            cln.InitVars()
            Return cln
        End Function

        Protected Overrides Function CreateInstance() As Global.System.Data.DataTable
            Return New LiquidazioneIvaDataTable()
        End Function

        Friend Sub InitVars()
            Me.columnU_Periodo = MyBase.Columns("U_Periodo")
            Me.columnU_Anno = MyBase.Columns("U_Anno")
            Me.columnU_PlafondIniziale = MyBase.Columns("U_PlafondIniziale")
            Me.columnU_PlafondValAcq = MyBase.Columns("U_PlafondValAcq")
            Me.columnU_PlafondValGrp1 = MyBase.Columns("U_PlafondValGrp1")
            Me.columnU_PlafondValGrp2 = MyBase.Columns("U_PlafondValGrp2")
        End Sub

        Private Sub InitClass()
            Me.columnU_Periodo = New Global.System.Data.DataColumn("U_Periodo", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnU_Periodo)
            Me.columnU_Anno = New Global.System.Data.DataColumn("U_Anno", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnU_Anno)
            Me.columnU_PlafondIniziale = New Global.System.Data.DataColumn("U_PlafondIniziale", GetType(Decimal), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnU_PlafondIniziale)
            Me.columnU_PlafondValAcq = New Global.System.Data.DataColumn("U_PlafondValAcq", GetType(Decimal), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnU_PlafondValAcq)
            Me.columnU_PlafondValGrp1 = New Global.System.Data.DataColumn("U_PlafondValGrp1", GetType(Decimal), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnU_PlafondValGrp1)
            Me.columnU_PlafondValGrp2 = New Global.System.Data.DataColumn("U_PlafondValGrp2", GetType(Decimal), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnU_PlafondValGrp2)
        End Sub

        Protected Overrides Function NewRowFromBuilder(ByVal builder As Global.System.Data.DataRowBuilder) As Global.System.Data.DataRow
            Return New LiquidazioneIvaRow(builder)
        End Function

        Protected Overrides Function GetRowType() As Global.System.Type
            Return GetType(LiquidazioneIvaRow)
        End Function
    End Class

    '''<summary>
    '''Represents strongly named DataRow class.
    '''</summary>
    Partial Public Class LiquidazioneIvaRow
        Inherits Global.System.Data.DataRow

        Private tableLiquidazioneIva As LiquidazioneIvaDataTable

        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
            Me.tableLiquidazioneIva = CType(Me.Table, LiquidazioneIvaDataTable)
        End Sub

        Public Property U_Periodo() As String
            Get
                Try
                    Return CType(Me(Me.tableLiquidazioneIva.U_PeriodoColumn), String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("Il valore della colonna 'U_Periodo' nella tabella 'LiquidazioneIva' è DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableLiquidazioneIva.U_PeriodoColumn) = value
            End Set
        End Property

        Public Property U_Anno() As Integer
            Get
                Try
                    Return CType(Me(Me.tableLiquidazioneIva.U_AnnoColumn), Integer)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("Il valore della colonna 'U_Anno' nella tabella 'LiquidazioneIva' è DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableLiquidazioneIva.U_AnnoColumn) = value
            End Set
        End Property

        Public Property U_PlafondIniziale() As Decimal
            Get
                Try
                    Return CType(Me(Me.tableLiquidazioneIva.U_PlafondInizialeColumn), Decimal)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("Il valore della colonna 'U_PlafondIniziale' nella tabella 'LiquidazioneIva' è DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableLiquidazioneIva.U_PlafondInizialeColumn) = value
            End Set
        End Property

        Public Property U_PlafondValAcq() As Decimal
            Get
                Try
                    Return CType(Me(Me.tableLiquidazioneIva.U_PlafondValAcqColumn), Decimal)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("Il valore della colonna 'U_PlafondValAcq' nella tabella 'LiquidazioneIva' è DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableLiquidazioneIva.U_PlafondValAcqColumn) = value
            End Set
        End Property

        Public Property U_PlafondValGrp1() As Decimal
            Get
                Try
                    Return CType(Me(Me.tableLiquidazioneIva.U_PlafondValGrp1Column), Decimal)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("Il valore della colonna 'U_PlafondValGrp1' nella tabella 'LiquidazioneIva' è DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableLiquidazioneIva.U_PlafondValGrp1Column) = value
            End Set
        End Property

        Public Property U_PlafondValGrp2() As Decimal
            Get
                Try
                    Return CType(Me(Me.tableLiquidazioneIva.U_PlafondValGrp2Column), Decimal)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("Il valore della colonna 'U_PlafondValGrp2' nella tabella 'LiquidazioneIva' è DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableLiquidazioneIva.U_PlafondValGrp2Column) = value
            End Set
        End Property

        Public Function IsU_PeriodoNull() As Boolean
            Return Me.IsNull(Me.tableLiquidazioneIva.U_PeriodoColumn)
        End Function

        Public Sub SetU_PeriodoNull()
            Me(Me.tableLiquidazioneIva.U_PeriodoColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsU_AnnoNull() As Boolean
            Return Me.IsNull(Me.tableLiquidazioneIva.U_AnnoColumn)
        End Function

        Public Sub SetU_AnnoNull()
            Me(Me.tableLiquidazioneIva.U_AnnoColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsU_PlafondInizialeNull() As Boolean
            Return Me.IsNull(Me.tableLiquidazioneIva.U_PlafondInizialeColumn)
        End Function

        Public Sub SetU_PlafondInizialeNull()
            Me(Me.tableLiquidazioneIva.U_PlafondInizialeColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsU_PlafondValAcqNull() As Boolean
            Return Me.IsNull(Me.tableLiquidazioneIva.U_PlafondValAcqColumn)
        End Function

        Public Sub SetU_PlafondValAcqNull()
            Me(Me.tableLiquidazioneIva.U_PlafondValAcqColumn) = Global.System.Convert.DBNull
        End Sub

        Public Function IsU_PlafondValGrp1Null() As Boolean
            Return Me.IsNull(Me.tableLiquidazioneIva.U_PlafondValGrp1Column)
        End Function

        Public Sub SetU_PlafondValGrp1Null()
            Me(Me.tableLiquidazioneIva.U_PlafondValGrp1Column) = Global.System.Convert.DBNull
        End Sub

        Public Function IsU_PlafondValGrp2Null() As Boolean
            Return Me.IsNull(Me.tableLiquidazioneIva.U_PlafondValGrp2Column)
        End Function

        Public Sub SetU_PlafondValGrp2Null()
            Me(Me.tableLiquidazioneIva.U_PlafondValGrp2Column) = Global.System.Convert.DBNull
        End Sub
    End Class
End Class
