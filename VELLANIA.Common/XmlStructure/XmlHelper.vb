' Shared routines that turn values into XML element text independent of the current culture. Each
' SerializeX function formats one value: dates as yyyy-MM-dd, numbers without group separators and
' with "." as the decimal point, and strings escaped for XML. The SerializeElement overloads wrap
' such a value in an element at the given indent, and the compiler picks the overload from the
' value's static type. The Object overload makes the same choice at run time from a Type, so user
' fields of mixed types follow the same rules. Each NumberFormatInfo field is created on first use
' and then reused.
Imports System.Globalization

Namespace XmlStructure

    ''' <summary>Helper per la serializzazione XML.</summary>
    ''' <remarks>Contiene basilari funzioni che gestiscono la serializzazione in base al tipo dato e
    ''' garantiscono la coerenza della formattazione.</remarks>
    Friend Class XmlHelper
        Private Shared NumberFormatInfoInt As NumberFormatInfo
        Private Shared NumberFormatInfoDecimal As NumberFormatInfo
        Private Shared NumberFormatInfoDouble As NumberFormatInfo

        ''' <summary>
        ''' Returns an empty string for Nothing, for the default Date value and for any date that
        ''' AddOn.DateIsNull accepts, so such dates produce an empty element rather than a written
        ''' date.
        ''' </summary>
        Friend Shared Function SerializeDate(ByVal data As Date?) As String
            If data.HasValue Then
                If data.Value = Nothing OrElse AddOn.DateIsNull(data) Then
                    Return ""
                Else
                    Return data.Value.ToString("yyyy-MM-dd")
                End If
            Else
                Return ""
            End If
        End Function

        ''' <summary>
        ''' A new NumberFormatInfo carries invariant defaults, so the sign and digits do not follow
        ''' the current culture; e.g. -1500 becomes "-1500".
        ''' </summary>
        Friend Shared Function SerializeInt(ByVal value As Integer) As String
            If NumberFormatInfoInt Is Nothing Then
                NumberFormatInfoInt = New NumberFormatInfo()
                NumberFormatInfoInt.NumberGroupSeparator = ""
            End If
            Return value.ToString(NumberFormatInfoInt)
        End Function

        ''' <summary>
        ''' The custom format keeps up to twelve decimals and drops trailing zeros, e.g. 1234.50
        ''' becomes "1234.5" and 3 becomes "3"; digits past the twelfth decimal are rounded off.
        ''' </summary>
        Friend Shared Function SerializeDecimal(ByVal value As Decimal) As String
            If NumberFormatInfoDecimal Is Nothing Then
                NumberFormatInfoDecimal = New NumberFormatInfo()
                NumberFormatInfoDecimal.NumberGroupSeparator = ""
                NumberFormatInfoDecimal.NumberDecimalSeparator = "."
            End If
            Return value.ToString("0.############", NumberFormatInfoDecimal)
        End Function

        Friend Shared Function SerializeDouble(ByVal value As Double) As String
            If NumberFormatInfoDouble Is Nothing Then
                NumberFormatInfoDouble = New NumberFormatInfo()
                NumberFormatInfoDouble.NumberGroupSeparator = ""
                NumberFormatInfoDouble.NumberDecimalSeparator = "."
            End If
            Return value.ToString("0.############", NumberFormatInfoDouble)
        End Function

        ''' <summary>
        ''' Removes Chr(31) characters and then escapes &amp;, &lt;, &gt;, quotes and apostrophes,
        ''' e.g. "A&amp;B" becomes "A&amp;amp;B"; value must not be Nothing, which the
        ''' SerializeElement callers check first.
        ''' </summary>
        Friend Shared Function SerializeString(ByVal value As String) As String
            Return Security.SecurityElement.Escape(value.Replace(Chr(31), ""))
        End Function

#Region "Elementi per valore"

        ''' <summary>
        ''' With skipIfNull set, Nothing, empty and whitespace-only text write no element; without
        ''' it, Nothing still writes an empty element pair.
        ''' </summary>
        Friend Shared Sub SerializeElement(ByVal indent As String, ByVal elementName As String, ByVal value As String, ByVal skipIfNull As Boolean, ByVal bld As System.Text.StringBuilder)
            If Not skipIfNull OrElse Not String.IsNullOrWhiteSpace(value) Then
                bld.Append(indent) : bld.Append("<") : bld.Append(elementName) : bld.Append(">")
                If value IsNot Nothing Then bld.Append(SerializeString(value))
                bld.Append("</") : bld.Append(elementName) : bld.AppendLine(">")
            End If
        End Sub

        ''' <summary>
        ''' With skipIfNull cleared, a missing value still writes an empty element; plain Integer
        ''' arguments widen to Integer? and so always have a value.
        ''' </summary>
        Friend Shared Sub SerializeElement(ByVal indent As String, ByVal elementName As String, ByVal value As Nullable(Of Integer), ByVal skipIfNull As Boolean, ByVal bld As System.Text.StringBuilder)
            If Not skipIfNull OrElse value.HasValue Then
                bld.Append(indent) : bld.Append("<") : bld.Append(elementName) : bld.Append(">")
                If value.HasValue Then bld.Append(SerializeInt(value.Value))
                bld.Append("</") : bld.Append(elementName) : bld.AppendLine(">")
            End If
        End Sub

        Friend Shared Sub SerializeElement(ByVal indent As String, ByVal elementName As String, ByVal value As Nullable(Of Decimal), ByVal skipIfNull As Boolean, ByVal bld As System.Text.StringBuilder)
            If Not skipIfNull OrElse value.HasValue Then
                bld.Append(indent) : bld.Append("<") : bld.Append(elementName) : bld.Append(">")
                If value.HasValue Then bld.Append(SerializeDecimal(value.Value))
                bld.Append("</") : bld.Append(elementName) : bld.AppendLine(">")
            End If
        End Sub

        ''' <summary>
        ''' Plain Date arguments widen to Date? and so always have a value here; empty content then
        ''' comes only from SerializeDate.
        ''' </summary>
        Friend Shared Sub SerializeElement(ByVal indent As String, ByVal elementName As String, ByVal value As Nullable(Of Date), ByVal skipIfNull As Boolean, ByVal bld As System.Text.StringBuilder)
            If Not skipIfNull OrElse value.HasValue Then
                bld.Append(indent) : bld.Append("<") : bld.Append(elementName) : bld.Append(">")
                If value.HasValue Then bld.Append(SerializeDate(value.Value))
                bld.Append("</") : bld.Append(elementName) : bld.AppendLine(">")
            End If
        End Sub

#End Region

        ''' <summary>
        ''' Dispatches on the TypeCode of dataType, not of value, so value must convert to that
        ''' type. Only String, DateTime, Decimal and Int32 are handled, and any other type throws
        ''' ApplicationException. When skipIfNull is cleared, a Nothing value still gets through: it
        ''' becomes an empty element for strings and dates and 0 for numbers.
        ''' </summary>
        Friend Shared Sub SerializeElement(ByVal indent As String, ByVal elementName As String, ByVal value As Object, ByVal dataType As Type, ByVal skipIfNull As Boolean, ByVal bld As System.Text.StringBuilder)
            If Not skipIfNull OrElse value IsNot Nothing Then
                Select Case Type.GetTypeCode(dataType)
                    Case TypeCode.String
                        SerializeElement(indent, elementName, CStr(value), skipIfNull, bld)

                    Case TypeCode.DateTime
                        SerializeElement(indent, elementName, CDate(value), skipIfNull, bld)

                    Case TypeCode.Decimal
                        SerializeElement(indent, elementName, CDec(value), skipIfNull, bld)

                    Case TypeCode.Int32
                        SerializeElement(indent, elementName, CInt(value), skipIfNull, bld)

                    Case Else
                        Throw New ApplicationException(String.Format("Tipo {0} non gestito in serializzazione.", dataType.ToString))
                End Select
            End If
        End Sub

    End Class

End Namespace
