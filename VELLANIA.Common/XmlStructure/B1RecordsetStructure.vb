' Maps a recordset XML document onto classes for XmlSerializer: a Recordset root holds a table
' name and an array of rows, each row holds an array of fields, and each field holds an alias and
' a raw text value. Values stay strings after deserialization. The caller finds a field by alias
' through GetField and then converts it with one of the typed accessors, which parse on demand and
' throw when the text does not fit.
Imports System.Globalization
Imports System.Xml
Imports System.Xml.Serialization

Namespace XmlStructure

    Public Class B1RecordsetStructure

        ''' <summary>
        ''' The root type and its root element are bound to the XML namespace given in these
        ''' attributes, so XmlSerializer rejects a document whose root is in another namespace.
        ''' </summary>
        <System.SerializableAttribute(), _
        System.ComponentModel.DesignerCategoryAttribute("code"), _
        System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, Namespace:="http://www.sap.com/SBO/SDK/DI"), _
        System.Xml.Serialization.XmlRootAttribute(Namespace:="http://www.sap.com/SBO/SDK/DI", IsNullable:=False)> _
        Public Class Recordset
            
            Private tableField As String
            
            Private rowsField() As RecordsetRow
            
            '''<remarks/>
            Public Property Table() As String
                Get
                    Return Me.tableField
                End Get
                Set
                    Me.tableField = value
                End Set
            End Property
            
            '''<remarks/>
            <System.Xml.Serialization.XmlArrayItemAttribute("Row", IsNullable:=false)> _
            Public Property Rows() As RecordsetRow()
                Get
                    Return Me.rowsField
                End Get
                Set
                    Me.rowsField = value
                End Set
            End Property
        End Class

        <System.SerializableAttribute(), _
        System.ComponentModel.DesignerCategoryAttribute("code"), _
        System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, Namespace:="http://www.sap.com/SBO/SDK/DI")> _
        Public Class RecordsetRow
            
            Private fieldsField() As RecordsetRowField
            
            '''<remarks/>
            <System.Xml.Serialization.XmlArrayItemAttribute("Field", IsNullable:=false)> _
            Public Property Fields() As RecordsetRowField()
                Get
                    Return Me.fieldsField
                End Get
                Set
                    Me.fieldsField = value
                End Set
            End Property

            ''' <summary>
            ''' Matches aliases ignoring case under the invariant culture; Single throws
            ''' InvalidOperationException when no field, or more than one field, has that alias.
            ''' </summary>
            Public Function GetField(fieldName As String) As B1RecordsetStructure.RecordsetRowField
                Return (From f In Fields Where String.Equals(f.Alias, fieldName, StringComparison.InvariantCultureIgnoreCase)).Single
            End Function

        End Class

        <System.SerializableAttribute(), _
        System.ComponentModel.DesignerCategoryAttribute("code"), _
        System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, Namespace:="http://www.sap.com/SBO/SDK/DI")> _
        Public Class RecordsetRowField

            Private aliasField As String

            Private valueField As String

            Public Property [Alias]() As String
                Get
                    Return Me.aliasField
                End Get
                Set
                    Me.aliasField = value
                End Set
            End Property

            Public Property Value() As String
                Get
                    Return Me.valueField
                End Get
                Set
                    Me.valueField = value
                End Set
            End Property

            ''' <summary>
            ''' Parses with "." as the decimal separator whatever the current culture is, e.g.
            ''' "12.50" gives 12.50; Decimal.Parse throws on Nothing or on non-numeric text.
            ''' </summary>
            Public Function GetDecimalValue() As Decimal
                Dim numberFormatInfo As NumberFormatInfo = New NumberFormatInfo()
                numberFormatInfo.NumberDecimalSeparator = "."
                numberFormatInfo.NumberGroupSeparator = ""
                Return Decimal.Parse(Value, numberFormatInfo)
            End Function

            ''' <summary>
            ''' Uses Visual Basic CInt conversion of the text, which throws InvalidCastException
            ''' when the text is not numeric.
            ''' </summary>
            Public Function GetIntValue() As Integer
                Return CInt(Value)
            End Function


            ''' <summary>
            ''' Blank or whitespace-only text means no date and returns Nothing; any other value
            ''' must match yyyyMMdd exactly, and a parse failure is rethrown as ApplicationException
            ''' with the original exception kept as inner exception.
            ''' </summary>
            Public Function GetDateValue() As Date?
                If String.IsNullOrWhiteSpace(Value) Then Return Nothing

                Try
                    Dim realDate As Date = Date.ParseExact(Value, "yyyyMMdd", CultureInfo.InvariantCulture)
                    Return New Date?(realDate)
                Catch ex As Exception
                    Throw New ApplicationException(String.Format("La stringa {0} non è nel formato yyyyMMdd", Value), ex)
                End Try
            End Function


            ''' <summary>
            ''' Parses the same way as GetDateValue, but a blank value falls back to AddOn.NULL_DATE
            ''' instead of Nothing; malformed text still throws.
            ''' </summary>
            Public Function GetDateValueOrSapDefault() As Date
                Dim val = GetDateValue()
                If val.HasValue Then Return val.Value
                Return AddOn.NULL_DATE
            End Function

            ''' <summary>
            ''' With nullIfEmpty set, blank or whitespace-only text comes back as Nothing; otherwise
            ''' the raw text is returned unchanged.
            ''' </summary>
            Public Function GetStringValue(nullIfEmpty As Boolean) As String
                If nullIfEmpty AndAlso String.IsNullOrWhiteSpace(Value) Then Return Nothing
                Return Value
            End Function

        End Class

    End Class

End Namespace
