' Holds one steel connection between a strut or waler and a waler, identified by tags, together
' with its weld, stiffener and stub connector data and its check results. Instances start with
' default weld sizes, which depend on the project when project information is given. They are
' copied with Clone or CopyProperties, rescaled with ModifyUnits, and looked up in lists by strut
' and waler tags. Strut welds are keyed by SideIndex: ReturnMatchingWeld finds one, and
' AddOrAdjustMatchingWeld creates or updates one. Whole lists round-trip through
' writeSectionsToXMLString and readXMLString, which also save and load
' SteelConnectionDeepCalculator data in the same document, so the writer and the reader must keep
' the same element names.
Imports VALRANO.MODprojectInfo
Imports VALRANO.ModMain
Imports VALRANO.MOD_Struts3D
Imports VALRANO.MOD_Wales3D
Imports VALRANO.MOD_SteelBeams
Imports VALRANO.MOD_SteelConnectionData
Imports VALRANO.MOD_SteelConnectionDeep
Imports VALRANO.MOD_NewDrawingFunctions

Partial Module MOD_SteelConnectionInstance

    ''' <summary>
    ''' Module-wide switch that is off by default; nothing in this class reads it.
    ''' </summary>
    Public EnableSteelConnections As Boolean = False


    Partial Public Class SteelConnectionInstance

        Public NAME As String

        Public SECTION_TAG As String

        '!==========!brace header weld!=====================!
        Public WeldDesignation As Integer
        '!=====================================================!

        '!==========!STRUT/WALE DATA!==========!
        Public STRUT_TAG As String

        ''' <summary>
        ''' Tells whether STRUT_TAG names a strut (0) or a waler (1), using the two constants below;
        ''' it is copied by Clone and written to XML as a number.
        ''' </summary>
        Public STRUT_TAG_TYPE As Integer
        Public Const STRUT_TAG_TYPE_STRUT As Integer = 0
        Public Const STRUT_TAG_TYPE_WALER As Integer = 1

        'only used in the non-standard situation of geometry with waler/strut
        Public WALER_TAG As String
        '!=====================================================!

        '!==========!PIECE INFORMATION!==========!
        Public Z As Double

        Public WebsAreNormal As Boolean

        ''' <summary>
        ''' The weld sizes start at 0.375 in the declared units. The project-aware constructor may
        ''' replace them, the parameterless one keeps them, and ModifyUnits scales them by U.D.
        ''' </summary>
        Public StiffenerWeld As Double = 0.375

        Public BaseWeld As Double = 0.375

        ''' <summary>
        ''' The angles are copied and saved, but ModifyUnits leaves them unscaled, unlike Z and the
        ''' weld sizes.
        ''' </summary>
        Public AngHOR As Double
        Public AngVER As Double

        Public BasePlateDescribe As String = ""
        Public BasePlateWeld As Double = 0.375
        '!=====================================================!

        '!==========!WELD INFORMATION!==========!
        Public BasePlateWelds As New List(Of MOD_SteelConnectionData.Weld)

        'the maximum allowed to reduce weld
        Public BaseWeldRatioMax As Double
        '!=====================================================!

        Public StrutWelds As New List(Of MOD_SteelConnectionData.Weld)

        ''' <summary>
        ''' CopyProperties passes only the thickness of the first stiffener in this list on to
        ''' another instance.
        ''' </summary>
        Public Stiffeners As New List(Of MOD_SteelConnectionData.SteelStiffener)

        Public DetectPath As New MOD_NewDrawingFunctions.DetectionPath

        '!==========!STUB BEAM DESIGN VARIABLES!==========!
        Public ConnectionBeamType As Integer

        ''' <summary>
        ''' Codes for ConnectionBeamType; ReturnStubConnectorDescription picks its text from them
        ''' and treats any other value like None.
        ''' </summary>
        Public Const ConnectionBeamType_None As Integer = 0
        Public Const ConnectionBeamType_Plate As Integer = 1
        Public Const ConnectionBeamType_StubBeam As Integer = 2
        Public Const ConnectionBeamType_StubBeamWithCoverPlate As Integer = 3
        ''' <summary>
        ''' Must be set whenever ConnectionBeamType is Plate or one of the stub beam types, since
        ''' ReturnStubConnectorDescription reads its D, tw or DES.
        ''' </summary>
        Public ConnectorBeam As MOD_SteelBeams.SteelBeam

        Public Stub_L As Double
        Public Stub_C As Double

        Public ConnectorWeld As Double = 0.375

        Public ConnectorWelds As New List(Of MOD_SteelConnectionData.Weld)
        '!=====================================================!

        Public RES As New List(Of MOD_SteelConnectionDeep.SteelConnectionDeepResults)

        ''' <summary>
        ''' Check results. Clone carries StiffenersRequired, WeldStressMax, WeldStressRatioMax and
        ''' StiffenersOK, while the other maxima and RES keep their initial values in the copy.
        ''' WriteToXML stores none of them.
        ''' </summary>
        Public StiffenersRequired As Boolean
        Public WeldStressMax As Double
        Public WeldStressRatioMax As Double
        Public StiffenerCheckMax As Double
        Public StiffenersOK As Boolean
        Public ConnectorWeldStressCheckMax As Double
        Public ConnectorAxialShearStressCheckMax As Double
        Public ConnectorAxialMemberStressCheckMax As Double

        Public CoverPlateTag As String

        ''' <summary>
        ''' Leaves every weld size at its declared 0.375 default; Clone and ReadList build instances
        ''' this way before filling them.
        ''' </summary>
        Public Sub New()

        End Sub

        'USED BY ALL
        Public Sub New(ByRef MyI As MODprojectInfo.ProjectInformation)
            'default welds
            If MyI.UnitSystem > 1 Then
                'imperial
                Dim NewDefault As Double = MyI.ConvLD * 0.01

                ' With UnitSystem above 1 the defaults become ConvLD * 0.01, so ConvLD = 25 gives
                ' 0.25. StiffenerWeld takes the same default as the other welds.
                StiffenerWeld = NewDefault
                BaseWeld = NewDefault
                ConnectorWeld = NewDefault
                BasePlateWeld = NewDefault
            End If
        End Sub

        ''' <summary>
        ''' Builds a new instance field by field. The weld and stiffener lists are filled from
        ''' CloneList into the copy's own lists, so adding or removing entries on the copy leaves
        ''' the original's lists unchanged. ConnectorBeam is assigned directly rather than through a
        ''' clone call. DetectPath, BasePlateDescribe, BaseWeldRatioMax and RES are not assigned and
        ''' keep their starting values.
        ''' </summary>
        Public Function Clone() As SteelConnectionInstance

            Dim NEW_N2 As New SteelConnectionInstance

            With NEW_N2

                .NAME = NAME

                .SECTION_TAG = SECTION_TAG

                .WeldDesignation = WeldDesignation

                .STRUT_TAG = STRUT_TAG
                .WALER_TAG = WALER_TAG
                .STRUT_TAG_TYPE = STRUT_TAG_TYPE

                .WebsAreNormal = WebsAreNormal
                .StiffenerWeld = StiffenerWeld
                .BaseWeld = BaseWeld

                .Z = Z

                .AngHOR = AngHOR
                .AngVER = AngVER

                .BasePlateWeld = BasePlateWeld
                .BasePlateWelds.AddRange(MOD_SteelConnectionData.Weld.CloneList(BasePlateWelds))

                .StrutWelds.AddRange(MOD_SteelConnectionData.Weld.CloneList(StrutWelds))

                .ConnectorWelds.AddRange(MOD_SteelConnectionData.Weld.CloneList(ConnectorWelds))

                .Stiffeners.AddRange(MOD_SteelConnectionData.SteelStiffener.CloneList(Stiffeners))

                .ConnectionBeamType = ConnectionBeamType
                .ConnectorBeam = ConnectorBeam
                .Stub_C = Stub_C
                .Stub_L = Stub_L

                .StiffenersRequired = StiffenersRequired
                .WeldStressMax = WeldStressMax
                .WeldStressRatioMax = WeldStressRatioMax
                .StiffenersOK = StiffenersOK

                .CoverPlateTag = CoverPlateTag

                .ConnectorWeld = ConnectorWeld

            End With

            Return NEW_N2
        End Function

        ''' <summary>
        ''' Pushes design settings from this instance onto v while leaving v's identity alone: NAME,
        ''' SECTION_TAG, the tags, Z and the angles are not touched. The three weld lists on v are
        ''' emptied and then refilled from clones of this instance's lists.
        ''' </summary>
        Public Sub CopyProperties(ByRef v As SteelConnectionInstance)
            v.WeldDesignation = WeldDesignation
            v.WebsAreNormal = WebsAreNormal

            v.StiffenerWeld = StiffenerWeld

            v.BaseWeld = BaseWeld

            v.CoverPlateTag = CoverPlateTag

            v.BasePlateWeld = BasePlateWeld

            v.BasePlateWelds.Clear()
            v.BasePlateWelds.AddRange(MOD_SteelConnectionData.Weld.CloneList(Me.BasePlateWelds))

            v.StrutWelds.Clear()
            v.StrutWelds.AddRange(MOD_SteelConnectionData.Weld.CloneList(Me.StrutWelds))

            v.ConnectorWelds.Clear()
            v.ConnectorWelds.AddRange(MOD_SteelConnectionData.Weld.CloneList(Me.ConnectorWelds))

            v.ConnectorWeld = ConnectorWeld

            ' Stiffeners are not replaced. Each stiffener already on v gets the thickness of this
            ' instance's first stiffener, so v keeps its own count and its other stiffener data.
            ' When this instance has no stiffeners, v's stiffeners are left as they are.
            If Me.Stiffeners.Count > 0 Then
                For Each V_STIFF In v.Stiffeners
                    V_STIFF.T = Me.Stiffeners(0).T
                Next
            End If

            v.ConnectionBeamType = ConnectionBeamType
            v.ConnectorBeam = ConnectorBeam
            v.Stub_C = Stub_C
            v.Stub_L = Stub_L

        End Sub

        ''' <summary>
        ''' Converts stored values by multiplying: Z uses the length factor U.L, while the weld
        ''' sizes and stub dimensions use U.D. For example, Stub_L = 10 with U.D = 2.54 and U.rD = 1
        ''' becomes 25.4 when DoRound is set. Only Stub_C and Stub_L are rounded here; the child
        ''' welds and stiffeners are always called with True, whatever DoRound holds. Calling this
        ''' twice applies the factor twice.
        ''' </summary>
        Public Sub ModifyUnits(ByRef U As ModMain.UnitConversion, ByVal DoRound As Boolean)

            Z *= U.L

            StiffenerWeld *= U.D

            BaseWeld *= U.D

            BasePlateWeld *= U.D
            ConnectorWeld *= U.D

            Stub_C *= U.D
            Stub_L *= U.D

            If DoRound = True Then
                Stub_C = Math.Round(Stub_C, U.rD)
                Stub_L = Math.Round(Stub_L, U.rD)
            End If

            For Each w In BasePlateWelds
                w.ModifyUnits(U, True)
            Next

            For Each w In StrutWelds
                w.ModifyUnits(U, True)
            Next

            For Each w In ConnectorWelds
                w.ModifyUnits(U, True)
            Next

            For Each S In Stiffeners
                S.ModifyUnits(U, True)
            Next

            ModifyUnits_SteelBeam(Me.ConnectorBeam, U, DoRound)

        End Sub

        ''' <summary>
        ''' Searches StrutWelds in order by SideIndex. When several welds share a side, the first
        ''' one wins, and Nothing is returned when no weld is on that side. Base plate welds are not
        ''' searched.
        ''' </summary>
        Public Function ReturnMatchingWeld(ByRef LOCATION As Integer) As MOD_SteelConnectionData.Weld

            For Each W In Me.StrutWelds

                If W.SideIndex = LOCATION Then
                    Return W
                End If

            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' True when ReturnMatchingWeld finds a strut weld on LOCATION, regardless of that weld's
        ''' Use flag.
        ''' </summary>
        Public Function IncludesWeldOnSide(ByRef LOCATION As Integer) As Boolean

            Dim W As MOD_SteelConnectionData.Weld = ReturnMatchingWeld(LOCATION)

            If W IsNot Nothing Then
                Return True
            Else
                Return False

            End If

        End Function

        ''' <summary>
        ''' Same test, run against BasePlateWelds through ReturnMatchingBasePlateWeld.
        ''' </summary>
        Public Function IncludesBasePlateWeldOnSide(ByRef LOCATION As Integer) As Boolean

            Dim W As MOD_SteelConnectionData.Weld = ReturnMatchingBasePlateWeld(LOCATION)

            If W IsNot Nothing Then
                Return True
            Else
                Return False

            End If

        End Function

        ''' <summary>
        ''' Mirrors ReturnMatchingWeld over BasePlateWelds: the first match by SideIndex, or else
        ''' Nothing.
        ''' </summary>
        Public Function ReturnMatchingBasePlateWeld(ByRef LOCATION As Integer) As MOD_SteelConnectionData.Weld

            For Each W In Me.BasePlateWelds

                If W.SideIndex = LOCATION Then
                    Return W
                End If

            Next

            Return Nothing

        End Function

        ''' <summary>
        ''' Makes sure a strut weld of length Lweld exists on LOCATION. A new weld takes its t from
        ''' BaseWeld. An existing weld keeps its t and only gets Use = True and the new length.
        ''' </summary>
        Public Sub AddOrAdjustMatchingWeld(ByRef Lweld As Double, ByRef LOCATION As Integer, ByVal OptResetIfNotFound As Boolean)

            If Me.IncludesWeldOnSide(LOCATION) = False Then

                ' With OptResetIfNotFound set, a missing side clears all existing strut welds
                ' first. For example, with welds on sides 1 and 2, a call for side 3 leaves a
                ' single weld on side 3, while a call for side 2 just updates that weld and keeps
                ' side 1.
                If OptResetIfNotFound = True Then
                    Me.StrutWelds.Clear()
                End If

                Dim WW As New MOD_SteelConnectionData.Weld
                WW.Use = True
                WW.t = BaseWeld
                WW.L = Lweld
                WW.SideIndex = LOCATION

                Me.StrutWelds.Add(WW)

            Else
                Dim W As MOD_SteelConnectionData.Weld = Me.ReturnMatchingWeld(LOCATION)
                W.Use = True
                W.L = Lweld
                W.SideIndex = LOCATION

            End If


        End Sub

        ''' <summary>
        ''' Returns the first instance whose STRUT_TAG and WALER_TAG both equal the given tags, or
        ''' Nothing. VB's = on strings treats Nothing and "" as equal, so an unset WALER_TAG matches
        ''' an empty WALETAG.
        ''' </summary>
        Public Shared Function ReturnMatch(ByRef C As List(Of SteelConnectionInstance), ByRef STRUTTAG As String, ByRef WALETAG As String) As SteelConnectionInstance

            For Each C_N2 In C

                If C_N2.STRUT_TAG = STRUTTAG And C_N2.WALER_TAG = WALETAG Then
                    Return C_N2
                End If

            Next

            Return Nothing

        End Function

        ''' <summary>
        ''' Like ReturnMatch, but also accepts the two tags in swapped roles. Each instance is
        ''' tested both ways before the next one is checked, so the earliest instance that matches
        ''' either way is returned.
        ''' </summary>
        Public Shared Function ReturnAnyMatch(ByRef C As List(Of SteelConnectionInstance), ByRef STRUTTAG As String, ByRef WALETAG As String) As SteelConnectionInstance

            For Each C_N2 In C

                If C_N2.STRUT_TAG = STRUTTAG And C_N2.WALER_TAG = WALETAG Then
                    Return C_N2
                End If

                If C_N2.STRUT_TAG = WALETAG And C_N2.WALER_TAG = STRUTTAG Then
                    Return C_N2
                End If
            Next

            Return Nothing

        End Function

        ''' <summary>
        ''' Collects every instance with the given STRUT_TAG, in list order; when none match it
        ''' returns an empty list, never Nothing.
        ''' </summary>
        Public Shared Function ReturnListForStrutTag(ByRef C As List(Of SteelConnectionInstance), ByRef STRUTTAG As String) As List(Of SteelConnectionInstance)

            Dim assembled As New List(Of SteelConnectionInstance)

            For Each N2 In C

                If N2.STRUT_TAG = STRUTTAG Then
                    assembled.Add(N2)
                End If
            Next

            Return assembled

        End Function

        ''' <summary>
        ''' Same filter applied to WALER_TAG, which also returns an empty list when nothing matches.
        ''' </summary>
        Public Shared Function ReturnListForWaleTag(ByRef C As List(Of SteelConnectionInstance), ByRef WALETAG As String) As List(Of SteelConnectionInstance)

            Dim assembled As New List(Of SteelConnectionInstance)

            For Each N2 In C
                If N2.WALER_TAG = WALETAG Then
                    assembled.Add(N2)
                End If
            Next

            Return assembled

        End Function

        ''' <summary>
        ''' Sums L over all strut welds, including welds whose Use is False. For example, lengths 4
        ''' and 6 give 10, and an empty list gives 0.
        ''' </summary>
        Public Function ReturnWeldLength() As Double
            Dim sum As Double
            For Each W In StrutWelds
                sum = sum + W.L
            Next
            Return sum
        End Function

        ''' <summary>
        ''' Returns False only when the strut's GENERALTYPE is 0, UseWaleN2 is set, and the wale at
        ''' WL2_Index carries this instance's WALER_TAG; every other case returns True. W is indexed
        ''' only in that branch, so WL2_Index must be a valid index there.
        ''' </summary>
        Public Function IsAtStartOfStrut(ByRef S3 As MOD_Struts3D.Strut3DD, ByRef W As List(Of MOD_Wales3D.WaleSegment)) As Boolean

            If S3.GENERALTYPE = 0 Then
                If S3.UseWaleN2 = True Then
                    If W(S3.WL2_Index).Tag = Me.WALER_TAG Then
                        Return False
                    End If
                End If
            End If

            Return True

        End Function

        ''' <summary>
        ''' A plate connector is described from the beam's D and tw, each rounded to MyI.RoundDX
        ''' places, with MyI.UnitD in brackets. For example, D = 12.004, tw = 0.5 and RoundDX = 2
        ''' give "PL12x0.5" followed by the unit. Both stub beam types return the beam's DES, and
        ''' None or an unknown code gives "N/A".
        ''' </summary>
        Public Function ReturnStubConnectorDescription(ByRef MyI As MODprojectInfo.ProjectInformation) As String

            If ConnectionBeamType = ConnectionBeamType_None Then
                Return "N/A"
            ElseIf ConnectionBeamType = ConnectionBeamType_Plate Then
                Return "PL" & Math.Round(ConnectorBeam.D, MyI.RoundDX) & "x" & Math.Round(ConnectorBeam.tw, MyI.RoundDX) & " (" & MyI.UnitD & ")"
            ElseIf ConnectionBeamType = ConnectionBeamType_StubBeam Then
                Return ConnectorBeam.DES
            ElseIf ConnectionBeamType = ConnectionBeamType_StubBeamWithCoverPlate Then
                Return ConnectorBeam.DES
            Else
                Return "N/A"
            End If

        End Function

        ''' <summary>
        ''' Writes the whole set as one SteelConnections3D root with ID "ALL", indented with tabs.
        ''' The root holds the instance list, followed by the data saved by
        ''' SteelConnectionDeepCalculator. Any exception discards everything and returns "", so
        ''' callers never receive a partial document.
        ''' </summary>
        Public Shared Function writeSectionsToXMLString(ByRef T As List(Of SteelConnectionInstance)) As String
            Dim xml As New System.Text.StringBuilder
            Try
                Dim settings As New System.Xml.XmlWriterSettings
                settings.Indent = True
                settings.IndentChars = Chr(9)
                settings.Encoding = New System.Text.UTF8Encoding

                Dim writer As Xml.XmlWriter = System.Xml.XmlWriter.Create(xml, settings)

                writer.WriteStartElement("SteelConnections3D")
                writer.WriteAttributeString("ID", "ALL")

                SteelConnectionInstance.WriteList(T, writer, "SteelConnectionInstanceList")

                MOD_SteelConnectionDeep.SteelConnectionDeepCalculator.SaveToXML(writer, "ALL")

                writer.WriteEndElement()

                writer.Flush()
                writer.Close()

            Catch ex As Exception
                Return ""
            End Try
            Return xml.ToString

        End Function

        ''' <summary>
        ''' Expects the layout written by writeSectionsToXMLString. NH is cleared before parsing, so
        ''' after a False return it may be empty or only partly filled. Only a SteelConnections3D
        ''' root is read. Under it, the instance list goes to ReadList and a
        ''' SteelConnectionDeepOptimization element goes to the calculator; other children are
        ''' ignored.
        ''' </summary>
        Public Shared Function readXMLString(ByRef xml As String, ByRef NH As List(Of SteelConnectionInstance)) As Boolean
            NH.Clear()
            Try

                Dim reader As Xml.XmlReader = System.Xml.XmlReader.Create(New System.IO.StringReader(xml))
                Dim P As Xml.XmlNodeList

                Dim xmlDoc As Xml.XmlDocument = New Xml.XmlDocument()
                xmlDoc.Load(reader)

                P = xmlDoc.SelectNodes("/SteelConnections3D")

                For Each node As Xml.XmlNode In P
                    Dim elemName As String = node.LocalName
                    Select Case elemName
                        Case "SteelConnections3D"
                            For Each node2 As Xml.XmlNode In node.ChildNodes
                                Select Case node2.LocalName
                                    Case "SteelConnectionInstanceList"
                                        SteelConnectionInstance.ReadList(NH, node2.ChildNodes)
                                    Case "SteelConnectionDeepOptimization"
                                        MOD_SteelConnectionDeep.SteelConnectionDeepCalculator.ReadXML(node2.ChildNodes)
                                    Case Else

                                End Select
                            Next
                        Case Else
                    End Select
                Next

                reader.Close()
            Catch ex As Exception
                Return False
            End Try
            Return True
        End Function

        ''' <summary>
        ''' Writes the GENNAME wrapper, then each instance with IDs 1, 2, 3 and so on in list order.
        ''' The IDs are positional, and ReadList does not use them.
        ''' </summary>
        Public Shared Sub WriteList(ByRef C As List(Of SteelConnectionInstance), ByRef w As Xml.XmlWriter, ByRef GENNAME As String)

            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", "ALL")

            Dim C_ID As Integer
            For Each N2 In C
                C_ID = C_ID + 1
                N2.WriteToXML(w, C_ID)
            Next

            w.WriteEndElement()

        End Sub

        ''' <summary>
        ''' Clears C, then adds one new instance for each SteelConnectionInstance child and ignores
        ''' other element names. Each instance comes from the parameterless constructor, so its weld
        ''' sizes begin at 0.375 before ReadXML runs.
        ''' </summary>
        Public Shared Sub ReadList(ByRef C As List(Of SteelConnectionInstance), ByRef wl As Xml.XmlNodeList)

            C.Clear()

            For Each N2 As Xml.XmlNode In wl
                Select Case N2.LocalName
                    Case "SteelConnectionInstance"
                        Dim New_N2 As New SteelConnectionInstance
                        New_N2.ReadXML(N2.ChildNodes)
                        C.Add(New_N2)
                End Select
            Next

        End Sub

        ''' <summary>
        ''' Numbers and booleans are turned into text by VB's implicit string conversion. Only the
        ''' fields written here are stored: RES, DetectPath, BasePlateDescribe, BaseWeldRatioMax and
        ''' the check results are not part of the element.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As Xml.XmlWriter, ByRef ID As String)
            w.WriteStartElement("SteelConnectionInstance")
            w.WriteAttributeString("ID", ID)

            w.WriteElementString("NAME", NAME)
            w.WriteElementString("SECTION_TAG", SECTION_TAG)

            w.WriteElementString("WeldDesignation", WeldDesignation)

            w.WriteElementString("STRUT_TAG", STRUT_TAG)
            w.WriteElementString("STRUT_TAG_TYPE", STRUT_TAG_TYPE)

            w.WriteElementString("WALER_TAG", WALER_TAG)

            w.WriteElementString("Z", Z)

            w.WriteElementString("WebsAreNormal", WebsAreNormal)
            w.WriteElementString("StiffenerWeld", StiffenerWeld)
            w.WriteElementString("BaseWeld", BaseWeld)

            w.WriteElementString("BasePlateWeld", BasePlateWeld)

            w.WriteElementString("Stub_L", Stub_L)
            w.WriteElementString("Stub_C", Stub_C)

            w.WriteElementString("AngHOR", AngHOR)
            w.WriteElementString("AngVER", AngVER)

            w.WriteElementString("ConnectorWeld", ConnectorWeld)

            MOD_SteelConnectionData.Weld.WriteList(w, BasePlateWelds, "BasePlateWelds", "ALL")
            MOD_SteelConnectionData.Weld.WriteList(w, StrutWelds, "StrutWelds", "ALL")
            MOD_SteelConnectionData.Weld.WriteList(w, ConnectorWelds, "ConnectorWelds", "ALL")
            MOD_SteelConnectionData.SteelStiffener.WriteList(w, Stiffeners, "Stiffeners", "ALL")

            w.WriteElementString("ConnectionBeamType", ConnectionBeamType)
            WriteSteelBeamToXML(ConnectorBeam, w, "ConnectorBeam", "SteelBeamSection")

            w.WriteElementString("CoverPlateTag", CoverPlateTag)

            w.WriteEndElement()
        End Sub

    End Class

End Module
