' Builds the XML of a SAP UI DataTable by hand from an object model: a DataTable holds Rows, each
' Row holds Cells, and each Cell carries a column UID and a value of any type. Serialize writes
' the declaration, the DataTable element with its Uid, each row and the closing tags, while
' SerializeAppendTo extends XML produced earlier with this table's rows. Cell.SerializeValue turns
' each value into text according to its runtime type.
Imports System.Text
Imports System.Globalization

Namespace XmlStructure.B1DataTableStructure

    Public Class DataTable

        <System.Xml.Serialization.XmlAttribute> _
        Public Property Uid() As String

        Public Property Rows() As List(Of Row)

        Public Sub New()
            Rows = New List(Of Row)
        End Sub

        ''' <summary>
        ''' Writes each row as a Cells block in list order; a cell whose serialized text is Nothing,
        ''' empty or whitespace becomes an empty Value element.
        ''' </summary>
        Private Function SerializeRows() As String
            Dim str As String
            Dim rowsBuilder As New StringBuilder()
            For Each R As Row In Rows
                rowsBuilder.AppendLine("    <Row>")
                rowsBuilder.AppendLine("      <Cells>")
                For Each C As Cell In R.Cells
                    rowsBuilder.AppendLine("        <Cell>")
                    rowsBuilder.AppendLine(String.Format("          <ColumnUid>{0}</ColumnUid>", C.ColumnUid))
                    str = C.SerializeValue()
                    If String.IsNullOrWhiteSpace(str) Then
                        rowsBuilder.AppendLine("          <Value/>")
                    Else
                        rowsBuilder.AppendLine(String.Format("          <Value>{0}</Value>", str))
                    End If
                    rowsBuilder.AppendLine("        </Cell>")
                Next
                rowsBuilder.AppendLine("      </Cells>")
                rowsBuilder.AppendLine("    </Row>")
            Next R

            Return rowsBuilder.ToString
        End Function

        ''' <summary>
        ''' The rows text already ends with a line break and AppendLine adds one more, so a blank
        ''' line comes before the closing Rows tag; with no rows the document still has an empty
        ''' Rows element.
        ''' </summary>
        Public Function Serialize() As String
            Dim bld As New StringBuilder()
            bld.AppendLine("<?xml version=""1.0"" encoding=""UTF-8"" ?>")
            bld.AppendLine(String.Format("<DataTable Uid=""{0}"">", Uid))
            bld.AppendLine("  <Rows>")

            Dim rowsBuilderString As String = SerializeRows()
            bld.AppendLine(rowsBuilderString)

            AppendCloseTagsToSerialization(bld)
            Return bld.ToString
        End Function

        ''' <summary>
        ''' When the earlier XML contains an empty Rows element it is discarded and a fresh document
        ''' with this table's Uid is returned. Otherwise every closing Rows and DataTable tag in it
        ''' is removed, this table's rows are added after a line break and the closing tags are
        ''' written once more, so the earlier Uid is kept. Example: XML holding two rows plus a
        ''' table of one row gives three rows under the earlier Uid.
        ''' </summary>
        Public Function SerializeAppendTo(xml As String) As String
            If xml.Contains("<Rows/>") Then
                Return Serialize()
            Else
                xml = xml.Replace("</Rows>", "").Replace("</DataTable>", "")
                Dim resStr As String = xml & vbCrLf & SerializeRows()

                Dim resBuilder = New StringBuilder(resStr)
                AppendCloseTagsToSerialization(resBuilder)
                Return resBuilder.ToString
            End If
        End Function

        ''' <summary>
        ''' Closes Rows and DataTable; the last tag has no trailing line break.
        ''' </summary>
        Private Sub AppendCloseTagsToSerialization(bld As StringBuilder)
            bld.AppendLine("  </Rows>")
            bld.Append("</DataTable>")
        End Sub

    End Class


    Public Class Row

        Public Property Cells() As List(Of Cell)

        Public Sub New()
            Cells = New List(Of Cell)
        End Sub

        ''' <summary>
        ''' Stores the raw value in ObjValue; its type is checked only when SerializeValue runs, so
        ''' an unsupported type fails at serialization, not here.
        ''' </summary>
        Public Sub AddCell(columnUid As String, ByVal value As System.Object)
            Cells.Add(New Cell() With {.ColumnUid = columnUid, .ObjValue = value})
        End Sub
        Public Function GetCell(cellName As String) As Cell
            ' Matches the column UID ignoring case; Single throws when no cell or more than one
            ' cell matches.
            Return Cells.Single(Function(c) String.Equals(c.ColumnUid, cellName, System.StringComparison.InvariantCultureIgnoreCase))
        End Function

    End Class

    Public Class Cell

        Public Property ColumnUid() As String
        ''' <summary>
        ''' Serialization reads ObjValue, not this property.
        ''' </summary>
        Public Property Value() As String

        Friend Property ObjValue() As System.Object
            Get
                Return _ObjValue
            End Get
            Set(ByVal Value As System.Object)
                _ObjValue = Value
            End Set
        End Property
        Private _ObjValue As System.Object

        ''' <summary>
        ''' Restituisce il contenuto di ObjValue in formato stringa.
        ''' </summary>
        ''' <returns>Il contenuto della cella in formato stringa. Nullo se assente.</returns>
        Friend Function SerializeValue() As String
            ' A Nothing value yields Nothing, which SerializeRows writes as an empty Value
            ' element.
            If (ObjValue Is Nothing) Then
                Return Nothing
            End If

            Static Inv As System.Globalization.NumberFormatInfo
            If (Inv Is Nothing) Then
                Inv = New System.Globalization.NumberFormatInfo
                Inv.NumberGroupSeparator = ""
                Inv.NumberDecimalSeparator = "."
            End If

            ' Chooses the format by runtime type code: String, Decimal, Double and Int32 go
            ' through XmlHelper, dates become eight digits in year, month, day order with no
            ' separators, and any other type, such as Int64 or Boolean, throws
            ' ApplicationException naming the type.
            Select Case Type.GetTypeCode(ObjValue.GetType)
                Case TypeCode.String
                    Return XmlHelper.SerializeString(ObjValue)
                Case TypeCode.DateTime
                    Return CDate(ObjValue).ToString("yyyyMMdd")
                Case TypeCode.Decimal
                    Return XmlHelper.SerializeDecimal(ObjValue)
                Case TypeCode.Double
                    Return XmlHelper.SerializeDouble(ObjValue)
                Case TypeCode.Int32
                    Return XmlHelper.SerializeInt(ObjValue)
                Case Else
                    Throw New ApplicationException(String.Format("Tipo {0} non gestito in serializzazione.", ObjValue.GetType.ToString))
            End Select
        End Function

    End Class
End Namespace
