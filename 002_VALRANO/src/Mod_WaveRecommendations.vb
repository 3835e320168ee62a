''' <summary>
''' Supplies a fixed catalogue of storm and wind-system presets, each pairing display text with a
''' range and a suggested value for wave height and for wave period. The nested WaveRecommendations
''' class holds one preset as public fields, and its shared SetDefaultCEM builds all of them from
''' literals in one fixed order. Nothing is read from outside and no state is kept between calls, so
''' every call yields equal data in fresh objects. Position in the returned list is the only
''' ordering: it follows storm type, not size.
''' </summary>
Module Mod_WaveRecommendations
''' <summary>
''' One preset storm or wind system. H and T give ranges of wave height and period, and Hrec and
''' Trec are the suggested values inside them. Every preset keeps Hmin &lt;= Hrec &lt;= Hmax and
''' Tmin &lt;= Trec &lt;= Tmax.
''' </summary>
Public Class WaveRecommendations
    ''' <summary>
    ''' There is no constructor, so a string field stays Nothing until assigned; SetDefaultCEM
    ''' assigns Description, Note1 and SizeNote in every preset.
    ''' </summary>
    Public Description As String
    Public Note1 As String
    Public SizeNote As String
    ''' <summary>
    ''' Created by the field initializer, so each instance owns its own list and Add needs no
    ''' Nothing check; presets here hold from one to four entries.
    ''' </summary>
    Public Characteristics As New List(Of String)
    ''' <summary>
    ''' No preset built in SetDefaultCEM assigns this field, so it stays Nothing in all of them and
    ''' any reader must accept Nothing.
    ''' </summary>
    Public LocationDescription As String
    ''' <summary>
    ''' Unset Double fields default to 0, so an instance not built by SetDefaultCEM reports a zero
    ''' range rather than failing.
    ''' </summary>
    Public Hmin As Double
    Public Hmax As Double
    Public Hrec As Double
    ''' <summary>
    ''' The period triple follows the same pattern as the height triple, a lower bound, an upper
    ''' bound and a suggested value between them.
    ''' </summary>
    Public Tmin As Double
    Public Tmax As Double
    Public Trec As Double
    ''' <summary>
    ''' Builds a new list of 17 presets on each call, so callers may edit the result without
    ''' changing later calls. The Add order below is the list order, and callers picking a preset by
    ''' position rely on it.
    ''' </summary>
    Public Shared Function SetDefaultCEM() As List(Of WaveRecommendations)
        ' Presets are appended in the order built, and that order alone fixes each index in the
        ' returned list.
        Dim A As New List(Of WaveRecommendations)

        ' B is reused, but each preset starts with its own New. Dropping one would make the next
        ' preset overwrite the previous entry and add to its Characteristics list.
        Dim B As WaveRecommendations

        ' Index 0. Its New also gives it a fresh Characteristics list, so the three Adds below go
        ' to this preset only.
        B = New WaveRecommendations
        B.Description = "Individual thunderstorm"
        B.Note1 = "No significant horizontal rotation"
        B.SizeNote = "1-10 km"
        ' Hrec sits near the top of each range here: 1.4 within 0.5 to 1.5, and Trec 2.8 within
        ' 1.5 to 3.0.
        B.Hmin = 0.5 : B.Hmax = 1.5 : B.Hrec = 1.4
        B.Tmin = 1.5 : B.Tmax = 3.0 : B.Trec = 2.8
        B.Characteristics.Add("Very steep waves")
        ' Each Add stores one whole string as one entry, kept in call order, so text is shown
        ' exactly as written here.
        B.Characteristics.Add("Waves can become relatively large if storm spped and group velocity of spectral peak are nearly equal")
        B.Characteristics.Add("Can be a threat to some operations in open-ocean coastal, and inland waters")
        A.Add(B)

        ' Index 1. Hrec 2.9 sits 0.1 below Hmax 3.0, while Trec 5.0 sits 1.0 below Tmax 6.0.
        B = New WaveRecommendations
        B.Description = "Supercell thunderstorm"
        B.Note1 = "Begins to exhibit some rotation"
        B.SizeNote = "5-20 km"
        B.Hmin = 2.0 : B.Hmax = 3.0 : B.Hrec = 2.9
        B.Tmin = 3.0 : B.Tmax = 6.0 : B.Trec = 5.0
        B.Characteristics.Add("Very steep waves")
        B.Characteristics.Add("Waves can become relatively large if storm spped and group velocity of spectral peak are nearly equal")
        B.Characteristics.Add("Can pose a serious threat to some operations in open-ocean, coastal, and inland waters")
        A.Add(B)

        ' Index 2. Its height triple 0.5, 1.5, 1.4 matches index 0 exactly, so height alone cannot
        ' tell these presets apart.
        B = New WaveRecommendations
        B.Description = "Sea breeze"
        B.Note1 = "Thermally driven near-coast winds"
        B.SizeNote = "10-100 km"
        B.Hmin = 0.5 : B.Hmax = 1.5 : B.Hrec = 1.4
        ' Trec 3.5 is the exact midpoint of 3.0 and 4.0, unlike the near-top choice in the first
        ' two presets.
        B.Tmin = 3.0 : B.Tmax = 4.0 : B.Trec = 3.5
        B.Characteristics.Add("Waves of intermediate steepness")
        B.Characteristics.Add("Can modify local wave conditions when superposed on synoptic systems.")
        B.Characteristics.Add("Can affect some coastal operations.")
        A.Add(B)

        ' Index 3, with only two characteristics, so code showing them must not assume a fixed
        ' count of three.
        B = New WaveRecommendations
        B.Description = "Lee waves"
        B.Note1 = "Spin-off eddies due to interactions between synoptic winds and coastal topography"
        B.SizeNote = "10s of km"
        B.Hmin = 0.5 : B.Hmax = 1.5 : B.Hrec = 1.4
        B.Tmin = 2.0 : B.Tmax = 5.0 : B.Trec = 4.5
        B.Characteristics.Add("Generates waves that can deviate significantly in directions from synoptic conditions.")
        B.Characteristics.Add("Can affect coastal wave climates.")
        A.Add(B)


        ' Index 4, with the widest height range in the first group: 1.0 to 5.0, a span of 4.0.
        B = New WaveRecommendations
        B.Description = "Front squall lines"
        B.Note1 = "Organized lines of thunderstorms within a frontal area"
        B.SizeNote = "100s of km and 10km across"
        ' Hrec 4.5 sits 0.5 below Hmax, and Trec 6.0 sits 1.0 below Tmax.
        B.Hmin = 1.0 : B.Hmax = 5.0 : B.Hrec = 4.5
        B.Tmin = 4.0 : B.Tmax = 7.0 : B.Trec = 6.0
        B.Characteristics.Add("Can create severe hazards to coastal and offshore operations.")
        B.Characteristics.Add("Can generate extreme wave conditions for inland waters.")
        ' The & joins both source lines into a single string before Add, so this preset gets three
        ' entries, not four.
        B.Characteristics.Add("Waves can become quite large if frontal area becomes stationary or if a rate of " &
                              "frontal movement matches wave velocity of spectral peak. Can create significant addition to existing synoptic scale waves.")
        A.Add(B)

        ' Index 5, the only preset with exactly one characteristic.
        B = New WaveRecommendations
        B.Description = "Tropical depression"
        B.Note1 = "Weakly circulating tropical system with winds under 45 mph"
        B.SizeNote = "10-100 km"
        B.Hmin = 1.0 : B.Hmax = 4.0 : B.Hrec = 3.5
        B.Tmin = 4.0 : B.Tmax = 8.0 : B.Trec = 7.0
        B.Characteristics.Add("Squall lines superposed on background winds can produce confused, steep waves.")
        A.Add(B)

        ' Index 6. Its Hmin 5.0 exceeds the 4.0 Hmin of the next preset, so heights do not rise
        ' steadily with index.
        B = New WaveRecommendations
        B.Description = "Tropical storm"
        B.Note1 = "Circulating tropical system with winds over 45 mph and less than 75 mph"
        ' SizeNote is "" for this preset and every later one, so any display of SizeNote must
        ' accept an empty string.
        B.SizeNote = ""
        B.Hmin = 5.0 : B.Hmax = 8.0 : B.Hrec = 7.5
        B.Tmin = 5.0 : B.Tmax = 9.0 : B.Trec = 8.0
        B.Characteristics.Add("Very steep seas.")
        B.Characteristics.Add("Highest waves in squall lines.")
        A.Add(B)

        ' The five Simpson Scale presets share Note1 and all four characteristics and differ only
        ' in H and T. Heights rise from 4.0–8.0 at Scale 1 to 10.0–14.0 at Scale 4, and Scale 5
        ' carries the same ranges as Scale 4.
        B = New WaveRecommendations
        ' Index 7. Its Hrec 7.5 is Hmax 8.0 minus 0.5, the same rule that gives 9.5, 11.5 and 13.5
        ' for the next three scales.
        B.Description = "Hurricane Simpson Scale 1"
        B.Note1 = "Intense circulating storm of tropical origin with wind speeds over 75 mph. Shape is usually roughly circular."
        B.SizeNote = ""
        B.Hmin = 4.0 : B.Hmax = 8.0 : B.Hrec = 7.5
        B.Tmin = 7.0 : B.Tmax = 11.0 : B.Trec = 10.0
        B.Characteristics.Add("Can produce large wave heights.")
        B.Characteristics.Add("Direction near storm center are very short-crested and confused")
        B.Characteristics.Add("Highest waves are typically found in the right rear quadrant of storm.")
        B.Characteristics.Add("Wave conditions are primarily affected by storm intensity, size, and forward speed, and in weaker storms by interactions with other synoptic scale and large-scale features.")
        A.Add(B)

        B = New WaveRecommendations
        B.Description = "Hurricane Simpson Scale 2"
        B.Note1 = "Intense circulating storm of tropical origin with wind speeds over 75 mph. Shape is usually roughly circular."
        B.SizeNote = ""
        ' Index 8. Each step from Scale 1 to Scale 4 adds 2.0 to both Hmin and Hmax: 4 to 6 to 8
        ' to 10, and 8 to 10 to 12 to 14.
        B.Hmin = 6.0 : B.Hmax = 10.0 : B.Hrec = 9.5
        B.Tmin = 9.0 : B.Tmax = 12.0 : B.Trec = 11.0
        B.Characteristics.Add("Can produce large wave heights.")
        B.Characteristics.Add("Direction near storm center are very short-crested and confused")
        B.Characteristics.Add("Highest waves are typically found in the right rear quadrant of storm.")
        B.Characteristics.Add("Wave conditions are primarily affected by storm intensity, size, and forward speed, and in weaker storms by interactions with other synoptic scale and large-scale features.")
        A.Add(B)

        B = New WaveRecommendations
        B.Description = "Hurricane Simpson Scale 3"
        B.Note1 = "Intense circulating storm of tropical origin with wind speeds over 75 mph. Shape is usually roughly circular."
        B.SizeNote = ""
        ' Index 9. The period range narrows here to 11.0 to 13.0, a span of 2.0, against 4.0 at
        ' Scale 1 and 3.0 at Scale 2.
        B.Hmin = 8.0 : B.Hmax = 12.0 : B.Hrec = 11.5
        B.Tmin = 11.0 : B.Tmax = 13.0 : B.Trec = 12.0
        B.Characteristics.Add("Can produce large wave heights.")
        B.Characteristics.Add("Direction near storm center are very short-crested and confused")
        B.Characteristics.Add("Highest waves are typically found in the right rear quadrant of storm.")
        B.Characteristics.Add("Wave conditions are primarily affected by storm intensity, size, and forward speed, and in weaker storms by interactions with other synoptic scale and large-scale features.")
        A.Add(B)

        B = New WaveRecommendations
        ' Index 10. These numbers are repeated unchanged at index 11, so a search by H or T values
        ' stops at this preset first.
        B.Description = "Hurricane Simpson Scale 4"
        B.Note1 = "Intense circulating storm of tropical origin with wind speeds over 75 mph. Shape is usually roughly circular."
        B.SizeNote = ""
        B.Hmin = 10.0 : B.Hmax = 14.0 : B.Hrec = 13.5
        B.Tmin = 12.0 : B.Tmax = 15.0 : B.Trec = 14.0
        B.Characteristics.Add("Can produce large wave heights.")
        B.Characteristics.Add("Direction near storm center are very short-crested and confused")
        B.Characteristics.Add("Highest waves are typically found in the right rear quadrant of storm.")
        B.Characteristics.Add("Wave conditions are primarily affected by storm intensity, size, and forward speed, and in weaker storms by interactions with other synoptic scale and large-scale features.")
        A.Add(B)

        B = New WaveRecommendations
        ' Index 11. Only Description and position separate this preset from index 10, so picking
        ' by number returns Scale 4 instead.
        B.Description = "Hurricane Simpson Scale 5"
        B.Note1 = "Intense circulating storm of tropical origin with wind speeds over 75 mph. Shape is usually roughly circular."
        B.SizeNote = ""
        B.Hmin = 10.0 : B.Hmax = 14.0 : B.Hrec = 13.5
        B.Tmin = 12.0 : B.Tmax = 15.0 : B.Trec = 14.0
        B.Characteristics.Add("Can produce large wave heights.")
        B.Characteristics.Add("Direction near storm center are very short-crested and confused")
        B.Characteristics.Add("Highest waves are typically found in the right rear quadrant of storm.")
        B.Characteristics.Add("Wave conditions are primarily affected by storm intensity, size, and forward speed, and in weaker storms by interactions with other synoptic scale and large-scale features.")
        A.Add(B)

        ' The four extratropical presets share Note1 and characteristics. Their ranges grow from
        ' weak to extreme: Hrec goes 4.5, 7.5, 11.5, 17.0 and Trec goes 8.0, 11.0, 15.0, 17.5.
        B = New WaveRecommendations
        ' Index 12. Its Trec 8.0 is 2.0 below Tmax 10.0, a wider gap than in most presets.
        B.Description = "Weak Extratropical Cyclone"
        B.Note1 = "Low pressure system formed outside tropics. Shapes are variable for weak and moderate strength storms, with intense storms tending to be elliptical or circular."
        B.SizeNote = ""
        B.Hmin = 3.0 : B.Hmax = 5.0 : B.Hrec = 4.5
        B.Tmin = 5.0 : B.Tmax = 10.0 : B.Trec = 8.0
        B.Characteristics.Add("Extreme waves in most open-ocean areas north of 35 deg are produced by these systems.")
        B.Characteristics.Add("Large waves tend to lie in region of storm with winds parallel to direction of storm movement.")
        B.Characteristics.Add("Predominant source of swell for most U.S. east coast and west coast areas.")
        A.Add(B)

        ' Index 13. Its heights 5.0, 8.0, 7.5 equal those of the tropical storm at index 6, though
        ' the periods differ.
        B = New WaveRecommendations
        B.Description = "Moderate Extratropical Cyclone"
        B.Note1 = "Low pressure system formed outside tropics. Shapes are variable for weak and moderate strength storms, with intense storms tending to be elliptical or circular."
        B.SizeNote = ""
        B.Hmin = 5.0 : B.Hmax = 8.0 : B.Hrec = 7.5
        B.Tmin = 9.0 : B.Tmax = 13.0 : B.Trec = 11.0
        B.Characteristics.Add("Extreme waves in most open-ocean areas north of 35 deg are produced by these systems.")
        B.Characteristics.Add("Large waves tend to lie in region of storm with winds parallel to direction of storm movement.")
        B.Characteristics.Add("Predominant source of swell for most U.S. east coast and west coast areas.")
        A.Add(B)

        ' Index 14. Its heights 8.0, 12.0, 11.5 equal those of Scale 3 at index 9, and its periods
        ' run longer, 12.0 to 17.0.
        B = New WaveRecommendations
        B.Description = "Intense Extratropical Cyclone"
        B.Note1 = "Low pressure system formed outside tropics. Shapes are variable for weak and moderate strength storms, with intense storms tending to be elliptical or circular."
        B.SizeNote = ""
        B.Hmin = 8.0 : B.Hmax = 12.0 : B.Hrec = 11.5
        B.Tmin = 12.0 : B.Tmax = 17.0 : B.Trec = 15.0
        B.Characteristics.Add("Extreme waves in most open-ocean areas north of 35 deg are produced by these systems.")
        B.Characteristics.Add("Large waves tend to lie in region of storm with winds parallel to direction of storm movement.")
        B.Characteristics.Add("Predominant source of swell for most U.S. east coast and west coast areas.")
        A.Add(B)

        B = New WaveRecommendations
        B.Description = "Extreme Extratropical Cyclone"
        B.Note1 = "Low pressure system formed outside tropics. Shapes are variable for weak and moderate strength storms, with intense storms tending to be elliptical or circular."
        B.SizeNote = ""
        ' Hrec 17.0 sits 1.0 below Hmax 18.0, and Trec 17.5 is the midpoint of 15.0 and 20.0; both
        ' Hmax 18.0 and Tmax 20.0 are the largest in the list.
        B.Hmin = 13.0 : B.Hmax = 18.0 : B.Hrec = 17.0
        B.Tmin = 15.0 : B.Tmax = 20.0 : B.Trec = 17.5
        B.Characteristics.Add("Extreme waves in most open-ocean areas north of 35 deg are produced by these systems.")
        B.Characteristics.Add("Large waves tend to lie in region of storm with winds parallel to direction of storm movement.")
        B.Characteristics.Add("Predominant source of swell for most U.S. east coast and west coast areas.")
        A.Add(B)

        B = New WaveRecommendations
        ' Monsoonal winds is the last preset, at index 16.
        B.Description = "Monsoonal winds"
        B.Note1 = "Biannual outbursts of air from continental land masses"
        B.SizeNote = ""
        ' Hrec 6.5 is Hmax 7.0 minus 0.5, and Trec 9.0 is 2.0 below Tmax 11.0.
        B.Hmin = 4.0 : B.Hmax = 7.0 : B.Hrec = 6.5
        B.Tmin = 6.0 : B.Tmax = 11.0 : B.Trec = 9.0
        B.Characteristics.Add("Episodic wave generation can generate large wave conditions.")
        B.Characteristics.Add("Very important in the Indian Ocean, part of the Gulf of Mexico, and some U.S. east coast areas.")
        A.Add(B)

        ' The list always holds the same 17 presets in the order added, indices 0 to 16.
        Return A

    End Function


End Class
End Module
