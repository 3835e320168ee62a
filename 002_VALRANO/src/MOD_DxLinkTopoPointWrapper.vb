' Shared wrappers pass a TopoPointCollection to DeepExLink's XML utilities. They export it as a
' single-line or regular XML string, the latter optionally without its declaration, and parse such
' a string back into a collection.
Imports DxLink
Imports VALRANO.calnotoCad

Public Class MOD_DxLinkTopoPointWrapper

    Public Shared Function ExportToSingleLineXmlString(ByRef pointCollection As TopoPointCollection) As String
        Return DeepExLink.Utilities.XML.ExportToSingleLineXmlString(pointCollection)

    End Function

    Public Shared Function ExportToXmlString(ByRef pointCollection As TopoPointCollection, omitDeclaration As Boolean) As String
        Return DeepExLink.Utilities.XML.ExportToXMLstring(pointCollection, omitDeclaration)

    End Function

    Public Shared Function ImportFromXml(ByVal xmlString As String) As TopoPointCollection
        Return DeepExLink.Utilities.XML.ImportFromXMLString(Of TopoPointCollection)(xmlString)
    End Function

End Class
