''' <summary>
''' Soil reinforcement layers (geogrids and geotextiles laid in the ground). Each layer is a line in the
''' soil whose pullout force along its length follows the soil's skin friction, the way a soil nail's does.
''' </summary>
Module MOD_SoilReinforcement

    Public Class SoilReinforcement
        Inherits MOD_SlopeStabl.SoilNail

        ''' <summary>Envelope of the pullout force along each layer of L over the stages in which it is active.</summary>
        Public Overloads Sub Calculate_Envelopes(ByRef L As List(Of SoilReinforcement), ByRef DS As MOD_DesignSectionClass.DesignSection, ByRef MyScratch As MOD_ScratchWriter.ScratchWriter)
            Dim Nails As List(Of MOD_SlopeStabl.SoilNail) = L.Cast(Of MOD_SlopeStabl.SoilNail).ToList
            MyBase.Calculate_Envelopes(Nails, DS, MyScratch)
        End Sub

        Public Overloads Sub SetInitialGlobalEnvelopes(ByRef L As List(Of SoilReinforcement))
            Dim Nails As List(Of MOD_SlopeStabl.SoilNail) = L.Cast(Of MOD_SlopeStabl.SoilNail).ToList
            MyBase.SetInitialGlobalEnvelopes(Nails)
        End Sub
    End Class

    ''' <summary>Sets the skin friction along every reinforcement layer of DS in every stage, with the soil code Code.</summary>
    Public Sub SoilrEINF_SetElementsAll(ByRef DS As MOD_DesignSectionClass.DesignSection, ByRef Code As MOD_SoilCodes.General_SoilCode, ByVal CodeCounter As Integer)
        Dim P3 As MOD_3D_Project.Project3D_Deep = MOD_3D_Project.Project3D
        If DS.SoilReinforcements.Count = 0 Then Exit Sub
        Dim MyB As MOD_BoringClass.Boring = P3.Borings(DS.BoringIndex)
        For Each R As SoilReinforcement In DS.SoilReinforcements
            For MyN As Integer = 0 To DS.GetNumberOfStages
                R.SetNailSkinFrictionsAtEachNode(MyN, DS, MyB, P3.Soils, Code, DS.UseCustomLineMode, False, P3.Tiebacks, P3)
            Next
        Next
    End Sub

End Module
