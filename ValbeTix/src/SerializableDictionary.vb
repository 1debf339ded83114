Namespace Global.CSharpLibraries

    ''' <summary>
    ''' A Dictionary that XmlSerializer can write and read: one item element per entry, holding a
    ''' key element and a value element, each serialized by its own type.
    ''' </summary>
    <XmlRoot("dictionary")>
    Public Class SerializableDictionary(Of TKey, TValue)
        Inherits Dictionary(Of TKey, TValue)
        Implements IXmlSerializable

        Public Function GetSchema() As XmlSchema Implements IXmlSerializable.GetSchema
            Return Nothing
        End Function

        Public Sub ReadXml(reader As XmlReader) Implements IXmlSerializable.ReadXml
            Dim keySerializer As New XmlSerializer(GetType(TKey))
            Dim valueSerializer As New XmlSerializer(GetType(TValue))
            Dim boolEmpty As Boolean = reader.IsEmptyElement
            reader.Read()
            If boolEmpty Then Return
            reader.MoveToContent()
            While reader.NodeType <> XmlNodeType.EndElement
                reader.ReadStartElement("item")
                reader.ReadStartElement("key")
                Dim objKey As TKey = CType(keySerializer.Deserialize(reader), TKey)
                reader.ReadEndElement()
                reader.ReadStartElement("value")
                Dim objValue As TValue = CType(valueSerializer.Deserialize(reader), TValue)
                reader.ReadEndElement()
                Me.Add(objKey, objValue)
                reader.ReadEndElement()
                reader.MoveToContent()
            End While
            reader.ReadEndElement()
        End Sub

        Public Sub WriteXml(writer As XmlWriter) Implements IXmlSerializable.WriteXml
            Dim keySerializer As New XmlSerializer(GetType(TKey))
            Dim valueSerializer As New XmlSerializer(GetType(TValue))
            For Each objPair In Me
                writer.WriteStartElement("item")
                writer.WriteStartElement("key")
                keySerializer.Serialize(writer, objPair.Key)
                writer.WriteEndElement()
                writer.WriteStartElement("value")
                valueSerializer.Serialize(writer, objPair.Value)
                writer.WriteEndElement()
                writer.WriteEndElement()
            Next
        End Sub
    End Class
End Namespace
