' Turns each support element of the design section DS into a finite-element support and appends it
' to this interactor's SupportElements list, in the order DS lists them. Tiebacks, raker struts,
' slabs and embedded pile rows each take their stiffness from DS, the project tables or the pile.
' Each new element is tagged with its source element's tag, and most are also given a mesh
' refinement. Each connection point is then added as a mesh point on the first Supports entry and
' the first SupportElements entry whose tag matches the connection tag, ignoring case. That search
' covers only elements already in the list, so a support connected to another support element
' finds it only if that element comes earlier in DS.SupportElements.
Imports MOD_SupportElement
Imports MOD_DesignSectionClass
Imports MOD_Lsection
Imports MOD_AnchorProjectCls
Imports MOD_Supports
Imports VALRANO.GEOMETRY_BASICS

Partial Class systematicInteractor


    ''' <summary>
    ''' Does nothing when DS.SupportElements is Nothing. Existing entries in Me.SupportElements are
    ''' kept and new ones are appended after them. Frames and unknown Type values add nothing, so
    ''' the list can grow by fewer entries than DS holds.
    ''' </summary>
    Public Sub addSupportsElements()

        If Not IsNothing(DS.SupportElements) Then
            Dim mySectionXYZ As FEsurfaces = Me.CalculateTopSurface
            For Each supp In DS.SupportElements

                ' Copies the element's spacing onto its support record before that record is
                ' passed to the stiffness lookups below.
                supp.MySupport.S = supp.S
                If supp.Type = 0 Then 'tiebacks

                    ' The grout call receives groutD and groutEA while they are still 0, and they
                    ' stay 0 unless that call sets them.
                    Dim E As Double = DS.GetTiebackEA(supp.MySupport, True, Project3D.Tiebacks, Project3D.RebarSteel)
                    Dim groutD As Double, groutEA As Double
                    DS.GetTiebackEAgrout(supp.MySupport, groutD, groutEA, True, Project3D.Tiebacks, Project3D.Concrete)

                    Dim Xm As Double = supp.x1
                    Dim Zm As Double = supp.z1


                    ' Every tunnel in the list receives the head point, not just the one the
                    ' tieback connects to.
                    If DesignSectionTagManager.ItemTypeFromTag(supp.ConnectStartItemTag) = enum_AllItems.tunnel Then
                        For i = 0 To tunnels.Count - 1
                            tunnels(i).adjustPointOnExLining(Xm, Zm)
                        Next

                    End If


                    ' The angle is in degrees, and both points lie behind the head along that
                    ' direction. For example, with the head at (0,0), Angle 30, Lfree 10 and Lfix
                    ' 5, the free end is at (-8.66,-5) and the fixed end is at (-12.99,-7.5).
                    Dim X1 = Xm - supp.Lfree * Math.Cos(supp.Angle / 360 * 2 * Math.PI)
                    Dim Z1 = Zm - supp.Lfree * Math.Sin(supp.Angle / 360 * 2 * Math.PI)

                    Dim X2 = Xm - (supp.Lfree + supp.Lfix) * Math.Cos(supp.Angle / 360 * 2 * Math.PI)
                    Dim Z2 = Zm - (supp.Lfree + supp.Lfix) * Math.Sin(supp.Angle / 360 * 2 * Math.PI)
                    ' groutEA + E / groutD is Double division, so a groutD of 0 gives Infinity or NaN rather
                    ' than an exception.
                    Me.SupportElements.Add(New FEtiedown(Xm, Zm, X1, Z1, X2, Z2, E, 1, groutD, groutEA + E / groutD, supp.MySupport.IsPrestressed, supp.MySupport.Prestress, supp.S, supp.ConnectStartItemTag, supp.ConnectionTypeStart))
                    ' The element just added is always the last one, so Count - 1 addresses it.
                    SupportElements(SupportElements.Count - 1).addTAG(supp.Tag)
                    ' Tiebacks use a fixed refinement of 3, while slabs and pile rows use half of
                    ' meshComp.
                    SupportElements(SupportElements.Count - 1).createMeshRefinement(3)

                    ' Only the first Supports entry whose tag matches, ignoring case, receives the
                    ' head as a slab mesh point.
                    For i = 0 To Supports.Count - 1
                        If Supports(i).tag.ToUpper = supp.ConnectStartItemTag.ToUpper Then
                            Supports(i).addMeshpointOnSlab(Xm, Zm)
                            Exit For
                        End If
                    Next

                    ' The search also includes the tieback just added, so a tieback whose own tag
                    ' equals its start tag would receive its own head point.
                    For i = 0 To SupportElements.Count - 1
                        If SupportElements(i).tag.ToUpper = supp.ConnectStartItemTag.ToUpper Then
                            SupportElements(i).addMeshpoint(Xm, Zm)
                            Exit For
                        End If
                    Next


                ElseIf supp.Type = 1 Then 'Raker struts

                    ' Both connection types must be above -1 before the strut is built from the
                    ' start point to the end point.
                    If supp.ConnectionTypeStart > -1 And supp.ConnectionTypeEnd > -1 Then

                        Dim EA = DS.GetStrutRakerEA(supp.MySupport, True, Project3D.Struts, Project3D.Steel)
                        Dim EI = DS.GetStrutRakerEI(supp.MySupport, True, Project3D.Struts, Project3D.Steel)
                        ' The third stiffness argument is the ratio EI / EA. For example, EI 2000
                        ' and EA 1000000 give 0.002.
                        Me.SupportElements.Add(New FEcollumn(supp.x1, supp.z1, supp.x2, supp.z2, EA, 1, EI / EA, supp.ConnectStartItemTag, supp.ConnectEndItemTag))

                        SupportElements(SupportElements.Count - 1).addTAG(supp.Tag)

                        For i = 0 To Supports.Count - 1
                            If Supports(i).tag.ToUpper = supp.ConnectStartItemTag.ToUpper Then
                                Supports(i).addMeshpointOnSlab(supp.x1, supp.z1)
                                Exit For
                            End If
                        Next

                        For i = 0 To SupportElements.Count - 1
                            If SupportElements(i).tag.ToUpper = supp.ConnectStartItemTag.ToUpper Then
                                SupportElements(i).addMeshpoint(supp.x1, supp.z1)
                                Exit For
                            End If
                        Next


                        For i = 0 To Supports.Count - 1
                            If Supports(i).tag.ToUpper = supp.ConnectEndItemTag.ToUpper Then
                                Supports(i).addMeshpointOnSlab(supp.x2, supp.z2)
                                Exit For
                            End If
                        Next

                        For i = 0 To SupportElements.Count - 1
                            If SupportElements(i).tag.ToUpper = supp.ConnectEndItemTag.ToUpper Then
                                SupportElements(i).addMeshpoint(supp.x2, supp.z2)
                                Exit For
                            End If
                        Next

                    Else

                        ' A blank element still carries the tag, so tag searches made later in
                        ' this loop can find an entry for this strut.
                        MsgBox("column support element not connected in both ends. column will be ommited from the analysis!")
                        Me.SupportElements.Add(New FE_support_element())
                        SupportElements(SupportElements.Count - 1).addTAG(supp.Tag)

                    End If

                ElseIf supp.Type = 2 Then 'slab

                    Dim slabEI As Double = SLAB_SUPPORT_EI(supp.MySupport, Project3D.Slabs(supp.MySupport.Index), DS.MyInfo, True)
                    Dim slabEA As Double = SLAB_SUPPORT_EA(supp.MySupport, Project3D.Slabs(supp.MySupport.Index), DS.MyInfo)
                    ' delta is the slab width per spacing. For example, W 1 and S 4 give 0.25, and
                    ' an S of 0 gives Infinity.
                    Dim delta As Double = Project3D.Slabs(supp.MySupport.Index).W / supp.S

                    ' Both slab element types receive the same arguments; FEsimulateAsbase only
                    ' decides which of them is built.
                    If supp.MySupport.FEsimulateAsbase Then
                        SupportElements.Add(New FEsupportbaseslab(supp.x1, supp.z1, supp.x2, supp.z2, 1, slabEA, slabEI, supp.ConnectStartItemTag, supp.ConnectEndItemTag, supp.MySupport.wL, delta, supp.MySupport.MomentEffective, supp.MySupport.ReleaseSlabVerticalEnds, supp.MySupport.ReleaseEndReaction))

                    Else

                        SupportElements.Add(New FEsupportslab(supp.x1, supp.z1, supp.x2, supp.z2, 1, slabEA, slabEI, supp.ConnectStartItemTag, supp.ConnectEndItemTag, supp.MySupport.wL, delta, supp.MySupport.MomentEffective, supp.MySupport.ReleaseSlabVerticalEnds, supp.MySupport.ReleaseEndReaction))
                    End If

                    SupportElements(SupportElements.Count - 1).addTAG(supp.Tag)
                    SupportElements(SupportElements.Count - 1).createMeshRefinement(meshComp / 2)

                    For i = 0 To Supports.Count - 1
                        If Supports(i).tag.ToUpper = supp.ConnectStartItemTag.ToUpper Then
                            Supports(i).addMeshpointOnSlab(supp.x1, supp.z1)
                            Exit For
                        End If
                    Next

                    For i = 0 To SupportElements.Count - 1
                        If SupportElements(i).tag.ToUpper = supp.ConnectStartItemTag.ToUpper Then
                            SupportElements(i).addMeshpoint(supp.x1, supp.z1)
                            Exit For
                        End If
                    Next

                    For i = 0 To Supports.Count - 1
                        If Supports(i).tag.ToUpper = supp.ConnectEndItemTag.ToUpper Then
                            Supports(i).addMeshpointOnSlab(supp.x2, supp.z2)
                            Exit For
                        End If
                    Next

                    For i = 0 To SupportElements.Count - 1
                        If SupportElements(i).tag.ToUpper = supp.ConnectEndItemTag.ToUpper Then
                            SupportElements(i).addMeshpoint(supp.x2, supp.z2)
                            Exit For
                        End If
                    Next

                ElseIf supp.Type = 3 Then 'frames
                    ' Frames are skipped without adding a placeholder, so list positions do not
                    ' line up with DS.SupportElements.
                    Continue For
                ElseIf supp.Type = 4 Then 'embeded pile rows

                    ' Only a connected pile row passes its start tag and registers its start point
                    ' as a mesh point; its end point is never registered.
                    If supp.ConnectionTypeStart > -1 Then

                        Dim EI(), EA(), DEPTH(), Wc() As Double
                        Dim ANC As List(Of Lsection)
                        supp.MyPile.Pile.getembededpilerow_Properties(EI, EA, DEPTH, Wc, ANC, Project3D.HelicalAnchors, Project3D.NonHelicalSections, Project3D.GeneralInfo, Project3D)

                        Me.SupportElements.Add(New FEembededpilerow(supp.x1, supp.z1, supp.x2, supp.z2, supp.S, EI, EA, DEPTH, Wc, ANC, supp.MyPile.PileIsFixed, supp.ConnectStartItemTag))
                        SupportElements(SupportElements.Count - 1).addTAG(supp.Tag)
                        SupportElements(SupportElements.Count - 1).createMeshRefinement(meshComp / 2)

                        For i = 0 To Supports.Count - 1
                            If Supports(i).tag.ToUpper = supp.ConnectStartItemTag.ToUpper Then
                                Supports(i).addMeshpointOnSlab(supp.x1, supp.z1)
                                Exit For
                            End If
                        Next

                        For i = 0 To SupportElements.Count - 1
                            If SupportElements(i).tag.ToUpper = supp.ConnectStartItemTag.ToUpper Then
                                SupportElements(i).addMeshpoint(supp.x1, supp.z1)
                                Exit For
                            End If
                        Next

                    Else 'not connected on systematic 

                        Dim EI(), EA(), DEPTH(), Wc() As Double
                        Dim ANC As List(Of Lsection)
                        supp.MyPile.Pile.getembededpilerow_Properties(EI, EA, DEPTH, Wc, ANC, Project3D.HelicalAnchors, Project3D.NonHelicalSections, Project3D.GeneralInfo, Project3D)

                        ' With an empty connect tag and no mesh-point search, this pile row stands
                        ' alone in the model.
                        Me.SupportElements.Add(New FEembededpilerow(supp.x1, supp.z1, supp.x2, supp.z2, supp.S, EI, EA, DEPTH, Wc, ANC, supp.MyPile.PileIsFixed, ""))
                        SupportElements(SupportElements.Count - 1).addTAG(supp.Tag)
                        SupportElements(SupportElements.Count - 1).createMeshRefinement(meshComp / 2)


                    End If

                End If

            Next
        End If

    End Sub

End Class
