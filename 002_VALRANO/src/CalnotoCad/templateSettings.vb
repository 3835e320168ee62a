Namespace CalnotoCad

    ''' <summary>
    ''' The settings file of a DXF drawing template (name.dxf.xml beside name.dxf): the size of the
    ''' template's viewport and the units it was drawn in (creationUnits 0 mm, 1 inches, other
    ''' values: drawing units).
    ''' </summary>
    Friend Class templateSettings
        Public creationUnits As Integer
        Public viewportWidth As Double
        Public viewportHeight As Double

        ''' <summary>
        ''' Reads the settings from an XML file whose root (or any element) carries creationUnits,
        ''' viewportWidth and viewportHeight as attributes or as child elements.
        ''' </summary>
        Public Function importFromXML(ByVal FileName As String) As templateSettings
            Dim T As New templateSettings
            Dim Doc As XDocument = XDocument.Load(FileName)
            Dim Inv As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture
            For Each E As XElement In Doc.Descendants()
                For Each Name As String In {"creationUnits", "viewportWidth", "viewportHeight"}
                    Dim V As String = Nothing
                    Dim A As XAttribute = E.Attributes().FirstOrDefault(Function(at) String.Equals(at.Name.LocalName, Name, StringComparison.OrdinalIgnoreCase))
                    If A IsNot Nothing Then
                        V = A.Value
                    ElseIf String.Equals(E.Name.LocalName, Name, StringComparison.OrdinalIgnoreCase) AndAlso Not E.HasElements Then
                        V = E.Value
                    End If
                    If V Is Nothing Then Continue For
                    Dim D As Double
                    If Not Double.TryParse(V.Trim, Globalization.NumberStyles.Float, Inv, D) Then Continue For
                    Select Case Name
                        Case "creationUnits" : T.creationUnits = CInt(D)
                        Case "viewportWidth" : T.viewportWidth = D
                        Case "viewportHeight" : T.viewportHeight = D
                    End Select
                Next
            Next
            Return T
        End Function
    End Class

End Namespace
