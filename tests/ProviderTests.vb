Imports Galderel.Services.Weather.Data
Imports Xunit

''' <summary>
''' Calls Data.Provider directly against documents served by TestHost and checks the parsed objects,
''' the query each call sends, which calls are answered from the cache, and how error documents,
''' missing nodes and malformed XML become ServiceError values. Each test counts its requests
''' through RequestsFor, so each uses its own location id.
''' </summary>
Public Class ProviderTests

    <Fact>
    Public Sub GetCurrentConditionsParsesTheDocumentAndAnswersTheSecondCallFromTheCache()
        Dim id As String = Serve("CC-PARSE", Document())

        ' The provider returns Object, either a result or a ServiceError, so IsType both checks
        ' the kind and casts.
        Dim cc As CurrentConditions = Assert.IsType(Of CurrentConditions)(Provider.GetCurrentConditions(id, "p", "k", Units.Metric))

        ' The units come from the head element, with precipitation taken from ur and pressure from
        ' up.
        Assert.Equal({"C", "km", "km/h", "mm", "mb"}, {cc.UnitTemperature, cc.UnitDistance, cc.UnitSpeed, cc.UnitPrecipitation, cc.UnitPresure})
        Assert.Equal(New DateTime(2026, 3, 14, 16, 5, 0), cc.LastUpdate)
        Assert.Equal("Paris", cc.Location)
        ' Sunrise and sunset carry only a clock time, such as "7:45 AM", so they are expected on
        ' today's date.
        Assert.Equal(Today.AddHours(7).AddMinutes(45), cc.Sunrise)
        Assert.Equal(Today.AddHours(17).AddMinutes(30), cc.Sunset)
        Assert.Equal({48.86D, 2.35D}, {cc.Latitude, cc.Longitude})
        Assert.Equal({21, 19, 15, 300, 65, 4, 12}, {cc.Temperature, cc.RealFealTemperature, cc.WindSpeed, cc.WindDirection, cc.RelativeHumidity, cc.UVIndex, cc.DewPoint})
        Assert.Equal({1013.25D, 10.5D}, {cc.Pressure, cc.Visiblity})
        ' Spaces are removed from texts ("Partly Cloudy" gives "PartlyCloudy"), icons are padded
        ' to two digits ("5" gives "05"), and the trend "rising" gains the Pressure prefix.
        Assert.Equal({"PartlyCloudy", "05", "PressureRising", "WNW", "Medium", "09", "WaxingGibbous"},
                     {cc.Description, cc.Icon, cc.PressureDescription, cc.WindDirectionDescription, cc.UVDescription, cc.MoonIcon, cc.MoonDescription})
        Dim request As String = Assert.Single(RequestsFor(id))
        ' The query must keep this parameter order, with cc=* requesting current conditions.
        Assert.Contains("par=p&key=k&link=xoap&prod=xoap&cc=*&unit=m", request)

        ' A lower-case id returns the same instance without a new request, so the cache key
        ' ignores the id's case.
        Assert.Same(cc, Provider.GetCurrentConditions(id.ToLower, "p", "k", Units.Metric))
        Assert.Single(RequestsFor(id))
        ' A change of units is not served from the cache; it must send a new request with unit=s.
        Provider.GetCurrentConditions(id, "p", "k", Units.Standard)
        Assert.Contains("&unit=s", RequestsFor(id).Last)
    End Sub

    <Fact>
    Public Sub GetForecastGivesADayAndNightHalfForEachDayAndClampsTheLength()
        Dim id As String = Serve("FC-PARSE", Document())

        Dim fc As Forecast = Assert.IsType(Of Forecast)(Provider.GetForecast(id, "p", "k", Units.Standard, 9))

        ' A length of 9 is sent as dayf=5, yet the document holds only two days, so Days follows
        ' the document.
        Assert.Contains("&unit=s&dayf=5", Assert.Single(RequestsFor(id)))
        Assert.Equal("Paris", fc.Location)
        ' Units.Standard was asked, but the unit strings still come from the document's head,
        ' which says C.
        Assert.Equal("C", fc.UnitTemperature)
        Assert.Equal(New DateTime(2026, 3, 14, 16, 5, 0), fc.LastUpdate)
        Assert.Equal({"Saturday", "Sunday"}, fc.Days.Select(Function(d) d.Name))
        Dim day As ForecastDay = fc.Days(0)
        ' The night half of the first day has speed 0 and direction 0, which must parse as zeros
        ' rather than fail.
        Assert.Equal({22, 11, 10, 90, 20, 60, 0, 0, 10, 80},
                     {day.MaxTemperature, day.MinTemperature, day.DayWindSpeed, day.DayWindDirection, day.DayPrecipitation, day.DayRelativeHumidity,
                      day.NightWindSpeed, day.NightWindDirection, day.NightPrecipitation, day.NightRelativeHumidity})
        Assert.Equal({"30", "PartlyCloudy", "E", "33", "MostlyClear", "CALM"},
                     {day.DayIcon, day.DayDescription, day.DayWindDirectionDescription, day.NightIcon, day.NightDescription, day.NightWindDirectionDescription})
        Assert.Equal(Today.AddHours(17).AddMinutes(32), fc.Days(1).Sunset)

        ' A length of 0 is raised to dayf=1 and sent as a new request, which is then repeated for
        ' metric units.
        Provider.GetForecast(id, "p", "k", Units.Standard, 0)
        Assert.Contains("&unit=s&dayf=1", RequestsFor(id).Last)
        Provider.GetForecast(id, "p", "k", Units.Metric, 0)
        Assert.Contains("&unit=m&dayf=1", RequestsFor(id).Last)
    End Sub

    <Fact>
    Public Sub GetDirectionResourceLooksUpVarAndCalmWholeAndOtherTagsLetterByLetter()
        ' " var " matches after trimming and without regard to case, while "wnw" has no whole-word
        ' match and is built letter by letter.
        Assert.Equal(Text("DirectionVAR"), Provider.GetDirectionResource(" var "))
        Assert.Equal(Text("DirectionCALM"), Provider.GetDirectionResource("CALM"))
        Assert.Equal(Text("DirectionW") & Text("DirectionN") & Text("DirectionW"), Provider.GetDirectionResource("wnw"))
        ' A blank tag gives an empty string rather than an exception.
        Assert.Equal(String.Empty, Provider.GetDirectionResource("  "))
    End Sub

    <Fact>
    Public Sub AnErrorDocumentGivesAServiceErrorWithItsTypeAndText()
        Dim document As XElement = <error><err type="2">Invalid location provided</err></error>
        Dim id As String = Serve("ERR-SERVICE", document)

        For Each result As Object In {Provider.GetCurrentConditions(id, "p", "k", Units.Metric), Provider.GetForecast(id, "p", "k", Units.Metric, 3)}
            Dim err As ServiceError = Assert.IsType(Of ServiceError)(result)
            Assert.Equal(2, err.Code)
            Assert.Equal("Invalid location provided", err.Description)
        Next
        Provider.GetCurrentConditions(id, "p", "k", Units.Metric)
        ' Two calls above and this one make three requests, so error results are not cached.
        Assert.Equal(3, RequestsFor(id).Length)
    End Sub

    <Fact>
    Public Sub AMissingNodeOrMalformedXmlGivesCodeZeroWithTheUnexpectedErrorText()
        Dim noLocation As XElement = Document()
        noLocation.<loc>.Remove()
        Dim noParts As XElement = Document()
        ' Removes the night half of the last day, so the forecast finds a day with only one part.
        noParts...<part>.Last.Remove()
        ' Keeps the part of the UnexpectedError format string before its first placeholder, so the
        ' check works whatever detail is filled in.
        Dim prefix As String = Text("UnexpectedError").Split("{"c)(0)

        For Each result As Object In {Provider.GetCurrentConditions(Serve("ERR-NOLOC", noLocation), "p", "k", Units.Metric),
                                      Provider.GetForecast(Serve("ERR-NOPART", noParts), "p", "k", Units.Metric, 3),
                                      Provider.GetCurrentConditions(Serve("ERR-MALFORMED", "<weather><cc>"), "p", "k", Units.Metric)}
            Dim err As ServiceError = Assert.IsType(Of ServiceError)(result)
            Assert.Equal(0, err.Code)
            Assert.StartsWith(prefix, err.Description)
            ' Some detail must follow the fixed prefix, so the format string has been filled.
            Assert.True(err.Description.Length > prefix.Length)
        Next
    End Sub

End Class
