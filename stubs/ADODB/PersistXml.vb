' Part of the ADODB stand-in: reads and writes recordsets in ADO's XML persistence format
' (the rowset schema with its field types, then the rows; a missing attribute is a null).
Imports System.Globalization

Friend Module PersistXml
    Private ReadOnly S As XNamespace = "uuid:BDC6E3F0-6DA3-11d1-A2A3-00AA00C14882"
    Private ReadOnly DT As XNamespace = "uuid:C2F41010-65B3-11d1-A29F-00AA00C14882"
    Private ReadOnly RS As XNamespace = "urn:schemas-microsoft-com:rowset"
    Private ReadOnly Z As XNamespace = "#RowsetSchema"

    ''' <summary>
    ''' The field types of the format, with the type that each one reads as; a column with no
    ''' type is a string.
    ''' </summary>
    Private ReadOnly Types As New Dictionary(Of String, Type) From {
        {"string", GetType(String)}, {"int", GetType(Integer)}, {"i4", GetType(Integer)}, {"i2", GetType(Short)},
        {"ui1", GetType(Byte)}, {"i8", GetType(Long)}, {"float", GetType(Double)}, {"r8", GetType(Double)},
        {"r4", GetType(Single)}, {"number", GetType(Decimal)}, {"boolean", GetType(Boolean)},
        {"dateTime", GetType(Date)}, {"date", GetType(Date)}, {"bin.hex", GetType(Byte())}, {"uuid", GetType(String)}}

    Function Read(fileName As String) As RowSet
        Dim root = XDocument.Load(fileName).Root
        Dim data As New RowSet
        For Each attribute In root.Descendants(S + "AttributeType")
            Dim datatype = If(attribute.Element(S + "datatype"), attribute)
            Dim typeName = If(CStr(datatype.Attribute(DT + "type")), "string")
            data.Columns.Add(New Column With {
                .XmlName = CStr(attribute.Attribute("name")),
                .Name = If(CStr(attribute.Attribute(RS + "name")), CStr(attribute.Attribute("name"))),
                .Type = If(Types.ContainsKey(typeName), Types(typeName), GetType(String)),
                .XmlSchema = attribute})
        Next
        For Each element In root.Element(RS + "data").Descendants(Z + "row")
            Dim values = data.Columns.Select(Function(c) ParseValue(CStr(element.Attribute(c.XmlName)), c.Type)).ToArray()
            data.Rows.Add(New Row With {.Values = values})
        Next
        Return data
    End Function

    Private Function ParseValue(text As String, type As Type) As Object
        If text Is Nothing Then Return DBNull.Value
        If type Is GetType(Boolean) Then Return text = "1" OrElse text = "-1" OrElse text.Equals("true", StringComparison.OrdinalIgnoreCase)
        If type Is GetType(Date) Then Return Date.Parse(text, CultureInfo.InvariantCulture, DateTimeStyles.RoundtripKind)
        If type Is GetType(Byte()) Then Return Enumerable.Range(0, text.Length \ 2).Select(Function(i) Convert.ToByte(text.Substring(i * 2, 2), 16)).ToArray()
        Return Convert.ChangeType(text, type, CultureInfo.InvariantCulture)
    End Function

    Private Function FormatValue(value As Object) As String
        If TypeOf value Is Boolean Then Return If(CBool(value), "1", "0")
        If TypeOf value Is Date Then Return CDate(value).ToString("yyyy-MM-ddTHH:mm:ss", CultureInfo.InvariantCulture)
        If TypeOf value Is Byte() Then Return String.Concat(CType(value, Byte()).Select(Function(b) b.ToString("x2")))
        If TypeOf value Is Double Then Return CDbl(value).ToString("R", CultureInfo.InvariantCulture)
        Return Convert.ToString(value, CultureInfo.InvariantCulture)
    End Function

    Sub Write(fileName As String, columns As List(Of Column), rows As IEnumerable(Of Row))
        Dim elementType = New XElement(S + "ElementType", New XAttribute("name", "row"), New XAttribute("content", "eltOnly"))
        For i = 0 To columns.Count - 1
            Dim column = columns(i)
            If column.XmlSchema Is Nothing Then
                column.XmlName = column.Name
                column.XmlSchema = New XElement(S + "AttributeType", New XAttribute("name", column.Name), New XAttribute(RS + "number", i + 1),
                                                New XElement(S + "datatype", New XAttribute(DT + "type", Types.First(Function(t) t.Value Is column.Type).Key)))
            End If
            elementType.Add(column.XmlSchema)
        Next
        elementType.Add(New XElement(S + "extends", New XAttribute("type", "rs:rowbase")))
        Dim data = New XElement(RS + "data")
        ' Every row is written as a plain z:row with no record of pending changes, whereas ADO's
        ' persisted XML marks rows that await a batch update in rs:insert, rs:update and rs:delete
        ' elements.
        For Each row In rows
            data.Add(New XElement(Z + "row", columns.Select(Function(c, i) If(IsDBNull(row.Values(i)), Nothing, New XAttribute(c.XmlName, FormatValue(row.Values(i)))))))
        Next
        Dim root = New XElement("xml",
                                New XAttribute(XNamespace.Xmlns + "s", S.NamespaceName), New XAttribute(XNamespace.Xmlns + "dt", DT.NamespaceName),
                                New XAttribute(XNamespace.Xmlns + "rs", RS.NamespaceName), New XAttribute(XNamespace.Xmlns + "z", Z.NamespaceName),
                                New XElement(S + "Schema", New XAttribute("id", "RowsetSchema"), elementType), data)
        Using writer = Xml.XmlWriter.Create(fileName, New Xml.XmlWriterSettings With {.OmitXmlDeclaration = True, .Indent = True, .Encoding = New Text.UTF8Encoding(False)})
            root.WriteTo(writer)
        End Using
    End Sub
End Module
