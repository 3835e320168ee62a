Imports System.Xml
Imports VALRANO

Public Class XmlTests

    ' Job: saving and reopening a project. Perimeters and bracing lines of the 3D model are written
    ' to XML by the program's own writers and read back by its readers; every value comes back.
    <Fact>
    Public Sub ProjectModelSurvivesXmlRoundTrip()
        Dim Pers As New List(Of MOD_Perimeters3D.Perimeter3D)
        Pers.Add(New MOD_Perimeters3D.Perimeter3D With {.Name = "Pit", .N1 = {0, 3, 7}, .OFF = {0.0, 1.0 / 3.0, -2.75E-7}, .IsVAR = {False, True, False}, .IsOpen = False})
        Pers.Add(New MOD_Perimeters3D.Perimeter3D With {.Name = "Trench", .N1 = {4}, .OFF = {12.5}, .IsVAR = {True}, .IsOpen = True})

        Dim BL As New MOD_BracingLine3D.BracingLine3D With {.Name = "BL-1", .Tag = "BL_7", .POS = 2}
        BL.PT.Add(New MOD_Draw2DPlan.NODE With {.Name = "a", .Index = 1, .X = 0, .Y = 0, .Z = 101.3})
        BL.PT.Add(New MOD_Draw2DPlan.NODE With {.Name = "b", .Index = 2, .X = 14.125, .Y = 0, .Z = 99.0 + 1.0 / 7.0, .IsSurface = True})
        BL.PTdraw.Add(New MOD_Draw2DPlan.NODE With {.Name = "c", .X = 512345.678, .Y = 4201234.5, .Z = -3.2})
        BL.PTref = New MOD_Draw2DPlan.NODE With {.Name = "ref", .X = -1.5, .Y = 2.25, .Z = 0.1}
        Dim BLs As New List(Of MOD_BracingLine3D.BracingLine3D) From {BL}

        Dim sb As New Text.StringBuilder
        Using w = XmlWriter.Create(sb, New XmlWriterSettings With {.Indent = True})
            w.WriteStartElement("Project")
            MOD_Perimeters3D.Perimeter3D.WritePerimeters3Dtoxml(w, "Perimeters3D", "list", Pers)
            MOD_BracingLine3D.BracingLine3D.WriteXMLlist(w, "BracingLines", "list", BLs)
            w.WriteEndElement()
        End Using

        Dim doc As New XmlDocument
        doc.LoadXml(sb.ToString)
        Dim Pers2 As List(Of MOD_Perimeters3D.Perimeter3D) = Nothing
        Dim BLs2 As List(Of MOD_BracingLine3D.BracingLine3D) = Nothing
        For Each n As XmlNode In doc.DocumentElement.ChildNodes
            Select Case n.LocalName
                Case "Perimeters3D" : MOD_Perimeters3D.Perimeter3D.ReadPerimeters3Dxml(n.ChildNodes, Pers2)
                Case "BracingLines" : MOD_BracingLine3D.BracingLine3D.ReadXMLlist(n.ChildNodes, BLs2)
            End Select
        Next

        Assert.Equal(2, Pers2.Count)
        For i = 0 To 1
            Assert.Equal(Pers(i).Name, Pers2(i).Name)
            Assert.Equal(Pers(i).N1, Pers2(i).N1)
            Assert.Equal(Pers(i).OFF, Pers2(i).OFF)        ' exact: no digits lost
            Assert.Equal(Pers(i).IsVAR, Pers2(i).IsVAR)
            Assert.Equal(Pers(i).IsOpen, Pers2(i).IsOpen)
        Next

        Assert.Single(BLs2)
        Dim B2 = BLs2(0)
        Assert.Equal("BL-1", B2.Name) : Assert.Equal("BL_7", B2.Tag) : Assert.Equal(2, B2.POS)
        Assert.Equal(BL.PT, B2.PT)                      ' names, indexes, X, Y, Z and flags
        Assert.Equal(BL.PTdraw(0).X, B2.PTdraw(0).X) : Assert.Equal(BL.PTdraw(0).Y, B2.PTdraw(0).Y) : Assert.Equal(BL.PTdraw(0).Z, B2.PTdraw(0).Z)
        Assert.Equal(BL.PTref.X, B2.PTref.X) : Assert.Equal(BL.PTref.Y, B2.PTref.Y) : Assert.Equal(BL.PTref.Z, B2.PTref.Z)
        Assert.Equal("ref", B2.PTref.Name)
    End Sub

    ' An array that was never set is saved empty and reads back as no array, as before saving.
    <Fact>
    Public Sub UnsetArraysReadBackAsNothing()
        Dim P As New MOD_Perimeters3D.Perimeter3D With {.Name = "Empty"}
        Dim sb As New Text.StringBuilder
        Using w = XmlWriter.Create(sb)
            MOD_Perimeters3D.Perimeter3D.WritePerimeter3Dtoxml(w, "Perimeter3d", "0", P)
        End Using
        Dim doc As New XmlDocument
        doc.LoadXml(sb.ToString)
        Dim P2 As New MOD_Perimeters3D.Perimeter3D With {.N1 = {9}, .OFF = {9.0}, .IsVAR = {True}}
        MOD_Perimeters3D.Perimeter3D.ReadPerimeter3Dxml(doc.DocumentElement.ChildNodes, P2)
        Assert.Null(P2.N1) : Assert.Null(P2.OFF) : Assert.Null(P2.IsVAR)
        Assert.Equal("Empty", P2.Name)
    End Sub

End Class
