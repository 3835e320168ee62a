Partial Module MOD_Footings

    Partial Public Class BearingPlate

        Public Sub New()
        End Sub

        ''' <summary>With IsNew the plate gets a tag of its own, so that strut ends can be attached to it by tag.</summary>
        Public Sub New(ByVal IsNew As Boolean)
            If IsNew Then Tag = "BearingPlate_" & Guid.NewGuid().ToString("N")
        End Sub

    End Class

End Module
