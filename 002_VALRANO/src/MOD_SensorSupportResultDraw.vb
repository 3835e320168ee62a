' Draws sensor-support results as text notes on a 2D graph. Three shared flags choose which ratios
' appear. Each result's model X and Y are mapped to pixels with the graph's minimum, maximum and
' scale, and Z is ignored. ResultsVisible tells callers whether any note could have text at all.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices

Imports VALRANO.MOD_PicaSubFunctions
Imports VALRANO.MODgraphs
Imports VALRANO.Mod_Math
Imports VALRANO.Vector
Imports GeometryLibNET
Imports VALRANO.Math3d
Imports VALRANO.MOD3Dgraphs
Imports VALRANO.MOD_Cross_Sections
Imports VALRANO.MOD_Sections
Imports VALRANO.MOD_Cross_Sections_Draw
Imports VALRANO.MODgraphics
Imports VALRANO.MOD3d

Module MOD_SensorSupportResultDraw

    Public Class SensorSupportResultsDraw
        ''' <summary>
        ''' These flags are shared, so one setting controls every drawn note and the ResultsVisible
        ''' answer.
        ''' </summary>
        Public Shared ShowStressCheckMax As Boolean
        Public Shared ShowStressCheckGEO As Boolean
        Public Shared ShowStressCheckSTR As Boolean

        Public Shared Sub DrawSensorSupportResultNOTES(ByRef g As Graphics, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyFont As Font, ByRef sl As List(Of SensorSupportResult), ByRef MyB As Brush, ByRef MyG As GraphSetting)
            If sl Is Nothing Then Exit Sub
            If sl.Count = 0 Then Exit Sub

            For Each s In sl
                DrawSensorSupportResultNOTE(g, Xo, Yo, MyFont, s, MyB, MyG)
            Next

        End Sub

        ''' <summary>
        ''' Builds one line per enabled ratio, each rounded to 3 decimals, in the order MAX, GEO,
        ''' STR.
        ''' </summary>
        Public Shared Sub DrawSensorSupportResultNOTE(ByRef g As Graphics, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyFont As Font, ByRef s As SensorSupportResult, ByRef MyB As Brush, ByRef MyG As GraphSetting)

            Dim SNOTE As String

            If ShowStressCheckMax = True Then
                SNOTE = "RAT.MAX = " & Math.Round(s.RAT_MAX, 3) & vbNewLine
            End If

            If ShowStressCheckGEO = True Then
                SNOTE = SNOTE & "RAT.GEO = " & Math.Round(s.RAT_GEO, 3) & vbNewLine
            End If

            If ShowStressCheckSTR = True Then
                SNOTE = SNOTE & "RAT.STR = " & Math.Round(s.RAT_STR, 3) & vbNewLine
            End If

            ' When no flag is set, SNOTE stays Nothing, which Visual Basic compares as equal to
            ' "", so nothing is drawn.
            If SNOTE <> "" Then

                Dim SPoint As PointF

                ' Screen Y is flipped so that larger model Y appears higher. For example, with Xo
                ' 50, Xmin 0, ScaleX 10 and POS.X 3, the note's X is 80; with Yo 20, Ymax 10,
                ' ScaleY 10 and POS.Y 4, its Y is 80.
                SPoint.X = Xo + (s.POS.X - MyG.Xmin) * MyG.ScaleX
                SPoint.Y = Yo + (MyG.Ymax - s.POS.Y) * MyG.ScaleY

                g.DrawString(SNOTE, MyFont, MyB, SPoint)

            End If

        End Sub

        ''' <summary>
        ''' Returns True exactly when DrawSensorSupportResultNOTE would build non-empty text.
        ''' </summary>
        Public Shared Function ResultsVisible() As Boolean
            If ShowStressCheckMax = True Then
                Return True
            End If
            If ShowStressCheckGEO = True Then
                Return True
            End If
            If ShowStressCheckSTR = True Then
                Return True
            End If
            Return False
        End Function
    End Class

End Module
