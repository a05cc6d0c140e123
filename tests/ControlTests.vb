Imports System.Reflection
Imports System.Text.RegularExpressions
Imports System.Web
Imports Xunit

''' <summary>
''' Renders the CurrentConditions and Forecast web controls against documents served by TestHost and
''' checks the HTML they produce: text and icons taken from the document, resource strings for
''' descriptions and directions, encoding of service text, the Show and icon-type switches, and the
''' embedded images. Each test gives its controls their own location ids, so the request log and the
''' provider's per-id cache keep the tests apart.
''' </summary>
Public Class ControlTests

    <Fact>
    Public Sub CurrentConditionsRendersTheObservationWithItsWordsAndIcons()
        ' IconFolder has no trailing slash here, while the Forecast test gives "img/"; both are
        ' expected to render "img/Weather/...", so exactly one slash must separate the folder from
        ' the icon path.
        Dim control As New Controls.CurrentConditions With {.Location = Serve("CTL-CC", Document()), .Units = Data.Units.Metric, .IconFolder = "img"}

        Dim html As String = Render(control)

        ' Only one request may reach the listener for this id, and it must carry unit=m because
        ' Units is Metric.
        Assert.Contains("&unit=m", Assert.Single(RequestsFor(control.Location)))
        Assert.Contains("<div class=""weather-location"">Paris</div>", html)
        ' The document's icon "5" is expected as the two-digit "05", and the alt text is the
        ' description "Partly Cloudy" with its space removed.
        Assert.Contains("<img src=""img/Weather/05.png"" alt=""PartlyCloudy""/>", html)
        Assert.Contains("<div class=""weather-temperature"">21&deg;C</div>", html)
        Assert.Contains(String.Format("<div class=""weather-description"">{0}</div>", Text("PartlyCloudy")), html)
        Assert.Contains(String.Format("<td class=""weather-detail-label"">{0}:</td><td class=""weather-detail-data"">15 km/h</td>", Text("WindSpeed")), html)
        ' The wind's "WNW" is spelled out letter by letter through the direction resources, giving
        ' W, N, W after the 300 degrees.
        Assert.Contains(String.Format("300&deg; {0}{1}{0}", Text("DirectionW"), Text("DirectionN")), html)
        ' The pressure trend "rising" becomes the PressureRising key, which supplies both the alt
        ' and the title of the icon.
        Assert.Contains(String.Format("<img src=""img/Other/02.png"" alt=""{0}"" title=""{0}"" class=""weather-presure-icon""/>", Text("PressureRising")), html)
        Assert.Contains(String.Format("<img src=""img/Other/04.png"" alt=""{0}"" title=""{0}"" class=""weather-uvindex-icon""/>4", Text("Medium")), html)
        Assert.Contains(String.Format("<img src=""img/Moon/09.png"" alt=""WaxingGibbous""/></td><td class=""weather-moon-data"">{0}</td>", Text("WaxingGibbous")), html)
        ' The logo is fetched through WebResource.axd, so the control must point at the embedded
        ' image rather than a file under IconFolder.
        Assert.Matches("<img src=""[^""]*WebResource\.axd\?[^""]+"" alt=""" & Text("TheWeatherChannel") & """", html)
    End Sub

    <Fact>
    Public Sub ForecastRendersABlockPerDayMarksTheLastAndShowsTheLegend()
        Dim named As XElement = Document()
        ' A name with angle brackets and a comma tests both trimming and encoding: "Paris <Orly>,
        ' France" is cut at the comma to "Paris <Orly>" and then HTML-encoded to "Paris
        ' &lt;Orly&gt;".
        named.<loc>.<dnam>.Value = "Paris <Orly>, France"
        Dim control As New Controls.Forecast With {.Location = Serve("CTL-FC", named), .Length = 2, .IconFolder = "img/"}

        Dim html As String = Render(control)

        Assert.Contains("<div class=""weather-location"">Paris &lt;Orly&gt;</div>", html)
        ' Collects only the opening of each day block up to its title, in order, so the assertion
        ' below checks the count, the order and which block carries the last-day class.
        Dim blocks As String() = Regex.Matches(html, "<div class=""weather-day( weather-day-last)?""><div class=""weather-day-title"">[^<]*<").Cast(Of Match).Select(Function(m) m.Value).ToArray
        ' With Length 2 there are two blocks, and only the second adds weather-day-last; the
        ' titles are the resource strings named by each day's t attribute.
        Assert.Equal({String.Format("<div class=""weather-day""><div class=""weather-day-title"">{0}<", Text("Saturday")),
                      String.Format("<div class=""weather-day weather-day-last""><div class=""weather-day-title"">{0}<", Text("Sunday"))}, blocks)
        Assert.Contains(String.Format("<div class=""weather-day-subtitle"">{0}</div><div class=""weather-icon""><img src=""img/Weather/30.png"" alt=""PartlyCloudy""/></div>", Text("Day")), html)
        ' The night half pairs the day's low of 11 with its own description, "Mostly Clear"
        ' becoming the MostlyClear key.
        Assert.Contains(String.Format("<div class=""weather-temperature"">11&deg;C</div><div class=""weather-description"">{0}</div>", Text("MostlyClear")), html)
        ' The night wind has speed 0 and text CALM, so it renders as 0 degrees followed by the
        ' DirectionCALM string.
        Assert.Contains(String.Format(">0&deg; {0}</td></tr>", Text("DirectionCALM")), html)
        Assert.Contains(String.Format("<img src=""img/Other/08.png"" alt=""{0}""/></td><td class=""weather-forecast-legend-data"">{1}</td>", Text("Temperature"), Text("ForecastLegend")), html)
        Assert.Contains("WebResource.axd?", html)
    End Sub

    <Fact>
    Public Sub TheAssemblyServesTheLogoAndToolboxBitmaps()
        Dim library As Assembly = GetType(Controls.CurrentConditions).Assembly

        ' The assembly must declare exactly one WebResource, the logo in AssemblyInfo.vb.
        Dim logo As UI.WebResourceAttribute = Assert.Single(library.GetCustomAttributes(Of UI.WebResourceAttribute))
        Assert.Equal({"Galderel.Services.Weather.WeatherChannel.png", "image/png"}, {logo.WebResource, logo.ContentType})
        For Each name As String In {logo.WebResource, "Galderel.Services.Weather.CurrentConditions.png", "Galderel.Services.Weather.Forecast.png"}
            Using stream As IO.Stream = library.GetManifestResourceStream(name)
                Dim signature(7) As Byte
                ' GetManifestResourceStream gives Nothing for a name that is not embedded, so a
                ' missing bitmap fails here on Read rather than on the signature check.
                stream.Read(signature, 0, 8)
                Assert.Equal(New Byte() {137, 80, 78, 71, 13, 10, 26, 10}, signature)
            End Using
        Next
    End Sub

    <Fact>
    Public Sub AServiceErrorRendersOnlyTheEncodedErrorDiv()
        ' The escaped text parses to "<b>No key</b>", so the expected output proves the controls
        ' HTML-encode the service message before writing it.
        Dim document As XElement = <error><err type="1">&lt;b&gt;No key&lt;/b&gt;</err></error>
        Dim current As New Controls.CurrentConditions With {.Location = Serve("CTL-ERR", document)}
        Dim forecast As New Controls.Forecast With {.Location = Serve("CTL-ERR-FC", document)}

        For Each control As UI.Control In {current, forecast}
            ' Line feeds and tabs are stripped so that only the markup is compared; nothing but
            ' the wrapper div and the error div may remain.
            Assert.Equal("<div><div class=""weather-error"">&lt;b&gt;No key&lt;/b&gt;</div></div>", Render(control).Replace(vbLf, String.Empty).Replace(vbTab, String.Empty))
        Next
    End Sub

    <Fact>
    Public Sub TheShowPropertiesLeaveTheirPartsOut()
        ' Turning the Show switches off must drop the details, moon, legend and logo sections
        ' while the temperature still renders.
        Dim current As New Controls.CurrentConditions With {.Location = Serve("CTL-HIDE-CC", Document()), .ShowDetails = False, .ShowMoonInfo = False, .ShowWeatherLogo = False}
        Dim forecast As New Controls.Forecast With {.Location = Serve("CTL-HIDE-FC", Document()), .ShowDetails = False, .ShowLegend = False, .ShowWeatherLogo = False}

        For Each html As String In {Render(current), Render(forecast)}
            Assert.Contains("weather-temperature", html)
            Assert.DoesNotContain("weather-detail-content", html)
            Assert.DoesNotContain("weather-moon", html)
            Assert.DoesNotContain("weather-forecast-legend", html)
            Assert.DoesNotContain("weather-channel", html)
        Next
    End Sub

    <Fact>
    Public Sub GifIconTypesRenderGifIcons()
        ' No IconFolder is set, so the image paths are expected to start at "/".
        Dim current As New Controls.CurrentConditions With {.Location = Serve("CTL-GIF-CC", Document()), .WeatherIconType = Data.IconTypes.Gif, .MoonIconType = Data.IconTypes.Gif}
        Dim forecast As New Controls.Forecast With {.Location = Serve("CTL-GIF-FC", Document()), .WeatherIconType = Data.IconTypes.Gif}

        Dim currentHtml As String = Render(current)
        Dim forecastHtml As String = Render(forecast)

        Assert.Contains("<img src=""/Weather/05.gif""", currentHtml)
        Assert.Contains("<img src=""/Moon/09.gif""", currentHtml)
        Assert.Contains("<img src=""/Weather/30.gif""", forecastHtml)
        Assert.Contains("<img src=""/Weather/33.gif""", forecastHtml)
        ' With Gif chosen, no PNG path may remain for the forecast's day icon.
        Assert.DoesNotContain("/Weather/30.png", forecastHtml)
    End Sub

End Class
