Imports System.Xml
Imports DeepEx2

Imports System.Windows.Forms
Imports System.Drawing

Partial Module MOD_Wales3D



    ''' <summary>
    ''' Copies the span data and both joint-free flags from H1 into H2. H2 is passed ByRef, so the
    ''' copy reaches the caller's variable even if HYDwaleSEG is a value type.
    ''' </summary>
    Public Sub copyHYDwaleSeg(ByRef H1 As HYDwaleSEG, ByRef H2 As HYDwaleSEG)
        H2.Type = H1.Type
        H2.L1 = H1.L1
        H2.L2 = H1.L2
        H2.NN1 = H1.NN1
        H2.NN2 = H1.NN2

        H2.JointEnd_Free = H1.JointEnd_Free
        H2.JointStart_Free = H1.JointStart_Free

    End Sub


    Public Class WaleLoadingPattern
        Public DSindex As Integer
        Public SPindex As Integer
        Public L1 As Double
        Public L2 As Double
    End Class


    Partial Public Class WaleSegment

        'HYD DATA
        '--------
        Public Name As String
        Public WP_Index As Integer
        Public SP_Index As Integer
        Public WS_Index As Integer
        Public WL_Index As Integer
        Public WalerSectionType As Integer
        Public IsCapBeam As Boolean


        Public HYDlocations As New List(Of HYDwaleLocationData)  'FOR EACH SP(0,nSP) with NOT zero DeepSlabs
        Public HYDsegs As New List(Of HYDwaleSEG)
        Public HYDcomponents As New List(Of HYDwaleComponent)

        Public UseWallSegment As Boolean
        Public Z As Double
        Public AutoZ As Boolean


        Public N1 As Integer
        Public N2 As Integer
        Public RM1 As Integer
        Public RV1 As Integer
        Public RP1 As Integer
        Public RM2 As Integer
        Public RV2 As Integer
        Public RP2 As Integer
        Public IsVar1 As Boolean
        Public IsVar2 As Boolean

        'to be sure we analyze waler that are in deep slabs sectors
        Public UserActive As Boolean 'result of the line drawing, the IsActive is the total status resultig from beam components and status from DeepSLabs sector nimenu is off, the user want to not treat this waler segment
        Public IsActive() As Boolean
    
        Public DetectPath As DetectionPath


        Public MyWaler As WaleSegment.WalerBeamResults

        Public nNodes As Integer = 200 ' we increase form 100 to 200  10/02/2019
        Public StartWalerIndex As Integer
        Public EndWalerIndex As Integer


        Public UseLoadingPatters As Boolean
        Public LoadingPatterns As New List(Of WaleLoadingPattern)

        Public VerticalSpacingOption As Integer 'Interwaler distance , =2m=, =Pin offset=


        Public VerticalSpacingUser As Double
        Public LpinOffsetStart As Double
        Public LpinOffsetEnd As Double


        Public MC_L As New List(Of Double)
        Public EndJointUseMainType As Boolean = False
        Public FrictionReductionMode As Integer


        ''' <summary>
        ''' These are the valid values of FrictionReductionMode. A file value outside 0 to 2 matches
        ''' none of them.
        ''' </summary>
        Public Const FrictionModeIngore As Integer = 0
        'add 29-11-2018
        Public Const FrictionModeAtSupports As Integer = 1
        Public Const FrictionodeAlongWaler As Integer = 2 'ADDDO 29/11/2018

        Public deltaInterface As Double

        Public LoadAnalysisMode As Integer = 0   'add 17/03/2020 Wale analysis mode=   0=Auto=(we select Pinload =1 only when there is a change of direction in the working space(ZEROPOINTELIMINATION) otherwise we select DISTRIBUTED LOAD 2=)
        ''' <summary>
        ''' These are the valid values of LoadAnalysisMode. The field defaults to AUTO.
        ''' </summary>
        Public Const LoadAnalysisMode_AUTO = 0
        Public Const LoadAnalysisMode_POINTLOADS = 1
        Public Const LoadAnalysisMode_DISTRIBUTED = 2

        'For traditional design, i made an algorithm for searching direction based on connected supports while the WaleSegment connected to caps using multiple lines, so add here the
        'force not search direction, use this information
        Public ConnectToBracingLine As Boolean
        Public ConnectedBracingLineTag As String 'in case we need a additional bracing line, we create it and we connected to the correct two wall to have a sigle point and not multiple wall points,
        '                                         otherwise the algorithm for searching direction will find multiple use of the same point and not reach a definite Left-Right-Start-End otherwise it is too much and error proned.
        '                                         SO it is correct just to add point when deialing with circle computatons

        Public X_START As NODE 'for traditional design -- coordinates  m wrt caisson center
        Public X_END As NODE   'for traditional design -- coordinates  m wrt caisson center

        Public Tag As String

        Public UseCustomAngle As Boolean
        Public CustomAngle As Double

        Public ConnectionTypeToStartWaler As Integer
        Public ConnectionTypeToEndWaler As Integer

        Public Const ConnectionType_FullLength As Integer = 0
        Public Const ConnectionType_AttachedToNextWaler As Integer = 1


        Public Const ConnectionType_Diagonal As Integer = 2
        Public Const ConnectionType_Extended As Integer = 3

        ''' <summary>
        ''' These codes are negative, so they never equal a ConnectionType_ value (0 to 3).
        ''' </summary>
        Public Const EndTypeConnection_PIN As Integer = -4
        Public Const EndTypeConnection_FREE_LOADED_BY_NEXT_WALL As Integer = -3
        Public Const EndTypeConnection_FREE_NO_REACTION As Integer = -2
        Public Const EndTypeConnection_NOT_CONNECTED As Integer = -1

        Public StartFixPointType As Integer
        Public EndFixPointType As Integer
        ''' <summary>
        ''' StartFixPointType and EndFixPointType take one of these three values.
        ''' </summary>
        Public Const FixCornerPointType_AtCorner As Integer = 0 'ok
        Public Const FixCornerPointType_AtHalf As Integer = 1
        Public Const FixCornerPointType_AtInsideEdge As Integer = 2 'ok

        Public StartConnectionIsLoadedFromPreviousWaler As Boolean
        Public EndConnectionIsLoadedFromPreviousWaler As Boolean

        'for circle walling
        Public TYPE_CIRCULAR As Integer = 0


        Public Sub New(ByVal OptionSetTag As Boolean, ByRef P3 As Project3D_Deep)
            VerticalSpacingUser = 2
            ' This overload leaves IsActive as Nothing; only the nST overload allocates it.
            ' ReadXMLlist passes False here, so loading a file never advances P3's counter.
            If OptionSetTag Then SetTag(P3.CounterNextWaleSegment)
        End Sub

        ''' <summary>
        ''' This overload does not set VerticalSpacingUser, so it stays 0 rather than the 2 set by
        ''' the other constructor.
        ''' </summary>
        Public Sub New(ByVal OptionSetTag As Boolean, ByVal nST As Integer, ByRef P3 As Project3D_Deep)
            ' ReDim gives nST+1 flags, indexes 0 to nST; nST = 3 gives 4 entries.
            ReDim IsActive(nST)
            If OptionSetTag Then SetTag(P3.CounterNextWaleSegment)
        End Sub


        ''' <summary>
        ''' NextTag is ByRef, so the caller's counter moves on. A counter at 7 yields "WALESEG3D_7"
        ''' and leaves 8. Tags stay unique only while every new segment draws from the same counter.
        ''' </summary>
        Public Sub SetTag(ByRef NextTag As Integer)
            Tag = "WALESEG3D_" + CStr(NextTag)
            NextTag = NextTag + 1

        End Sub


        Public Shared Sub WriteXMLlist(ByRef wn As XmlWriter, ByRef GENNAME As String, ByRef ID As String, ByRef hs As List(Of WaleSegment))
            wn.WriteStartElement(GENNAME)
            wn.WriteAttributeString("ID", ID)
            ' The ID attribute is the zero-based position in the list, so IDs follow list order
            ' and are rewritten on every save.
            Dim i As Integer = -1
            For Each H As WaleSegment In hs
                i = i + 1
                H.WriteToXML(wn, "WaleSegment", i)
            Next
            wn.WriteEndElement()

        End Sub
        Public Shared Sub ReadXMLlist(ByRef wn As XmlNodeList, ByRef hs As List(Of WaleSegment), ByRef P3 As Project3D_Deep)
            ' The list is replaced, not merged. Child elements with any other name are skipped,
            ' and a list element with no children leaves hs empty.
            hs.Clear()
            For Each n As XmlNode In wn

                Select Case n.LocalName
                    Case "WaleSegment"

                        ' The tag is not drawn from the counter here, so two loaded lists do not
                        ' consume project tag numbers.
                        Dim H As New WaleSegment(False, P3)
                        H.ReadXML(n.ChildNodes)
                        hs.Add(H)

                End Select
            Next
        End Sub

        Public Sub WriteToXML(ByRef wn As XmlWriter, ByRef GENNAME As String, ByRef ID As String)
            wn.WriteStartElement(GENNAME)
            wn.WriteAttributeString("ID", ID)


            ' Doubles and Booleans below are written with CStr, which follows the current culture.
            ' For example, 2.5 becomes "2,5" under a comma-decimal culture, so files must be read
            ' back with matching conversion.
            wn.WriteElementString("Name", Name)
            wn.WriteElementString("WP_Index", CStr(WP_Index))
            wn.WriteElementString("SP_Index", CStr(SP_Index))
            wn.WriteElementString("WS_Index", CStr(WS_Index))
            wn.WriteElementString("WL_Index", CStr(WL_Index))


            wn.WriteElementString("WalerSectionType", CStr(WalerSectionType))
            wn.WriteElementString("IsCapBeam", CStr(IsCapBeam))

            Dim i As Integer = -1
            For Each HSL As HYDwaleLocationData In HYDlocations
                i = i + 1
                WriteHYDwaleLocationDataToXML(wn, "HYDlocation", i, HSL)

            Next

            i = -1
            For Each HSS As HYDwaleSEG In HYDsegs
                i = i + 1
                WriteHYDsegToXML(wn, "HYDseg", i, HSS)
            Next

            HYDwaleComponent.WriteXMLlist(wn, "HYDcomponents", "list", HYDcomponents)


            wn.WriteElementString("UseWallSegment", CStr(UseWallSegment))
            wn.WriteElementString("Z", CStr(Z))
            wn.WriteElementString("AutoZ", CStr(AutoZ))

            wn.WriteElementString("N1", CStr(N1))
            wn.WriteElementString("N2", CStr(N2))
            wn.WriteElementString("RM1", CStr(RM1))
            wn.WriteElementString("RV1", CStr(RV1))
            wn.WriteElementString("RP1", CStr(RP1))
            wn.WriteElementString("RM2", CStr(RM2))
            wn.WriteElementString("RV2", CStr(RV2))
            wn.WriteElementString("RP2", CStr(RP2))
            wn.WriteElementString("IsVar1", CStr(IsVar1))
            wn.WriteElementString("IsVar2", CStr(IsVar2))

            wn.WriteElementString("UserActive", CStr(UserActive))

            ' IsActive holds one flag per index allocated by the constructor, so its length
            ' depends on the nST used when the segment was built.
            WriteBooleanArrayToXM(wn, "IsActive", IsActive, "array")


            'DISCRETIZATION
            wn.WriteElementString("nNodes", CStr(nNodes))
            wn.WriteElementString("StartWalerIndex", CStr(StartWalerIndex))
            wn.WriteElementString("EndWalerIndex", CStr(EndWalerIndex))

            'LOADING PATTERNS
            wn.WriteElementString("UseLoadingPatters", CStr(UseLoadingPatters))
            ' The element name "LoadingPattens" is part of the file format. Renaming it here
            ' without changing the reader would drop the patterns from existing files.
            WriteWaleLoadingPatternsToXML(wn, "LoadingPattens", "list", LoadingPatterns)

            wn.WriteElementString("VerticalSpacingOption", CStr(VerticalSpacingOption))
            wn.WriteElementString("VerticalSpacingUser", CStr(VerticalSpacingUser))
            wn.WriteElementString("LpinOffsetStart", CStr(LpinOffsetStart))
            wn.WriteElementString("LpinOffsetEnd", CStr(LpinOffsetEnd))

            ' MC_L is written as a plain list of doubles in its current order.
            WriteDoubleListToXML(wn, "MC_L", MC_L, "list")

            wn.WriteElementString("EndJointUseMainType", CStr(EndJointUseMainType))

            wn.WriteElementString("FrictionReductionMode", CStr(FrictionReductionMode))
            wn.WriteElementString("deltaInterface", CStr(deltaInterface))

            wn.WriteElementString("LoadAnalysisMode", CStr(LoadAnalysisMode))

            wn.WriteElementString("ConnectToBracingLine", CStr(ConnectToBracingLine))
            ' This holds the tag of the bracing line used when ConnectToBracingLine is set. Tags
            ' must match the other object's Tag exactly for the link to survive a save and load.
            wn.WriteElementString("ConnectedBracingLineTag", CStr(ConnectedBracingLineTag))


            WriteNode3ToXML(wn, X_START, "X_START", "node3")
            WriteNode3ToXML(wn, X_END, "X_END", "node3")


            wn.WriteElementString("Tag", Tag)

            wn.WriteElementString("UseCustomAngle", CStr(UseCustomAngle))
            wn.WriteElementString("CustomAngle", CStr(CustomAngle))

            wn.WriteElementString("ConnectionTypeToStartWaler", CStr(ConnectionTypeToStartWaler))
            wn.WriteElementString("ConnectionTypeToEndWaler", CStr(ConnectionTypeToEndWaler))

            wn.WriteElementString("StartFixPointType", CStr(StartFixPointType))
            wn.WriteElementString("EndFixPointType", CStr(EndFixPointType))

            wn.WriteElementString("EndConnectionIsLoadedFromPreviousWaler", CStr(EndConnectionIsLoadedFromPreviousWaler))
            wn.WriteElementString("StartConnectionIsLoadedFromPreviousWaler", CStr(StartConnectionIsLoadedFromPreviousWaler))

            wn.WriteEndElement()
        End Sub


    End Class

End Module
