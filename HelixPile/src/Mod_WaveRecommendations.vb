''' <summary>
''' Supplies a fixed catalogue of storm and wind-system categories. Each category pairs an
''' Hmin/Hmax/Hrec triple and a Tmin/Tmax/Trec triple with descriptive text. The nested class is a
''' plain record of public fields, and its shared factory is the only code here that fills them;
''' nothing in this module reads or computes with the numbers. Each call to the factory builds a new
''' list of new objects, so a caller may edit or reorder what it gets back without changing the
''' result of a later call.
''' </summary>
Module Mod_WaveRecommendations
    ''' <summary>
    ''' A mutable record for one category. Its fields are public and unvalidated, so any consistency
    ''' between the numeric fields comes only from the data the factory writes.
    ''' </summary>
    Public Class WaveRecommendations
        ''' <summary>
        ''' Label text for the category, such as "Tropical storm". Each factory entry has a distinct
        ''' label, although the Scale 4 and Scale 5 hurricane entries otherwise carry identical
        ''' numbers.
        ''' </summary>
        Public Description As String
        ''' <summary>
        ''' A short definition sentence. Entries of one family repeat it word for word, for example
        ''' all five hurricane scales and all four extratropical cyclone strengths.
        ''' </summary>
        Public Note1 As String
        ''' <summary>
        ''' Free-text extent. The factory sets it to an empty string, not Nothing, for every entry
        ''' from "Tropical storm" onward, so code that displays it should test for empty text.
        ''' </summary>
        Public SizeNote As String
        ''' <summary>
        ''' Starts as an empty list, so a record built without the factory never holds Nothing here.
        ''' The factory replaces this list with one made by ToList from a string array, holding
        ''' between one and four lines per entry.
        ''' </summary>
        Public Characteristics As New List(Of String)
        ''' <summary>
        ''' No factory entry assigns this field, so it stays Nothing on every record the factory
        ''' returns.
        ''' </summary>
        Public LocationDescription As String
        ''' <summary>
        ''' In every factory entry Hmin &lt; Hrec &lt; Hmax. In 12 of the 17 entries, Hrec sits 0.5
        ''' below Hmax: "Tropical storm" gives 5, 8 and 7.5. The other five entries break that
        ''' pattern, for example 0.5, 1.5 and 1.4, or 13, 18 and 17, so Hrec cannot be derived from
        ''' the bounds.
        ''' </summary>
        Public Hmin As Double
        ''' <summary>
        ''' Across the catalogue, Hmax runs from 1.5 for the small systems up to 18 for "Extreme
        ''' Extratropical Cyclone".
        ''' </summary>
        Public Hmax As Double
        Public Hrec As Double
        ''' <summary>
        ''' In every factory entry Tmin &lt; Trec &lt; Tmax, but the gap varies. Sea breeze has 3, 4
        ''' and 3.5, while the extreme cyclone has 15, 20 and 17.5, so no fixed offset links Trec to
        ''' the bounds.
        ''' </summary>
        Public Tmin As Double
        ''' <summary>
        ''' Tmax ranges from 3.0 for "Individual thunderstorm" up to 20 for "Extreme Extratropical
        ''' Cyclone".
        ''' </summary>
        Public Tmax As Double
        Public Trec As Double
        ''' <summary>
        ''' A shared factory that needs no instance and returns 17 entries in a fixed order. The
        ''' order is two thunderstorm types, sea breeze, lee waves, frontal squall lines, tropical
        ''' depression, tropical storm, hurricane scales 1 to 5, then four extratropical cyclones
        ''' from weak to extreme, and finally monsoonal winds. Any caller that indexes the list by
        ''' position depends on this order.
        ''' </summary>
        Public Shared Function SetDefaultCEM() As List(Of WaveRecommendations)
            ' Each entry uses an object initializer, so the field initializer's empty
            ' Characteristics list is created first and then overwritten. Because every list and
            ' object is created inside this call, two calls never share instances. Within each
            ' family, Hmin never decreases: hurricane scales give 4, 6, 8, 10 and 10, and the
            ' extratropical cyclones give 3, 5, 8 and 13.
            Return New List(Of WaveRecommendations) From {
                New WaveRecommendations With {.Description = "Individual thunderstorm", .Note1 = "No significant horizontal rotation", .SizeNote = "1-10 km", .Hmin = 0.5, .Hmax = 1.5, .Hrec = 1.4, .Tmin = 1.5, .Tmax = 3.0, .Trec = 2.8, .Characteristics = {"Very steep waves", "Waves can become relatively large if storm spped and group velocity of spectral peak are nearly equal", "Can be a threat to some operations in open-ocean coastal, and inland waters"}.ToList()},
                New WaveRecommendations With {.Description = "Supercell thunderstorm", .Note1 = "Begins to exhibit some rotation", .SizeNote = "5-20 km", .Hmin = 2, .Hmax = 3, .Hrec = 2.9, .Tmin = 3, .Tmax = 6, .Trec = 5, .Characteristics = {"Very steep waves", "Waves can become relatively large if storm spped and group velocity of spectral peak are nearly equal", "Can pose a serious threat to some operations in open-ocean, coastal, and inland waters"}.ToList()},
                New WaveRecommendations With {.Description = "Sea breeze", .Note1 = "Thermally driven near-coast winds", .SizeNote = "10-100 km", .Hmin = 0.5, .Hmax = 1.5, .Hrec = 1.4, .Tmin = 3, .Tmax = 4, .Trec = 3.5, .Characteristics = {"Waves of intermediate steepness", "Can modify local wave conditions when superposed on synoptic systems.", "Can affect some coastal operations."}.ToList()},
                New WaveRecommendations With {.Description = "Lee waves", .Note1 = "Spin-off eddies due to interactions between synoptic winds and coastal topography", .SizeNote = "10s of km", .Hmin = 0.5, .Hmax = 1.5, .Hrec = 1.4, .Tmin = 2, .Tmax = 5, .Trec = 4.5, .Characteristics = {"Generates waves that can deviate significantly in directions from synoptic conditions.", "Can affect coastal wave climates."}.ToList()},
                New WaveRecommendations With {.Description = "Front squall lines", .Note1 = "Organized lines of thunderstorms within a frontal area", .SizeNote = "100s of km and 10km across", .Hmin = 1, .Hmax = 5, .Hrec = 4.5, .Tmin = 4, .Tmax = 7, .Trec = 6, .Characteristics = {"Can create severe hazards to coastal and offshore operations.", "Can generate extreme wave conditions for inland waters.", "Waves can become quite large if frontal area becomes stationary or if a rate of frontal movement matches wave velocity of spectral peak. Can create significant addition to existing synoptic scale waves."}.ToList()},
                New WaveRecommendations With {.Description = "Tropical depression", .Note1 = "Weakly circulating tropical system with winds under 45 mph", .SizeNote = "10-100 km", .Hmin = 1, .Hmax = 4, .Hrec = 3.5, .Tmin = 4, .Tmax = 8, .Trec = 7, .Characteristics = {"Squall lines superposed on background winds can produce confused, steep waves."}.ToList()},
                New WaveRecommendations With {.Description = "Tropical storm", .Note1 = "Circulating tropical system with winds over 45 mph and less than 75 mph", .SizeNote = "", .Hmin = 5, .Hmax = 8, .Hrec = 7.5, .Tmin = 5, .Tmax = 9, .Trec = 8, .Characteristics = {"Very steep seas.", "Highest waves in squall lines."}.ToList()},
                New WaveRecommendations With {.Description = "Hurricane Simpson Scale 1", .Note1 = "Intense circulating storm of tropical origin with wind speeds over 75 mph. Shape is usually roughly circular.", .SizeNote = "", .Hmin = 4.0, .Hmax = 8, .Hrec = 7.5, .Tmin = 7, .Tmax = 11, .Trec = 10, .Characteristics = {"Can produce large wave heights.", "Direction near storm center are very short-crested and confused", "Highest waves are typically found in the right rear quadrant of storm.", "Wave conditions are primarily affected by storm intensity, size, and forward speed, and in weaker storms by interactions with other synoptic scale and large-scale features."}.ToList()},
                New WaveRecommendations With {.Description = "Hurricane Simpson Scale 2", .Note1 = "Intense circulating storm of tropical origin with wind speeds over 75 mph. Shape is usually roughly circular.", .SizeNote = "", .Hmin = 6.0, .Hmax = 10, .Hrec = 9.5, .Tmin = 9, .Tmax = 12, .Trec = 11, .Characteristics = {"Can produce large wave heights.", "Direction near storm center are very short-crested and confused", "Highest waves are typically found in the right rear quadrant of storm.", "Wave conditions are primarily affected by storm intensity, size, and forward speed, and in weaker storms by interactions with other synoptic scale and large-scale features."}.ToList()},
                New WaveRecommendations With {.Description = "Hurricane Simpson Scale 3", .Note1 = "Intense circulating storm of tropical origin with wind speeds over 75 mph. Shape is usually roughly circular.", .SizeNote = "", .Hmin = 8.0, .Hmax = 12, .Hrec = 11.5, .Tmin = 11, .Tmax = 13, .Trec = 12, .Characteristics = {"Can produce large wave heights.", "Direction near storm center are very short-crested and confused", "Highest waves are typically found in the right rear quadrant of storm.", "Wave conditions are primarily affected by storm intensity, size, and forward speed, and in weaker storms by interactions with other synoptic scale and large-scale features."}.ToList()},
                New WaveRecommendations With {.Description = "Hurricane Simpson Scale 4", .Note1 = "Intense circulating storm of tropical origin with wind speeds over 75 mph. Shape is usually roughly circular.", .SizeNote = "", .Hmin = 10.0, .Hmax = 14, .Hrec = 13.5, .Tmin = 12, .Tmax = 15, .Trec = 14, .Characteristics = {"Can produce large wave heights.", "Direction near storm center are very short-crested and confused", "Highest waves are typically found in the right rear quadrant of storm.", "Wave conditions are primarily affected by storm intensity, size, and forward speed, and in weaker storms by interactions with other synoptic scale and large-scale features."}.ToList()},
                New WaveRecommendations With {.Description = "Hurricane Simpson Scale 5", .Note1 = "Intense circulating storm of tropical origin with wind speeds over 75 mph. Shape is usually roughly circular.", .SizeNote = "", .Hmin = 10.0, .Hmax = 14, .Hrec = 13.5, .Tmin = 12, .Tmax = 15, .Trec = 14, .Characteristics = {"Can produce large wave heights.", "Direction near storm center are very short-crested and confused", "Highest waves are typically found in the right rear quadrant of storm.", "Wave conditions are primarily affected by storm intensity, size, and forward speed, and in weaker storms by interactions with other synoptic scale and large-scale features."}.ToList()},
                New WaveRecommendations With {.Description = "Weak Extratropical Cyclone", .Note1 = "Low pressure system formed outside tropics. Shapes are variable for weak and moderate strength storms, with intense storms tending to be elliptical or circular.", .SizeNote = "", .Hmin = 3.0, .Hmax = 5, .Hrec = 4.5, .Tmin = 5, .Tmax = 10, .Trec = 8, .Characteristics = {"Extreme waves in most open-ocean areas north of 35 deg are produced by these systems.", "Large waves tend to lie in region of storm with winds parallel to direction of storm movement.", "Predominant source of swell for most U.S. east coast and west coast areas."}.ToList()},
                New WaveRecommendations With {.Description = "Moderate Extratropical Cyclone", .Note1 = "Low pressure system formed outside tropics. Shapes are variable for weak and moderate strength storms, with intense storms tending to be elliptical or circular.", .SizeNote = "", .Hmin = 5, .Hmax = 8, .Hrec = 7.5, .Tmin = 9, .Tmax = 13, .Trec = 11, .Characteristics = {"Extreme waves in most open-ocean areas north of 35 deg are produced by these systems.", "Large waves tend to lie in region of storm with winds parallel to direction of storm movement.", "Predominant source of swell for most U.S. east coast and west coast areas."}.ToList()},
                New WaveRecommendations With {.Description = "Intense Extratropical Cyclone", .Note1 = "Low pressure system formed outside tropics. Shapes are variable for weak and moderate strength storms, with intense storms tending to be elliptical or circular.", .SizeNote = "", .Hmin = 8, .Hmax = 12, .Hrec = 11.5, .Tmin = 12, .Tmax = 17, .Trec = 15, .Characteristics = {"Extreme waves in most open-ocean areas north of 35 deg are produced by these systems.", "Large waves tend to lie in region of storm with winds parallel to direction of storm movement.", "Predominant source of swell for most U.S. east coast and west coast areas."}.ToList()},
                New WaveRecommendations With {.Description = "Extreme Extratropical Cyclone", .Note1 = "Low pressure system formed outside tropics. Shapes are variable for weak and moderate strength storms, with intense storms tending to be elliptical or circular.", .SizeNote = "", .Hmin = 13, .Hmax = 18, .Hrec = 17, .Tmin = 15, .Tmax = 20, .Trec = 17.5, .Characteristics = {"Extreme waves in most open-ocean areas north of 35 deg are produced by these systems.", "Large waves tend to lie in region of storm with winds parallel to direction of storm movement.", "Predominant source of swell for most U.S. east coast and west coast areas."}.ToList()},
                New WaveRecommendations With {.Description = "Monsoonal winds", .Note1 = "Biannual outbursts of air from continental land masses", .SizeNote = "", .Hmin = 4, .Hmax = 7, .Hrec = 6.5, .Tmin = 6, .Tmax = 11, .Trec = 9, .Characteristics = {"Episodic wave generation can generate large wave conditions.", "Very important in the Indian Ocean, part of the Gulf of Mexico, and some U.S. east coast areas."}.ToList()}
            }
        End Function
    End Class
End Module
