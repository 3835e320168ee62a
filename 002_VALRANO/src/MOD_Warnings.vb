' Collects warnings for one design section by running a fixed series of checks on its boring,
' soils, mesh, wall friction, tiebacks, cantilever, staging and settlement. Each check appends to
' the section's own warning list and draws on a standard warning array built by
' SetStandardWarnings. PerformPreWarningTests wraps each check in its own Try, so a check that
' throws adds nothing and the rest still run.
Option Strict Off
Imports System.Windows.Forms
Imports VB = Microsoft.VisualBasic
Imports ElegantMenus = Elegant.Ui

Partial Module MOD_Warnings
    Public StandardWarnings() As Warning

    Public Sub SetStandardWarnings(ByRef W() As Warning, ByRef MyU As Integer, ByRef U() As UnitConversion, ByRef LanguageNo As Integer)
        ' ReDim W(0) leaves exactly one element, and LoadWarnings gets W by reference so it can
        ' fill or resize that array.
        ReDim W(0)
        W(0) = New Warning
        W(0).LoadWarnings(LanguageNo, W, MyU, U)

    End Sub

    Public Sub PerformPreWarningTests(ByRef DS As DesignSection, ByRef STW() As Warning, ByRef DS_Index As Integer, ByVal ResetWarningsB As Boolean, ByRef P3 As Project3D_Deep)

        'Set all of the warnings that are based on the boring and parameters

        Dim StartIndex, i, j, Uni As Integer
        StartIndex = -1
        If ResetWarningsB = False Then
            StartIndex = DS.MyWarnings.Count - 1
        Else
            ' With a reset the list is rebuilt from empty; otherwise new warnings are appended
            ' after the existing ones.
            DS.MyWarnings.Clear()
        End If
        Uni = DS.ProjectInfo.UnitSystem
        Try

            Warnings_Boring_PRE(P3.Borings(DS.BoringIndex), P3.Soils, DS.MyWarnings, DS.UseConventional, DS.UseSprings, DS_Index, -1, STW)
        Catch ex As Exception

        End Try

        Try
            Warnings_MeshDensity_Nodes(DS, DS.MyWarnings, STW, DS_Index)
        Catch ex As Exception

        End Try
        Try
            Warnings_WallFriction(DS, DS.MyWarnings, STW, DS_Index)
        Catch ex As Exception

        End Try
        Try
            Warnings_TiebackSections(DS, P3.Tiebacks, DS.MyWarnings, STW, DS_Index)
        Catch ex As Exception

        End Try
        Try
            Warnings_TiebackSupportsLfree(DS, DS_Index, DS.MyWarnings, STW, P3.Soils, P3.Borings(DS.BoringIndex), P3)
        Catch ex As Exception

        End Try
        Try
            Warnings_Cantilever(DS, DS.MyWarnings, STW, DS_Index)
        Catch ex As Exception

        End Try


        ' For each wall j and stage i, the water check gets the wall's whole stage array, while
        ' the classical check gets only stage i and runs only when conventional analysis is
        ' selected.
        For j = 0 To DS.GetNumberOfWalls()
            For i = 0 To DS.GetNumberOfStages()
                Try
                    Warnings_WaterChecks(i, DS.Staging(j).S, DS.MyWarnings, STW, DS_Index, j)
                Catch ex As Exception

                End Try
                Try
                    If DS.UseConventional = True Then
                        Warnings_ClassicalAssumptions(i, DS.Staging(j).S(i), DS.MyWarnings, STW, DS_Index, j, DS)
                    End If
                Catch ex As Exception

                End Try
            Next i
        Next j


        Try
            Warnings_Settlement(DS, DS.MyWarnings, STW, DS_Index, P3.Borings(DS.BoringIndex), P3)
        Catch ex As Exception

        End Try


    End Sub


    Public Sub Warnings_Boring_PRE(ByRef MyB As Boring, ByRef SL() As MODsoils.Soil, ByRef W As List(Of Warning), ByRef UseClassic As Boolean, ByRef UseSprings As Boolean, ByRef DS_Index As Integer, ByRef nWall As Integer, ByRef STW() As Warning)
        Dim n, k As Integer
        n = -1
        n = W.Count - 1
        Try
            ' Layers are read from index 1 through Nlayers. Each layer's LayerIndx picks its soil
            ' from SL, and a failure on one layer skips only that layer.
            For i As Integer = 1 To MyB.Nlayers()
                'Using the default layer index here with a blank soil, will give warnings for the default soil...We do want that
                Try
                    Warnings_Soil(SL(MyB.MyLayers(i).LayerIndx), W, STW, UseClassic, UseSprings, DS_Index, MyB.MyLayers(i).LayerIndx)
                Catch ex As Exception

                End Try

            Next i
        Catch ex As Exception

        End Try

    End Sub


End Module
