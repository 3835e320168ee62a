' Loads a strut's saved settings from XML, decides whether the strut is active at a given stage,
' and computes its axial stiffness and its depth below ground level, all from data held in the
' shared Project3D_Deep model. Strut3DD.ReadXML passes nested elements on to
' HYDstrutComponent.ReadXMLlist, StrutLengthPoint.ReadXMLlist and Support.ReadXML, so the child
' lists are rebuilt inside the strut. SupportIsActive and GetDepthFromGround follow the same chain
' from the strut through wale segment and wall perimeter to design section. HYDstrutComponent
' stores one piece of a hydraulic strut and can be written to and read from XML or delimited text.
Imports VALRANO.Limit
Imports Newtonsoft.Json
Imports VALRANO.MOD_3D_Project
Imports VALRANO.Support
Imports VALRANO.ModSupportsNew
Imports VALRANO.MOD_GuidBasedPartitioning
Imports VALRANO.MOD_StructuresCatalog_Nuovo
Imports VALRANO.MOD_LoadCombination.StructuralCombination
Imports VALRANO.MOD_ComputationalNode2D

Partial Module MOD_Struts3D


#Region "Classes"

    Partial Public Class Strut3DD



        ''' <summary>
        ''' Each known element's InnerText is assigned through Visual Basic's implicit conversion,
        ''' so malformed numeric or boolean text throws here. Unknown elements are ignored, and
        ''' fields with no element keep their current values.
        ''' </summary>
        Public Sub ReadXML(ByRef wn1 As Xml.XmlNodeList)
            For Each xRowNode As Xml.XmlNode In wn1
                Select Case xRowNode.LocalName
                    Case "Name"
                        Name = xRowNode.InnerText
                    Case "SP_Index"
                        SP_Index = xRowNode.InnerText
                    Case "StrutSectionType"
                        StrutSectionType = xRowNode.InnerText
                    Case "IsConcrete"
                        IsConcrete = xRowNode.InnerText
                    Case "HYDstrutComponents"
                        ' ReadXMLlist clears HYDcomponents first, so saved components replace the
                        ' existing ones instead of being added to them.
                        HYDstrutComponent.ReadXMLlist(xRowNode.ChildNodes, HYDcomponents)
                    Case "N1"
                        N1 = xRowNode.InnerText
                    Case "UseWaleN1"
                        UseWaleN1 = xRowNode.InnerText
                    Case "WL1_Index"
                        WL1_Index = xRowNode.InnerText
                    Case "OFFset1"
                        OFFset1 = xRowNode.InnerText
                    Case "N2"
                        N2 = xRowNode.InnerText
                    Case "UseWaleN2"
                        UseWaleN2 = xRowNode.InnerText
                    Case "WL2_Index"
                        WL2_Index = xRowNode.InnerText
                    Case "OFFset2"
                        OFFset2 = xRowNode.InnerText
                    Case "UserActive"
                        UserActive = xRowNode.InnerText
                    Case "IsActive"
                        ReadBooleanArrayFromXML(xRowNode, IsActive)
                    Case "GenMultiple"
                        GenMultiple = xRowNode.InnerText
                    Case "S"
                        S = xRowNode.InnerText
                    Case "GENERALTYPE"
                        GENERALTYPE = xRowNode.InnerText
                    Case "AngleZ"
                        AngleZ = xRowNode.InnerText
                    Case "AngleXY"
                        AngleXY = xRowNode.InnerText
                    Case "UseCustomL"
                        UseCustomL = xRowNode.InnerText
                    Case "Luser"
                        Luser = xRowNode.InnerText
                    Case "MySupport"
                        ' A Support is created only when none exists, so an existing instance is
                        ' updated in place.
                        If (MySupport Is Nothing) Then MySupport = New Support
                        MySupport.ReadXML(xRowNode.ChildNodes)
                    Case "LengthPTS"
                        StrutLengthPoint.ReadXMLlist(xRowNode.ChildNodes, LengthPTS)
                    Case "Tag"
                        Tag = xRowNode.InnerText
                    Case "AttachedStartPlateTag"
                        AttachedStartPlateTag = xRowNode.InnerText
                    Case "AttachedEndPlateTag"
                        AttachedEndPlateTag = xRowNode.InnerText
                    Case "EndConnectionItemTag"
                        EndConnectionItemTag = xRowNode.InnerText
                    Case "OffsetFromEnd"
                        OffsetFromEnd = xRowNode.InnerText
                    Case "TimeLineActiveState"
                        TimeLineActiveState = xRowNode.InnerText
                End Select
            Next
        End Sub


        ''' <summary>
        ''' Any exception, such as an out-of-range wale, perimeter or support index, is swallowed
        ''' and the result stays False. Each stage lookup clamps MyN to the array's upper bound, so
        ''' later stages reuse the last entry: MyN=7 with an upper bound of 4 reads element 4.
        ''' </summary>
        Public Function SupportIsActive(ByVal [MyN] As Integer, ByRef WP As List(Of WallPerimeter), ByRef WL As List(Of WaleSegment), ByRef DS() As DesignSection) As Boolean
            Dim RET As Boolean = False
            Dim i As Integer
            Dim myIndDes As Integer
            Dim MyspIndDes As Integer


            Try
                If Not MOD_3D_Project.Project3D_Deep.Show_Struts3D_TimeLine Then

                    ' A strut with UserActive off that is attached to a wale at N1 takes its
                    ' activation from that wale rather than from its own IsActive array.
                    If Me.UserActive = False And UseWaleN1 Then

                        If Not DS Is Nothing Then

                            ' The design section is found through the chain strut, then wale
                            ' segment, then wall perimeter, then DS_Index.
                            myIndDes = WP(WL(Me.WL1_Index).WP_Index).DS_Index

                            MyspIndDes = WL(Me.WL1_Index).SP_Index

                            ' When the wale is not user-activated and is linked to a support
                            ' (SP_Index >= 0), that design-section support's stage array is used.
                            ' Otherwise the wale's own array is used.
                            If Not WL(Me.WL1_Index).UserActive And MyspIndDes >= 0 Then
                                i = [MyN]
                                i = Math.Min(i, DS(myIndDes).Supports(MyspIndDes).IsActive.GetUpperBound(0))

                                RET = DS(myIndDes).Supports(MyspIndDes).IsActive(i)
                            Else
                                i = [MyN]
                                i = Math.Min(i, WL(Me.WL1_Index).IsActive.GetUpperBound(0))

                                RET = WL(Me.WL1_Index).IsActive(i)
                            End If

                        Else
                            ' With no design sections supplied, the strut falls back to its own
                            ' stage array.
                            i = [MyN]
                            i = Math.Min(i, IsActive.GetUpperBound(0))

                            RET = IsActive(i)
                        End If
                    Else

                        i = [MyN]
                        i = Math.Min(i, IsActive.GetUpperBound(0))

                        RET = IsActive(i)

                    End If
                Else
                    ' In timeline mode MyN is ignored, and the strut is active whenever
                    ' TimeLineActiveState is positive.
                    If Me.TimeLineActiveState > 0 Then RET = True

                End If

            Catch ex As Exception

            End Try

            Return RET

        End Function

        ''' <summary>
        ''' Returns A*E*ConvFY. StrutSectionType picks the catalogue: 0 is a steel strut section, 1
        ''' is a hydraulic strut's main section, 2 is a timber section and 3 is a slab with its
        ''' concrete. Any other code leaves A and E at zero and returns 0. For example A=0.01,
        ''' E=2.1E+8 and ConvFY=1 give 2.1E+6.
        ''' </summary>
        Public Function GetEA(ByRef P3 As Project3D_Deep) As Double
            'calcola Ea teorico x strut
            Dim A As Double
            Dim E As Double
            Dim Tot As Double

            Select Case Me.StrutSectionType

                Case 0
                    A = P3.Struts(Me.SP_Index).BM.A

                    ' For a double member the area is doubled, so EA doubles as well.
                    If P3.Struts(Me.SP_Index).IsDoubleMember Then A = 2 * A

                    E = P3.Steel(P3.Struts(Me.SP_Index).SteelMatIndex).E

                Case 1
                    A = P3.HydraulicStruts(Me.SP_Index).MainStrutSection.BM.A

                    E = P3.HydraulicStruts(Me.SP_Index).MainStrutSection.BM.E

                Case 2
                    A = P3.TimberStrutSections(Me.SP_Index).A

                    E = P3.TimberStrutSections(Me.SP_Index).ReturnE(P3.GeneralInfo, P3.Timber)

                Case 3
                    A = P3.Slabs(Me.SP_Index).A

                    E = P3.Concrete(P3.Slabs(Me.SP_Index).ConcMatIndex).E

            End Select
            Tot = A * E * P3.GeneralInfo.ConvFY

            Return Tot

        End Function

        ''' <summary>
        ''' Returns ground level minus the Z of the first node returned by GetStartEndNodes. For
        ''' example a ground level of 0 and Z1=-3.5 give 3.5. If no nodes come back, Z1 stays 0.
        ''' </summary>
        Public Function GetDepthFromGround(ByRef P3 As Project3D_Deep) As Double
            Dim Z1 As Double
            Dim DS As Integer

            Dim sPER As List(Of NODE)

            sPER = GetStartEndNodes(0, P3.NODES, P3.GeneralInfo, P3.WaleSegments, False, P3, False, False)

            Z1 = 0


            If Not sPER Is Nothing Then
                If sPER.Count > 0 Then
                    Z1 = sPER(0).Z
                End If
            End If


            DS = 0

            If Me.UseWaleN1 Then
                Try
                    Dim myWP As Integer
                    myWP = P3.WaleSegments(Me.WL1_Index).WP_Index
                    ' A negative WP_Index means the wale has no wall perimeter, so design section
                    ' 0 is kept.
                    If Not myWP < 0 Then
                        DS = P3.WallPerimeters(myWP).DS_Index
                    End If

                Catch ex As Exception
                    DS = 0
                End Try

            End If

            ' Clamping keeps an out-of-range DS_Index from failing. It falls back to the last
            ' design section.
            DS = Math.Min(DS, P3.DesignSections.GetUpperBound(0))

            Dim D As DesignSection = P3.DesignSections(DS)

            Dim ZGround As Double

            ' The ground level comes only from the first stage's first S entry, so later stages do
            ' not change the depth.
            ZGround = DesignSection.GetGroundLevel(D.Staging(0).S(0))

            GetDepthFromGround = ZGround - Z1

        End Function


    End Class

    ''' <summary>
    ''' Type holds one of the HYDSTRUTCOMP_ codes. getDescription names codes 0, 1 and 3 and returns
    ''' Nothing for any other code.
    ''' </summary>
    Public Class HYDstrutComponent

        Public Const HYDSTRUTCOMP_MAIN As Integer = 0 ': setup del modulo di  3d hydraulic
        Public Const HYDSTRUTCOMP_HYDRAULIC As Integer = 1
        Public Const HYDSTRUTCOMP_TRANSITION As Integer = 3

        Public Type As Integer
        Public Length As Double '= Self Length not globate
        Public LengthOut As Double
        Public isReverse As Boolean = False
        Public rangeMin As Double
        Public rangeMax As Double


        ''' <summary>
        ''' All fields are value types, so the copy shares no state with the original.
        ''' </summary>
        Function clone() As HYDstrutComponent
            Dim ret As New HYDstrutComponent
            ret.Type = Me.Type
            ret.Length = Me.Length
            ret.LengthOut = Me.LengthOut
            ret.isReverse = Me.isReverse
            ret.rangeMin = Me.rangeMin
            ret.rangeMax = Me.rangeMax
            Return ret
        End Function

        ''' <summary>
        ''' Each child's ID is its zero-based position, so three components get IDs 0, 1 and 2.
        ''' ReadXMLlist ignores IDs and rebuilds the list in document order.
        ''' </summary>
        Public Shared Sub WriteXMLlist(ByRef wn As Xml.XmlWriter, ByRef GENNAME As String, ByRef ID As String, ByRef L As List(Of HYDstrutComponent))
            Dim i As Integer

            wn.WriteStartElement(GENNAME)
            wn.WriteAttributeString("ID", ID)

            i = -1
            For Each O As HYDstrutComponent In L
                i = i + 1
                O.WriteToXML(wn, "HYDstrutComponent", i)
            Next

            wn.WriteEndElement()
        End Sub

        ''' <summary>
        ''' The list is cleared even when no HYDstrutComponent elements follow, so an empty element
        ''' produces an empty list.
        ''' </summary>
        Public Shared Sub ReadXMLlist(ByRef wn As Xml.XmlNodeList, ByRef L As List(Of HYDstrutComponent))
            Dim tmpX As HYDstrutComponent

            L.Clear()

            For Each xRowNode As Xml.XmlNode In wn
                Select Case xRowNode.LocalName
                    Case "HYDstrutComponent"

                        tmpX = New HYDstrutComponent
                        tmpX.ReadXML(xRowNode.ChildNodes)
                        L.Add(tmpX)

                End Select
            Next

        End Sub

        ''' <summary>
        ''' Numbers and the boolean become text through implicit conversion, and ReadXML converts
        ''' them back the same way.
        ''' </summary>
        Public Sub WriteToXML(ByRef wn As Xml.XmlWriter, ByRef GENNAME As String, ByRef ID As String)

            wn.WriteStartElement(GENNAME)
            wn.WriteAttributeString("ID", ID)

            wn.WriteElementString("Type", Type)
            wn.WriteElementString("Length", Me.Length)
            wn.WriteElementString("LengthOut", Me.LengthOut)
            wn.WriteElementString("isReverse", Me.isReverse)

            wn.WriteElementString("rangeMin", Me.rangeMin)
            wn.WriteElementString("rangeMax", Me.rangeMax)


            wn.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Elements are matched by name, so their order does not matter. Absent elements leave the
        ''' field unchanged.
        ''' </summary>
        Public Sub ReadXML(ByRef wn As Xml.XmlNodeList)

            For Each xRowNode As Xml.XmlNode In wn
                Select Case xRowNode.LocalName
                    Case "Type"
                        Type = xRowNode.InnerText

                    Case "Length"
                        Me.Length = xRowNode.InnerText

                    Case "LengthOut"
                        Me.LengthOut = xRowNode.InnerText

                    Case "isReverse"
                        Me.isReverse = xRowNode.InnerText


                    Case "rangeMin"
                        Me.rangeMin = xRowNode.InnerText

                    Case "rangeMax"
                        Me.rangeMax = xRowNode.InnerText

                End Select
            Next
        End Sub

        Public Function ToString(ByRef MyVER As Double, ByRef DIV As String) As String
            Dim s As String

            ' Fields are joined by DIV in a fixed order and the record ends with vbCrLf.
            ' FromString depends on exactly this order.
            s = Me.Type & DIV & Me.Length & DIV & Me.LengthOut & DIV & Me.isReverse & DIV & Me.rangeMin & DIV & Me.rangeMax & vbCrLf
            Return s

        End Function

        ''' <summary>
        ''' The same n and e are passed by reference to every GetTextToCharNew call, so these calls
        ''' must stay in ToString's field order. The last field stops at vbCr, which matches the
        ''' CrLf that ToString appends.
        ''' </summary>
        Public Sub FromString(ByRef n As Integer, ByRef e As String, ByRef DIV As String, ByRef MyVER As Double)
            Me.Type = GetTextToCharNew(e, n, DIV)
            Me.Length = GetTextToCharNew(e, n, DIV)
            Me.LengthOut = GetTextToCharNew(e, n, DIV)
            Me.isReverse = GetTextToCharNew(e, n, DIV)
            Me.rangeMin = GetTextToCharNew(e, n, DIV)
            Me.rangeMax = GetTextToCharNew(e, n, vbCr)
        End Sub

        ''' <summary>
        ''' Length is shown with at most two decimals, so 2.5 gives "Main (L=2.5)" and 1.234 gives
        ''' "L=1.23".
        ''' </summary>
        Public Function getDescription() As String
            Select Case Me.Type
                Case 0
                    getDescription = String.Format("Main (L={0:0.##})", Me.Length)
                Case 1
                    getDescription = String.Format("Hydraulic (L={0:0.##})", Me.Length)
                Case 3
                    getDescription = String.Format("Transition (L={0:0.##})", Me.Length)

            End Select
        End Function

    End Class


#End Region

End Module
