' Loads a delimited text file into a DataTable in one of two ways. The first uses the OLE DB text
' driver, which treats the file's folder as the data source and the file as a table. The second
' builds the table by hand: CreaSchema takes column names and types from the file's section of a
' Schema.ini beside it, then PopolaDataTable splits each line and converts the cells. Conversion
' errors collect in a shared buffer, and GetCsvmanual raises ErroreCsvManual with that text when
' it is not empty.
Namespace Data

Friend Class CsvDM

    ''' <summary>
    ''' Raised once per manual load, after the whole file is read, with one error line per failed
    ''' cell.
    ''' </summary>
    Public Shared Event ErroreCsvManual(errori As String)
    ''' <summary>
    ''' PopolaDataTable replaces this at the start of each load, so it holds only the errors of the
    ''' latest file.
    ''' </summary>
    Private Shared ErroriManual As New System.Text.StringBuilder
    ''' <summary>
    ''' Both Schema.ini and the CSV file are read with this ISO-8859-15 encoding.
    ''' </summary>
    Private Shared Decodifica As System.Text.Encoding = System.Text.Encoding.GetEncoding("iso-8859-15")

    ''' <summary>
    ''' The driver gets the folder as its data source and the file name as its table name; hdr
    ''' decides whether the first line holds column names.
    ''' </summary>
    Public Shared Function GetDataFromCsv(ByVal FileCsv As String, ByVal hdr As Boolean, ByVal delimiter As String) As DataTable

        ' For example, "C:\in\a.csv" splits into C:, in and a.csv; the loop keeps all but the last
        ' part, giving "C:\in\".
        Dim splitPath = FileCsv.Split("\")
        Dim percorso = ""
        For c = 0 To splitPath.Length - 2
            percorso = percorso & splitPath(c) & "\"
        Next
        Dim Header As String = IIf(hdr = True, "Yes", "No")
        ' With "," or ";" nothing follows the opening quote, giving FMT=Delimited"" in the string;
        ' with "|" it gives FMT=Delimited"|".
        Dim Delimiter_temp As String = """" & IIf(delimiter = "," Or delimiter = ";", "", delimiter)
        Dim Conn_Str As String = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" _
                & percorso & ";Extended Properties=""text;HDR=" _
                & Header & ";FMT=Delimited" & Delimiter_temp & """"

        Dim Conn As System.Data.OleDb.OleDbConnection = New System.Data.OleDb.OleDbConnection(Conn_Str)

        Dim da As System.Data.OleDb.OleDbDataAdapter = New System.Data.OleDb.OleDbDataAdapter
        Dim ds As DataSet = New DataSet
        ' Any "]" is removed because the file name sits inside [ ], where a "]" would end the
        ' table name early.
        Dim comm As System.Data.OleDb.OleDbCommand = New System.Data.OleDb.OleDbCommand("SELECT * FROM [" & splitPath(splitPath.Length - 1).Replace("]", "") & "]", Conn)

        da.SelectCommand = comm

        ds.Clear()

        ' Fill opens the closed connection and closes it again, also when it fails.
        da.Fill(ds)

        ' Fill puts its result in the data set's first table.
        Dim table As DataTable = ds.Tables(0)

        Return table

    End Function

    ''' <summary>
    ''' Passes header False, so the first line is read as data.
    ''' </summary>
    Public Shared Function GetCsvmanual(ByVal FileCsv As String, ByVal delimiter As Char) As DataTable
        Return GetCsvmanual(FileCsv, False, delimiter)
    End Function


    Public Shared Function GetCsvmanual(ByVal FileCsv As String, ByVal header As Boolean, ByVal delimiter As Char) As DataTable
        Dim tb As New DataTable

        ' Columns must exist before rows are filled; with no Schema.ini or no matching section,
        ' the table has no columns and each line adds an empty row.
        CreaSchema(tb, FileCsv)
        PopolaDataTable(tb, FileCsv, header, delimiter)
        ' The table is returned whether or not errors occurred, with failed cells left empty.
        If ErroriManual.Length <> 0 Then
            RaiseEvent ErroreCsvManual(ErroriManual.ToString)
        End If
        Return tb
    End Function
    Private Shared Sub CreaSchema(ByRef table As DataTable, ByVal fileCsv As String)
        Dim RemoteUnc As Boolean = False
        ' For a UNC path such as "\\server\share\a.csv", the leading backslashes are removed so
        ' the split yields no empty parts, then restored at 72.
        If fileCsv.StartsWith("\\") Then
            RemoteUnc = True
            fileCsv = fileCsv.TrimStart("\"c)
        End If
        Dim splitPath = fileCsv.Split("\"c)
        Dim percorso = ""
        For c = 0 To splitPath.Length - 2

            percorso &= "\" & splitPath(c) & "\"

        Next
        percorso = percorso.TrimStart("\"c)
        If RemoteUnc Then
            percorso = "\\" & percorso
        End If
        ' Schema.ini is looked for in the same folder as the CSV file.
        Dim nomeSchema As String = percorso & "Schema.ini"
        If System.IO.File.Exists(nomeSchema) Then
            Using rdrSchema As New System.IO.StreamReader(nomeSchema, Decodifica)
                Dim sezioneTrovata As Boolean = False
                While rdrSchema.EndOfStream = False
                    Dim riga As String = rdrSchema.ReadLine()
                    ' The section header is matched against the file name, ignoring case; any
                    ' later line starting with "[" closes the section, so only this file's Col
                    ' lines are used.
                    If riga.Trim().StartsWith("[" & splitPath(splitPath.Length - 1) & "]", StringComparison.OrdinalIgnoreCase) Then
                        sezioneTrovata = True
                    ElseIf riga.StartsWith("[") Then
                        sezioneTrovata = False
                    End If
                    If sezioneTrovata Then
                        ' ColNameHeader also starts with "Col", so it is excluded here.
                        If riga.Trim().StartsWith("Col") And Not riga.Trim().StartsWith("ColNameHeade") Then


                            ' A line without exactly one "=" stops schema reading; columns added
                            ' before it stay in the table.
                            Dim colSplit = riga.Split("="c)
                            If colSplit.Length = 2 Then
                                Dim name As String
                                Dim type As String
                                ' A quoted name such as "Full Name" Text splits on quotes into "",
                                ' Full Name and " Text", so the name is Full Name and the type is
                                ' Text.
                                If colSplit(1).Contains(""""c) Then
                                    If colSplit(1).Split(""""c).Length = 3 Then
                                        name = colSplit(1).Split(""""c)(1)
                                        type = colSplit(1).Split(""""c)(2).TrimStart()
                                    Else
                                        Return
                                    End If
                                Else
                                    ' For Code Integer Width 5, the name is Code and the type is
                                    ' Integer; tokens after the type are ignored.
                                    name = colSplit(1).Split(" "c)(0)
                                    type = colSplit(1).Split(" "c)(1)
                                End If
                                ' An unknown type name also stops schema reading at this column.
                                If AddColumn(table, name, type) = False Then
                                    Return
                                End If
                            Else
                                Return
                            End If
                        End If
                    End If
                End While
                rdrSchema.Close()
            End Using
        End If
    End Sub
    ''' <summary>
    ''' Each line becomes one row; cells that fail conversion stay null and are reported in
    ''' ErroriManual.
    ''' </summary>
    Private Shared Sub PopolaDataTable(ByRef table As DataTable, ByVal fileCsv As String, ByVal Header As Boolean, delimiter As Char)
        Dim riga As Integer
        Using rdrCsv As New System.IO.StreamReader(fileCsv, Decodifica)
            Dim infoCulture As New System.Globalization.NumberFormatInfo
            ' With "," as the decimal separator and no group separator, "1234,56" parses as
            ' 1234.56.
            infoCulture.NumberDecimalSeparator = ","
            infoCulture.NumberGroupSeparator = ""


            ErroriManual = New System.Text.StringBuilder
            If Header Then
                ' The skipped header line is still counted, so riga matches line numbers in the
                ' file.
                riga += 1
                rdrCsv.ReadLine()
            End If
            While rdrCsv.EndOfStream = False
                riga += 1
                Dim datired() As String = rdrCsv.ReadLine.Split(delimiter)
                Dim rigaTable As DataRow = table.NewRow
                For c = 0 To table.Columns.Count - 1
                    ' A line with fewer fields than columns logs an error with an empty value and
                    ' leaves the cell null; fields beyond the last column are ignored.
                    If c >= datired.Length Then
                        ErroriManual.AppendLine("Errore in: riga " & riga.ToString & ", colonna " & (c + 1).ToString & ", tipo " & table.Columns(c).DataType.Name & ", valore ")
                    ElseIf datired(c).TrimEnd() <> "" AndAlso Asc(datired(c)) <> 0 Then
                        Try

                            ' Only "0" and "1" set a Boolean; any other text leaves the cell null
                            ' and logs nothing.
                            If table.Columns(c).DataType Is GetType(Boolean) Then
                                If datired(c) = "0" Then
                                    rigaTable(c) = False
                                ElseIf datired(c) = "1" Then
                                    rigaTable(c) = True
                                End If

                            ElseIf table.Columns(c).DataType Is GetType(DateTime) Or table.Columns(c).DataType Is GetType(DateTime) Then
                                ' mi assicuro che il formato è dd/mm/yyyy, gli altri mi danno errore e mi fanno il giro lungo
                                ' ParseExact validates the dd/MM/yyyy form; the parsed value is
                                ' stored.
                                rigaTable(c) = DateTime.ParseExact(datired(c), "dd/MM/yyyy", Nothing)
                            ElseIf table.Columns(c).DataType Is GetType(Decimal) Then
                                ' Uses the comma-decimal format set above, so "1.5" is not read as
                                ' one and a half.
                                rigaTable(c) = Decimal.Parse(datired(c), infoCulture)
                            ElseIf table.Columns(c).DataType Is GetType(Double) Then
                                rigaTable(c) = Double.Parse(datired(c), infoCulture)
                            Else
                                ' Other types (String, Integer, Short, Long, Byte, Char, Single)
                                ' receive the raw text; the row converts it to the column type,
                                ' and a failed conversion lands in the Catch.
                                rigaTable(c) = datired(c)
                            End If


                        Catch ex As Exception
                            ' Column numbers are reported 1-based, along with the rejected text.
                            ErroriManual.AppendLine("Errore in: riga " & riga.ToString & ", colonna " & (c + 1).ToString & ", tipo " & table.Columns(c).DataType.Name & ", valore " & datired(c))
                        End Try
                    End If
                Next
                ' The row is added even when some of its cells failed.
                table.Rows.Add(rigaTable)
            End While
        End Using

    End Sub
    ''' <summary>
    ''' Matches the Schema.ini type name after trimming, ignoring case: TEXT and MEMO map to String,
    ''' DATE and DATETIME to DateTime, DOUBLE and FLOAT to Double. Any other name adds no column and
    ''' returns False.
    ''' </summary>
    Private Shared Function AddColumn(dataT As DataTable, name As String, type As String) As Boolean
        Dim returnValue As Boolean = True
        Select Case type.TrimEnd().TrimStart().ToUpper()
            Case "TEXT"
                dataT.Columns.Add(name, GetType(String))

            Case "DATETIME"
                dataT.Columns.Add(name, GetType(DateTime))

            Case "DATE"
                dataT.Columns.Add(name, GetType(DateTime))

            Case "DOUBLE"
                dataT.Columns.Add(name, GetType(Double))

            Case "BIT"
                dataT.Columns.Add(name, GetType(Boolean))

            Case "BYTE"
                dataT.Columns.Add(name, GetType(Byte))

            Case "CHAR"
                dataT.Columns.Add(name, GetType(Char))

            Case "DECIMAL"
                dataT.Columns.Add(name, GetType(Decimal))

            Case "SHORT"
                dataT.Columns.Add(name, GetType(Short))

            Case "INTEGER"
                dataT.Columns.Add(name, GetType(Integer))

            Case "FLOAT"
                dataT.Columns.Add(name, GetType(Double))

            Case "LONG"
                dataT.Columns.Add(name, GetType(Long))

            Case "SINGLE"
                dataT.Columns.Add(name, GetType(Single))

            Case "MEMO"
                dataT.Columns.Add(name, GetType(String))

            Case Else
                returnValue = False
        End Select
        Return returnValue
    End Function
End Class
End Namespace
