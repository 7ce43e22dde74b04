Namespace XmlStructure

    ''' <summary>
    ''' One ColumnInfo element of a serialized matrix: the column's UniqueID and Title, with the
    ''' binding and the valid values that MatrixColumnInfoDataBind and MatrixColumnInfoValidValue
    ''' describe.
    ''' </summary>
    <System.SerializableAttribute(),
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)>
    Public Class MatrixColumnInfo

        Public Property UniqueID As String

        Public Property Title As String

        Public Property DataBind As MatrixColumnInfoDataBind

        <System.Xml.Serialization.XmlArrayItemAttribute("ValidValue", IsNullable:=False)>
        Public Property ValidValues As MatrixColumnInfoValidValue()

    End Class

End Namespace
