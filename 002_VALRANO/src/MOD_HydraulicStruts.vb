''' <summary>Hydraulic strut systems (modular steel struts with a hydraulic jack unit).</summary>
Module MOD_HydraulicStruts

    ''' <summary>
    ''' One hydraulic strut system: the main strut section, the jack unit (length LHydraulicUnit,
    ''' diameters Dhydraulic and DhydInner, stroke HYD_Lmin..HYD_Lmax), the end connectors and
    ''' plates, the transitions at both ends and the standard section lengths STDL.
    ''' </summary>
    Public Class HydraulicStrut
        Public Name As String
        Public JackType As Integer
        Public MainStrutSection As Strut
        Public Dhydraulic As Double
        Public DhydInner As Double
        Public LHydraulicUnit As Double
        Public Lconnect As Double
        Public HYD_Lmin As Double
        Public HYD_Lmax As Double
        Public HYD_Lout As Double
        Public STDL As New List(Of Double)
        Public StartConnector As New StrutConnection
        Public EndConnector As New StrutConnection
        Public StartPlate As New StrutPlateStiffenerConnection
        Public EndPlate As New StrutPlateStiffenerConnection
        Public StartStrutPlate As New StrutPlateStiffenerConnection
        Public EndStrutPlate As New StrutPlateStiffenerConnection
        Public LeftTransitions As New List(Of strutTransition)
        Public RightTransitions As New List(Of strutTransition)

        ''' <summary>Draws the strut in plan from (X1, Y1) to (X2, Y2) and adds its outline to GRP.</summary>
        Public Sub DrawStrut2D_PLAN(ByRef g As Graphics, ByVal X1 As Double, ByVal Y1 As Double, ByVal X2 As Double, ByVal Y2 As Double, ByVal OptFill As Boolean,
                                    ByVal AngN1 As Double, ByVal AngN2 As Double, ByVal Xo As Double, ByVal Yo As Double, ByRef MyG As GraphSetting, ByRef MyI As ProjectInformation,
                                    ByVal FillColor As Color, ByRef GRP As Drawing2D.GraphicsPath, ByRef S3 As Strut3DD)
            Dim P1 As New PointF(CSng(Xo + (X1 - MyG.Xmin) * MyG.ScaleX), CSng(Yo + (MyG.Ymax - Y1) * MyG.ScaleY))
            Dim P2 As New PointF(CSng(Xo + (X2 - MyG.Xmin) * MyG.ScaleX), CSng(Yo + (MyG.Ymax - Y2) * MyG.ScaleY))
            Dim dx As Double = P2.X - P1.X, dy As Double = P2.Y - P1.Y
            Dim Lpx As Double = Math.Sqrt(dx * dx + dy * dy)
            If Lpx <= 0 Then Exit Sub
            Dim ux As Double = dx / Lpx, uy As Double = dy / Lpx
            ' the main section as a band of its depth, the jack unit as a wider band at mid length
            Dim Half As Double = Math.Max(1.0#, MainStrutSection.BM.D * MyI.ConvDX * MyG.ScaleX / 2)
            Dim HalfJ As Double = Math.Max(Half, Dhydraulic * MyI.ConvDX * MyG.ScaleX / 2)
            Dim Lj As Double = Math.Min(Lpx, LHydraulicUnit * MyG.ScaleX)
            Dim Band = Function(A As Double, B As Double, H As Double) As PointF()
                           Return {New PointF(CSng(P1.X + ux * A - uy * H), CSng(P1.Y + uy * A + ux * H)), New PointF(CSng(P1.X + ux * B - uy * H), CSng(P1.Y + uy * B + ux * H)),
                                   New PointF(CSng(P1.X + ux * B + uy * H), CSng(P1.Y + uy * B - ux * H)), New PointF(CSng(P1.X + ux * A + uy * H), CSng(P1.Y + uy * A - ux * H))}
                       End Function
            Dim Main() As PointF = Band(0, Lpx, Half)
            Dim Jack() As PointF = Band((Lpx - Lj) / 2, (Lpx + Lj) / 2, HalfJ)
            Using Br As New SolidBrush(FillColor), Pn As New Pen(Color.Black, 1)
                If OptFill Then g.FillPolygon(Br, Main)
                g.DrawPolygon(Pn, Main)
                If Lj > 0 Then
                    Using BrJ As New SolidBrush(Color.DarkGray)
                        If OptFill Then g.FillPolygon(BrJ, Jack)
                    End Using
                    g.DrawPolygon(Pn, Jack)
                End If
            End Using
            If GRP IsNot Nothing Then
                GRP.AddPolygon(Main)
                GRP.CloseFigure()
            End If
        End Sub
    End Class

    ''' <summary>A conical or stepped transition piece between two strut diameters.</summary>
    Public Class strutTransition
        Public ShapeType As Integer
        Public L As Double
        Public Dstart As Double
        Public Dend As Double
        Public t As Double
        Public tFlanges As Double
        Public ConnectionFlangeStart As Double
        Public ConnectionFlangeEnd As Double
        Public HasStiffenersStart As Boolean
        Public HasStiffenersEnd As Boolean
        Public Lstiff1 As Double
        Public Lstiff2 As Double
        Public Dstiff1 As Double
        Public Dstiff2 As Double
        Public Tstiff As Double
    End Class

    ''' <summary>The end connector: a box D × B with plates.</summary>
    Public Class StrutConnection
        Public D As Double
        Public B As Double
        Public Npl_Start As Integer
        Public Npl_Strut As Integer
    End Class

    ''' <summary>An end plate with stiffeners.</summary>
    Public Class StrutPlateStiffenerConnection
        Public Dpl As Double
        Public Tplate As Double
        Public LstTop As Double
        Public LstBot As Double
        Public Dstiff1 As Double
        Public UsePlate As Boolean = True
        Public HasStiffeners As Boolean
    End Class

End Module
