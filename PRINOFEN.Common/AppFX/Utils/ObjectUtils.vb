' Deep-copies objects by serializing them and reading them back, using the binary formatter, the
' XML serializer or Json.NET, and wraps Json.NET for writing files, building strings and parsing
' them. JsonDiff serializes both objects compactly through JsonSerialize and hands the two strings
' to JsonDiffPatch. JsonSerializeOnlyValueTypesAndStringsProps plugs the nested
' CustomContractResolver into Json.NET so that properties whose type is neither a value type nor
' String are left out. None of the methods keeps state between calls.
Option Strict On
Option Explicit On

Imports System.IO
Imports System.Reflection
Imports System.Runtime.Serialization.Formatters.Binary
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Serialization

Namespace AppFX.Utils
Public Class ObjectUtils
    Public Shared Function BinaryDeepClone(Of T)(ByVal [source] As T) As T
        ' The type check runs before the null test, so a null argument of a type not marked
        ' serializable still throws instead of returning Nothing.
        If Not GetType(T).IsSerializable Then Throw New ArgumentException("The type must be serializable.", "source")

        ' Don't serialize a null object, simply return the default for that object
        If Object.ReferenceEquals([source], Nothing) Then Return Nothing
        Dim formatter As System.Runtime.Serialization.IFormatter = New BinaryFormatter()
        Dim memStream As Stream = New MemoryStream()

        Using memStream
            formatter.Serialize(memStream, [source])
            ' Serialize leaves the position at the end of the stream, so without rewinding
            ' Deserialize would find no data to read.
            memStream.Seek(0, SeekOrigin.Begin)
            Return CType(formatter.Deserialize(memStream), T)
        End Using
    End Function

    Public Shared Function XmlDeepClone(Of T)(ByVal obj As T) As T
        Using ms As New MemoryStream()
            Dim serializer As New System.Xml.Serialization.XmlSerializer(GetType(T))
            serializer.Serialize(ms, obj) ' Serialize the object
            ms.Position = 0 ' Reset stream position
            Return CType(serializer.Deserialize(ms), T) ' Deserialize to create a deep copy
        End Using
    End Function

    Public Shared Function JsonDeepClone(Of T)(ByVal obj As T) As T
        ' Only the members Json.NET writes by default survive the round trip, so anything it skips
        ' comes back at its default value in the copy.
        Return JsonConvert.DeserializeObject(Of T)(JsonConvert.SerializeObject(obj))
    End Function

    Public Shared Sub JsonSerialize(Of T)(ByVal obj As T, ByVal path As String)
        Dim serializer = New JsonSerializer()
        ' The date converter and the null-skip setting belong to serializer, which writes the
        ' file: null members are omitted and dates are written in JavaScript Date form.
        serializer.Converters.Add(New Newtonsoft.Json.Converters.JavaScriptDateTimeConverter())
        serializer.NullValueHandling = NullValueHandling.Ignore
        Dim json As String = JsonConvert.SerializeObject(obj)

        Using sw As New StreamWriter(path)

            Using writer As JsonWriter = New JsonTextWriter(sw)
                serializer.Serialize(writer, obj)
            End Using
        End Using
    End Sub

    Public Shared Function JsonSerialize(Of T)(ByVal obj As T, ByVal formattingIndented As Boolean) As String
        Return JsonConvert.SerializeObject(obj, New JsonSerializerSettings() With {
         .Formatting = If(formattingIndented,
            Formatting.Indented,
            Newtonsoft.Json.Formatting.None)
        })
    End Function

    Public Shared Function JsonDeserialize(Of T)(ByVal value As String) As T
        Return JsonConvert.DeserializeObject(Of T)(value)
    End Function


    Public Shared Function JsonDiff(Of T)(ByVal oldObj As T, ByVal newObj As T) As String
        Dim oldJson As String = JsonSerialize(Of T)(oldObj, False)
        Dim newJson As String = JsonSerialize(Of T)(newObj, False)
        Return JsonDiff(oldJson, newJson)
    End Function

    Public Shared Function JsonDiff(ByVal oldJson As String, ByVal newJson As String) As String
        Dim jdp As New JsonDiffPatchDotNet.JsonDiffPatch()
        Return jdp.Diff(oldJson, newJson)
    End Function

    Public Shared Function JsonSerializeOnlyValueTypesAndStringsProps(Of T)(ByVal obj As T) As String
        ' The resolver is built from GetType(T), the declared type, so the exclusion list holds
        ' only names of properties declared on T or inherited by it.
        Return JsonConvert.SerializeObject(obj, New JsonSerializerSettings() With {
                        .ContractResolver = GetCustomContractResolver(GetType(T)),
                        .Formatting = Formatting.Indented
                    })
    End Function

    Private Shared Function GetCustomContractResolver(ByVal objType As Type) _
         As CustomContractResolver

        Return New CustomContractResolver(objType)
    End Function

    ''' <summary>
    ''' Filters the property list Json.NET builds for a type, dropping entries whose name matches a
    ''' reference-type property of the type passed to the constructor.
    ''' </summary>
    Private Class CustomContractResolver
        Inherits DefaultContractResolver

        Private _MyType As Type

        Friend Sub New(objType As Type)
            _MyType = objType
        End Sub

        Protected Overrides Function CreateProperties(objectType As Type,
                                                      memberSerialization As MemberSerialization) As IList(Of JsonProperty)

            Dim listProperties = MyBase.CreateProperties(objectType, memberSerialization)

            ' Names of _MyType's public properties whose type is neither a value type nor String,
            ' e.g. a List or a class-typed property is excluded, while Integer? stays because
            ' Nullable is a value type.
            Dim listExclude = _MyType.GetProperties() _
                                    .Where(Function(f)
                                               Return Not f.PropertyType.IsValueType _
                                                   AndAlso Not f.PropertyType Is GetType(String)
                                           End Function) _
                                    .Select(Function(g)
                                                Return g.Name
                                            End Function) _
                                    .ToList()

            ' Matching uses PropertyName, the JSON name, so a property renamed with a JsonProperty
            ' attribute is compared under its JSON name, not its CLR name.
            Return listProperties.Where(Function(f) Not listExclude.Contains(f.PropertyName)).ToList()

        End Function


    End Class
End Class
End Namespace
