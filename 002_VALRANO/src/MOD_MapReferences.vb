''' <summary>
''' Georeference of the project plan: the plan point (RefX, RefY) lies at (RefLatitude,
''' RefLongitude), the plan is turned RefTheta degrees from north, and the background map comes from
''' MapProvider (MapSourceType 0) or an image (MapSourceType 1). Conversions between degrees and
''' plan lengths use a spherical earth.
''' </summary>
Module MOD_MapReferences

    Public Class MapReference
        Public Const EarthRadiusMeters As Double = 6371008.8
        Public Const MetersPerFoot As Double = 0.3048

        Public RefLatitude As Double
        Public RefLongitude As Double
        Public RefX As Double
        Public RefY As Double
        Public RefTheta As Double
        Public RefZm As Double
        Public MapProvider As String = "OpenStreetMap"
        Public MapSourceType As Integer
        ''' <summary>Image of MapSourceType 1 and the plan coordinates of its lower left and upper right corners.</summary>
        Public ImageFile As String = ""
        Public ImageX1 As Double
        Public ImageY1 As Double
        Public ImageX2 As Double
        Public ImageY2 As Double

        ''' <summary>Meters in one length unit of the project (feet in US units).</summary>
        Public Shared Function MetersPerUnit(ByRef MyI As ProjectInformation) As Double
            If MyI.UnitSystem = eUNIT_SYSTEM.US Then Return MetersPerFoot
            Return 1.0#
        End Function

        ''' <summary>Plan length of a latitude (degrees) measured from the equator.</summary>
        Public Shared Function LatitudeToLength(ByVal Lat As Double, ByRef MyI As ProjectInformation) As Double
            Return Lat * Math.PI / 180 * EarthRadiusMeters / MetersPerUnit(MyI)
        End Function
        ''' <summary>Plan length of a longitude difference (degrees) at latitude Lat.</summary>
        Public Shared Function LongitudeToLength(ByVal DLong As Double, ByRef MyI As ProjectInformation, ByVal Lat As Double) As Double
            Return DLong * Math.PI / 180 * EarthRadiusMeters * Math.Cos(Lat * Math.PI / 180) / MetersPerUnit(MyI)
        End Function
        ''' <summary>The longitude difference (degrees) of a plan length D at latitude Lat.</summary>
        Public Shared Function DistanceToLongitudeDifferenceDegrees(ByVal Lat As Double, ByVal D As Double, ByRef MyI As ProjectInformation) As Double
            Dim c As Double = Math.Cos(Lat * Math.PI / 180)
            If Math.Abs(c) < 0.000000001 Then Return 0.0#
            Return D * MetersPerUnit(MyI) / (EarthRadiusMeters * c) * 180 / Math.PI
        End Function
        ''' <summary>Plan scale (length units per pixel) of a web map at latitude Lat and zoom level.</summary>
        Public Shared Function PixelScaleGMAP(ByVal Lat As Double, ByVal Zoom As Double, ByRef MyI As ProjectInformation) As Double
            Dim MetersPerPixel As Double = 2 * Math.PI * EarthRadiusMeters * Math.Cos(Lat * Math.PI / 180) / (256 * 2 ^ Zoom)
            If MetersPerPixel <= 0 Then Return 1
            Return MetersPerPixel / MetersPerUnit(MyI)
        End Function
        ''' <summary>Viewing height (meters) that shows a plan at Scale pixels per length unit on a 1000 pixel wide view.</summary>
        Public Shared Function ReturnElevationMeters(ByVal Scale As Double, ByRef MyI As ProjectInformation) As Double
            If Scale <= 0 Then Return 0
            Return 1000 / Scale * MetersPerUnit(MyI)
        End Function

        ''' <summary>Draws the image of MapSourceType 1 between its plan corners.</summary>
        Public Sub DrawImageWithGeoref(ByRef g As Graphics, ByVal Xo As Double, ByVal Yo As Double, ByRef MyG As GraphSetting, ByVal W As Integer, ByVal H As Integer, ByRef MyI As ProjectInformation)
            If MapSourceType <> 1 OrElse ImageFile = "" OrElse Not IO.File.Exists(ImageFile) Then Exit Sub
            Using img As Image = Image.FromFile(ImageFile)
                Dim px1 As Single = CSng(Xo + (ImageX1 - MyG.Xmin) * MyG.ScaleX)
                Dim py1 As Single = CSng(Yo - (ImageY2 - MyG.Ymin) * MyG.ScaleY)
                Dim pw As Single = CSng((ImageX2 - ImageX1) * MyG.ScaleX)
                Dim ph As Single = CSng((ImageY2 - ImageY1) * MyG.ScaleY)
                g.DrawImage(img, px1, py1, pw, ph)
            End Using
        End Sub
    End Class

End Module
