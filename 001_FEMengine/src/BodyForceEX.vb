''' <summary>
''' Plain data holders for per-element body forces. The first class keeps separate X and Z values
''' for triangular and trapezoidal parts, plus three values r1 to r3. The second keeps one X and Z
''' pair, and each constructor just copies its arguments into the public fields.
''' </summary>
Public Class BodyForceEXint
    Public elementId As Integer
    Public bodyforceXtriang As Double
    Public bodyforceXtrap As Double
    Public bodyforceZtriang As Double
    Public bodyforceZtrap As Double
    Public r1 As Double
    Public r2 As Double
    Public r3 As Double
    ''' <summary>
    ''' The parameters have no declared type, so each argument arrives as Object and is converted to
    ''' the field's type when it is assigned.
    ''' </summary>
    Sub New(ByVal elementid, ByVal bodyforceXtriang, ByVal bodyforceXtrap, ByVal bodyforceZtriang, ByVal bodyforceZtrap, ByVal r1, ByVal r2, ByVal r3)
        Me.elementId = elementid
        Me.bodyforceXtriang = bodyforceXtriang
        Me.bodyforceXtrap = bodyforceXtrap
        Me.bodyforceZtriang = bodyforceZtriang
        Me.bodyforceZtrap = bodyforceZtrap
        Me.r1 = r1
        Me.r2 = r2
        Me.r3 = r3
    End Sub

End Class
Public Class BodyForceEX
    Public elementId As Integer
    Public bodyforceX As Double
    Public bodyforceZ As Double
    Sub New(ByVal elementid, ByVal BodyforceX, ByVal bodyforceZ)
        Me.elementId = elementid
        Me.BodyforceX = BodyforceX
        Me.bodyforceZ = bodyforceZ
    End Sub

End Class
