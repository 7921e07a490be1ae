Imports System.Xml

''' <summary>
''' Base of the list providers: reads an XML document into a DataSet shaped by one of the schemas
''' that ship inside this library (SchemaName.xsd, embedded).
''' </summary>
Public MustInherit Class AbstractDataSetProvider

    Protected Function GetDataSetFromXMLDoc(ByVal xmlDoc As XmlDocument, ByVal schemaName As String) As DataSet
        Dim ds As New DataSet
        Using schema As IO.Stream = GetType(AbstractDataSetProvider).Assembly.GetManifestResourceStream(schemaName & ".xsd")
            ds.ReadXmlSchema(schema)
        End Using
        ' The document's root element must be the schema's DataSet element.
        ds.ReadXml(New XmlNodeReader(xmlDoc), XmlReadMode.IgnoreSchema)
        Return ds
    End Function

End Class
