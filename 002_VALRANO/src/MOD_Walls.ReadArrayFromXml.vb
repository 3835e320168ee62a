' Rebuilds an array of Wall objects from an XML node, where a "Number" child sizes the array and
' each "WallSection" child fills the next slot in document order through the instance reader. It
' also declares a structure that holds the results of a concrete lagging reinforcement check.
Imports VALRANO.MOD_DEEP_EXCAVTION
Imports GMap.NET.WindowsForms.ToolTips
Imports netDxf.Header
Imports Newtonsoft.Json
Imports System.Xml

Partial Module MOD_Walls
    Partial Public Class Wall

        ''' <summary>
        ''' Read each wall section from a xml node
        ''' </summary>
        ''' <param name="wn">xml node</param>
        ''' <param name="WL">Wall list</param>
        ''' <remarks></remarks>
        Public Shared Sub ReadArrayFromXML(ByRef wn As XmlNode, ByRef WL() As Wall)
            ' WL is cleared first, so the "Number" child must come before any "WallSection" child
            ' to size the array.
            WL = Nothing
            Dim j As Integer = -1

            For Each w As XmlNode In wn.ChildNodes
                Select Case w.LocalName
                    Case "Number"
                        Dim n As Integer = w.InnerText
                        ' ReDim WL(n) gives n+1 slots, so n = 2 allows indices 0 to 2; a negative
                        ' n leaves WL as Nothing.
                        If n >= 0 Then ReDim WL(n)

                    Case "WallSection"
                        ' j starts at -1, so the first section lands at index 0.
                        j += 1
                        WL(j) = New Wall
                        WL(j).ReadFromXML(w)
                End Select
            Next
        End Sub

    End Class

    Public Structure ConcreteLagging_MinMaxReinforcement
        Public IsApplicable As Boolean
        Public AsMin As Double
        Public AsMax As Double
        Public AsCurrent As Double
        Public MeetsMinReinf As Boolean
        Public MeetsMaxReinf As Boolean
    End Structure

End Module
