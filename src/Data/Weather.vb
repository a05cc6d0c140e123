' Fetches current conditions or a multi-day forecast for a location from a remote XML weather feed
' over HTTP, maps the XML into CurrentConditions or Forecast objects, and keeps them in the
' ASP.NET cache. Both public fetch methods follow one path: build a cache key from the upper-cased
' location and options; on a miss, download and load the XML; turn a feed-reported error into a
' ServiceError; otherwise read the head, loc and cc or dayf elements through the private parsing
' helpers, then cache and return the result. Exceptions raised inside a fetch's Try block come
' back as a ServiceError with Code 0. GetDirectionResource separately turns wind direction codes
' into localized text from the Weather resources.
Imports System.Xml
Imports System.Net
Imports System.Globalization
Imports System.IO
Imports System.Drawing

Namespace Data
    ''' <summary>
    ''' A value is sent to the feed as a unit code: Standard as "s" and Metric as "m". Any other
    ''' value, including an unset 0, falls through to "s".
    ''' </summary>
    Public Enum Units
        Standard = 1
        Metric = 2
    End Enum

    ''' <summary>
    ''' Members start at 1, so a default-initialized IconTypes value (0) matches neither member.
    ''' </summary>
    Public Enum IconTypes
        Png = 1
        Gif = 2
    End Enum

    ''' <summary>
    ''' Galderel.Services.Weather.Data.Provider static class provider provides methods for accessing weather.com service.
    ''' </summary>
    ''' <remarks>This class provides result wrapped in service objects, not directly business objects. 
    ''' This is because the reasons why you would use this class over simple weather.com widgets in most cases
    ''' are flexibility, customization and in some cases security. That is why you would almost certanly be rewriting
    ''' methods in class that uses this class, to meet your requirements.</remarks>
    Public Module Provider
        ''' <summary>
        ''' Factory method for getting current weather conditions
        ''' </summary>
        ''' <param name="location">weather.com identifier for location</param>
        ''' <param name="partnerID">Partner ID from weather.com</param>
        ''' <param name="key">Key from wather.com</param>
        ''' <param name="units">Units for temperature, speed, precipitation, and pressure</param>
        ''' <remarks>HTTP cache is implemented by default based on recomendation from weather.com service 
        ''' that requires data update every 30 minutes</remarks>
        Public Function GetCurrentConditions(ByVal location As String, ByVal partnerID As String, ByVal key As String, ByVal units As Units) As Object
            ' Returns a CurrentConditions on success or a ServiceError on failure, so the caller
            ' must type-check the Object result.
            Try
                ' The location is upper-cased so that "abc" and "ABC" share one cache entry. The
                ' units are part of the key, so each unit system has its own entry.
                Dim cacheKey As String = String.Format("CurrentConditions-{0}-{1}", location.ToUpper, units)
                ' Cache access goes through HttpContext.Current, so this only works during an
                ' ASP.NET request. Outside one, the Nothing context throws and the catch below
                ' returns a Code 0 ServiceError.
                If Web.HttpContext.Current.Cache(cacheKey) Is Nothing Then
                    Dim baseUri As String = "http://xoap.weather.com/weather/local/{0}"
                    Dim doc As New XmlDocument
                    Dim header As XmlNode
                    Dim locationNode As XmlNode
                    Dim current As XmlNode
                    Dim client As New WebClient
                    Dim sUnits As String
                    Dim xml As String
                    Select Case units
                        Case units.Standard
                            sUnits = "s"
                        Case units.Metric
                            sUnits = "m"
                        Case Else
                            sUnits = "s"
                    End Select
                    ' The query string carries the caller's partner ID and key, plus fixed request
                    ' flags and the unit code chosen above.
                    client.QueryString.Add("par", partnerID)
                    client.QueryString.Add("key", key)
                    client.QueryString.Add("link", "xoap")
                    client.QueryString.Add("prod", "xoap")
                    client.QueryString.Add("cc", "*")
                    client.QueryString.Add("unit", sUnits)

                    ' DownloadString appends the QueryString collection to this address and blocks
                    ' until the whole response has been read.
                    xml = client.DownloadString(String.Format(baseUri, location))
                    ' Clearing the resolver stops LoadXml from fetching any external DTD or entity
                    ' that the response refers to.
                    doc.XmlResolver = Nothing
                    doc.LoadXml(xml)
                    ' Any element named error anywhere in the response marks a service-side
                    ' failure. The code and message then come from the first err element, whose
                    ' type attribute must parse as an integer; otherwise CInt throws and the catch
                    ' returns Code 0. Error results are not cached, so the next call downloads
                    ' again.
                    If doc.GetElementsByTagName("error").Count > 0 Then
                        'weather.com returned error
                        Dim err As New ServiceError
                        Dim errorNode As XmlNode = doc.GetElementsByTagName("err")(0)

                        err.Code = CInt(errorNode.Attributes("type").InnerText)
                        err.Description = errorNode.InnerText
                        client.Dispose()

                        Return err
                    End If
                    ' Each section is the first element of that name. If one is missing, the
                    ' variable is Nothing and the ChildNodes check below throws, which ends in the
                    ' Code 0 ServiceError.
                    header = doc.GetElementsByTagName("head")(0)
                    current = doc.GetElementsByTagName("cc")(0)
                    locationNode = doc.GetElementsByTagName("loc")(0)

                    Dim cc As New CurrentConditions
                    ' An empty head leaves the unit fields at their defaults. A head with children
                    ' must hold all five of ut, ud, us, ur and up, because a missing one yields
                    ' Nothing and InnerText throws.
                    If header.ChildNodes.Count > 0 Then
                        cc.UnitTemperature = header("ut").InnerText
                        cc.UnitDistance = header("ud").InnerText
                        cc.UnitSpeed = header("us").InnerText
                        cc.UnitPrecipitation = header("ur").InnerText
                        cc.UnitPresure = header("up").InnerText
                    End If

                    If current.ChildNodes.Count() > 0 Then
                        ' Numeric fields go through GetIntegerFromString or GetDecimalFromString,
                        ' which turn unparsable text such as "N/A" into 0. A 0 can therefore mean
                        ' a real zero or missing data.
                        cc.LastUpdate = GetDateFromLSUP(current("lsup").InnerText)
                        cc.Temperature = GetIntegerFromString(current("tmp").InnerText)
                        cc.RealFealTemperature = GetIntegerFromString(current("flik").InnerText)
                        cc.Description = CleanResourceString(current("t").InnerText)
                        cc.Icon = GetIcon(current("icon").InnerText)
                        cc.Pressure = GetDecimalFromString(current("bar")("r").InnerText)
                        ' Pressure trend text becomes a resource-style key; for example, "rising"
                        ' becomes "PressureRising".
                        cc.PressureDescription = GetPresureIcon(current("bar")("d").InnerText)
                        cc.WindSpeed = GetIntegerFromString(current("wind")("s").InnerText)
                        cc.WindDirection = GetIntegerFromString(current("wind")("d").InnerText)
                        cc.WindDirectionDescription = current("wind")("t").InnerText
                        cc.RelativeHumidity = GetIntegerFromString(current("hmid").InnerText)
                        cc.Visiblity = GetDecimalFromString(current("vis").InnerText)
                        cc.UVIndex = GetIntegerFromString(current("uv")("i").InnerText)
                        cc.UVDescription = CleanResourceString(current("uv")("t").InnerText)
                        cc.DewPoint = GetIntegerFromString(current("dewp").InnerText)
                        cc.MoonIcon = GetIcon(current("moon")("icon").InnerText)
                        cc.MoonDescription = CleanResourceString(current("moon")("t").InnerText)
                    Else
                        ' With an empty cc block, only the icon is set (to the code NA), and every
                        ' other condition field keeps its default.
                        cc.Icon = GetIcon("NA")
                    End If

                    If locationNode.ChildNodes.Count > 0 Then
                        ' Only the text before the first comma of the display name is kept, so
                        ' "City, Region" becomes "City". A name without a comma is kept whole.
                        cc.Location = locationNode("dnam").InnerText.Split(","c)(0)
                        ' Sunrise and sunset carry today's local date, not the date of the report,
                        ' because GetTimeFromString builds them from Now.
                        cc.Sunrise = GetTimeFromString(locationNode("sunr").InnerText)
                        cc.Sunset = GetTimeFromString(locationNode("suns").InnerText)
                        cc.Longitude = GetDecimalFromString(locationNode("lon").InnerText)
                        cc.Latitude = GetDecimalFromString(locationNode("lat").InnerText)
                    End If
                    client.Dispose()
                    ' The result is cached for 25 minutes from now, with no sliding expiration
                    ' (TimeSpan.Zero) and no dependency, so callers with the same key share one
                    ' download per window.
                    Web.HttpContext.Current.Cache.Insert(cacheKey, cc, Nothing, Now.AddMinutes(25), TimeSpan.Zero)

                    Return cc
                Else
                    Return CType(Web.HttpContext.Current.Cache(cacheKey), CurrentConditions)
                End If
            Catch ex As Exception
                ' Code 0 marks failures caught here, such as network errors, XML parsing errors,
                ' missing elements, bad conversions or no HttpContext. The exception message is
                ' placed into the UnexpectedError format string.
                Dim err As New ServiceError
                err.Code = 0
                err.Description = String.Format(My.Resources.Weather.UnexpectedError, ex.Message)
                Return err
            End Try

        End Function

        ''' <summary>
        ''' Factory method for getting forecast for one of the following 5 days
        ''' </summary>
        ''' <param name="location">weather.com identifier for location</param>
        ''' <param name="partnerID">Partner ID from weather.com</param>
        ''' <param name="key">Key from wather.com</param>
        ''' <param name="units">Units for temperature, speed, precipitation, and pressure</param>
        ''' <param name="length">Number of days for forecast on of 1 - 5</param>
        ''' <remarks>HTTP cache is implemented by default based on recomendation from weather.com service 
        ''' that requires data update 7 times a day</remarks>
        Public Function GetForecast(ByVal location As String, ByVal partnerID As String, ByVal key As String, ByVal units As Units, ByVal length As Int16) As Object
            ' Follows the same flow as GetCurrentConditions but also reads the dayf block into
            ' ForecastDay objects. The requested length is part of the cache key, so different day
            ' counts get separate entries.
            Try
                Dim cacheKey As String = String.Format("Forecast-{0}-{1}-{2}", location.ToUpper, units, length)
                If Web.HttpContext.Current.Cache(cacheKey) Is Nothing Then
                    Dim baseUri As String = "http://xoap.weather.com/weather/local/{0}"
                    Dim doc As New XmlDocument
                    Dim header As XmlNode
                    Dim locationNode As XmlNode
                    Dim forecast As XmlNode
                    Dim client As New WebClient
                    Dim sUnits As String
                    Dim xml As String
                    Select Case units
                        Case units.Standard
                            sUnits = "s"
                        Case units.Metric
                            sUnits = "m"
                        Case Else
                            sUnits = "s"
                    End Select
                    ' Length is clamped to the range 1 to 5 before being sent as dayf; for
                    ' example, 0 becomes 1 and 9 becomes 5.
                    If length < 1 Then
                        length = 1
                    End If
                    If length > 5 Then
                        length = 5
                    End If
                    client.QueryString.Add("par", partnerID)
                    client.QueryString.Add("key", key)
                    client.QueryString.Add("link", "xoap")
                    client.QueryString.Add("prod", "xoap")
                    client.QueryString.Add("cc", "*")
                    client.QueryString.Add("unit", sUnits)
                    client.QueryString.Add("dayf", length)
                    xml = client.DownloadString(String.Format(baseUri, location))

                    doc.XmlResolver = Nothing
                    doc.LoadXml(xml)
                    If doc.GetElementsByTagName("error").Count > 0 Then
                        'weather.com returned error
                        Dim err As New ServiceError
                        Dim errorNode As XmlNode = doc.GetElementsByTagName("err")(0)

                        err.Code = CInt(errorNode.Attributes("type").InnerText)
                        err.Description = errorNode.InnerText
                        client.Dispose()
                        Return err
                    End If
                    header = doc.GetElementsByTagName("head")(0)
                    locationNode = doc.GetElementsByTagName("loc")(0)
                    forecast = doc.GetElementsByTagName("dayf")(0)

                    Dim fc As New Forecast

                    If header.ChildNodes.Count > 0 Then
                        fc.UnitTemperature = header("ut").InnerText
                        fc.UnitDistance = header("ud").InnerText
                        fc.UnitSpeed = header("us").InnerText
                        fc.UnitPrecipitation = header("ur").InnerText
                        fc.UnitPresure = header("up").InnerText
                    End If

                    ' Only the display name is read from loc here; sunrise and sunset are read per
                    ' day instead.
                    If locationNode.ChildNodes.Count > 0 Then
                        fc.Location = locationNode("dnam").InnerText.Split(","c)(0)
                    End If
                    If forecast.ChildNodes.Count > 0 Then
                        ' The lsup child of dayf supplies LastUpdate. The loop then skips it and
                        ' any other non-day children by checking the element name.
                        fc.LastUpdate = GetDateFromLSUP(forecast("lsup").InnerText)
                        Dim day As XmlNode
                        Dim parts As XmlNodeList
                        Dim fcd As ForecastDay
                        For Each day In forecast.ChildNodes
                            If day.Name = "day" Then
                                ' Parts are taken in document order: the first fills the Day
                                ' fields and the second the Night fields. A day with fewer than
                                ' two parts throws, so the whole call returns a Code 0
                                ' ServiceError rather than a partial forecast.
                                parts = day.SelectNodes("part")
                                fcd = New ForecastDay
                                ' The day's name comes from its t attribute, with slashes and
                                ' spaces removed by CleanResourceString.
                                fcd.Name = CleanResourceString(day.Attributes("t").InnerText.Trim)
                                fcd.MaxTemperature = GetIntegerFromString(day("hi").InnerText)
                                fcd.MinTemperature = GetIntegerFromString(day("low").InnerText)
                                fcd.Sunrise = GetTimeFromString(day("sunr").InnerText)
                                fcd.Sunset = GetTimeFromString(day("suns").InnerText)
                                fcd.DayIcon = GetIcon(parts(0)("icon").InnerText)
                                fcd.DayDescription = CleanResourceString(parts(0)("t").InnerText)
                                fcd.DayWindSpeed = GetIntegerFromString(parts(0)("wind")("s").InnerText)
                                fcd.DayWindDirection = GetIntegerFromString(parts(0)("wind")("d").InnerText)
                                fcd.DayWindDirectionDescription = parts(0)("wind")("t").InnerText
                                fcd.DayPrecipitation = GetIntegerFromString(parts(0)("ppcp").InnerText)
                                fcd.DayRelativeHumidity = GetIntegerFromString(parts(0)("hmid").InnerText)
                                fcd.NightIcon = GetIcon(parts(1)("icon").InnerText)
                                fcd.NightDescription = CleanResourceString(parts(1)("t").InnerText)
                                fcd.NightWindSpeed = GetIntegerFromString(parts(1)("wind")("s").InnerText)
                                fcd.NightWindDirection = GetIntegerFromString(parts(1)("wind")("d").InnerText)
                                fcd.NightWindDirectionDescription = parts(1)("wind")("t").InnerText
                                fcd.NightPrecipitation = GetIntegerFromString(parts(1)("ppcp").InnerText)
                                fcd.NightRelativeHumidity = GetIntegerFromString(parts(1)("hmid").InnerText)
                                ' Days are appended in feed order, so Days(0) is the first day
                                ' element in the response.
                                fc.Days.Add(fcd)
                            End If
                        Next
                    End If
                    client.Dispose()
                    ' Forecasts are cached for 210 minutes with absolute expiration, longer than
                    ' the 25 minutes used for current conditions.
                    Web.HttpContext.Current.Cache.Insert(cacheKey, fc, Nothing, Now.AddMinutes(210), TimeSpan.Zero)
                    Return fc
                Else
                    Return CType(Web.HttpContext.Current.Cache(cacheKey), Forecast)
                End If
            Catch ex As Exception
                Dim err As New ServiceError
                err.Code = 0
                err.Description = String.Format(My.Resources.Weather.UnexpectedError, ex.Message)
                Return err
            End Try
        End Function

        ''' <summary>
        ''' Expects month/day/two-digit-year, then h:mm, then AM or PM, optionally followed by
        ''' "Local Time". Input with fewer than three space-separated parts throws to the calling
        ''' fetch's catch.
        ''' </summary>
        Private Function GetDateFromLSUP(ByVal lsup As String) As DateTime
            Dim components() As String
            Dim date_ As String
            Dim time As String
            Dim parts() As String
            Dim timeParts() As String

            components = lsup.Replace("Local Time", String.Empty).Trim.Split(" "c)
            date_ = components(0)
            parts = date_.Split("/"c)
            time = components(1)
            timeParts = time.Split(":"c)
            ' The century comes from the first two digits of the current year, so "07" read in any
            ' year from 2000 to 2099 gives 2007. The hour is taken Mod 12, so 12 AM becomes hour
            ' 0. PM then adds 12: "12:15 PM" gives 12:15 and "3:45 PM" gives 15:45.
            GetDateFromLSUP = New DateTime(CInt(String.Format("{0}{1}", DateTime.Now.Year.ToString.Substring(0, 2), parts(2))), _
                                           CInt(parts(0)), _
                                           CInt(parts(1)), _
                                           CInt(timeParts(0)) Mod 12, _
                                           CInt(timeParts(1)), _
                                           0)
            ' Only the exact uppercase text PM adds twelve hours; anything else is treated as AM.
            If components(2).Trim = "PM" Then
                GetDateFromLSUP = GetDateFromLSUP.AddHours(12)
            End If
            Return GetDateFromLSUP
        End Function

        ''' <summary>
        ''' Parses "h:mm AM" or "h:mm PM" into a DateTime on today's local date, using the same Mod
        ''' 12 and add-12 rule as GetDateFromLSUP. For example, "7:05 PM" gives 19:05 today.
        ''' </summary>
        Private Function GetTimeFromString(ByVal str As String) As DateTime
            Dim components() As String
            Dim time As String
            Dim timeParts() As String

            components = str.Trim.Split(" "c)
            time = components(0)
            timeParts = time.Split(":"c)
            GetTimeFromString = New DateTime(Now.Year, _
                                             Now.Month, _
                                             Now.Day, _
                                             CInt(timeParts(0)) Mod 12, _
                                             CInt(timeParts(1)), _
                                             0)
            If components(1).Trim = "PM" Then
                GetTimeFromString = GetTimeFromString.Add(New TimeSpan(12, 0, 0))
            End If
            Return GetTimeFromString
        End Function

        Private Function GetDecimalFromString(ByVal s As String) As Decimal
            ' Decimal.TryParse reads the current culture, so the feed's dot is swapped for that
            ' culture's separator: "29.92" becomes "29,92" under a comma culture. Text that still
            ' fails to parse returns 0.
            s = s.Replace(".", NumberFormatInfo.CurrentInfo.NumberDecimalSeparator).Trim
            Dim d As Decimal = 0
            Decimal.TryParse(s, d)
            Return d
        End Function

        ''' <summary>
        ''' Empty or non-numeric text such as "N/A", and decimals such as "3.5", fail TryParse and
        ''' yield 0.
        ''' </summary>
        Private Function GetIntegerFromString(ByVal s As String) As Integer
            Dim i As Integer = 0
            Int32.TryParse(s, i)
            Return i
        End Function

        ''' <summary>
        ''' Removes slashes and spaces to form a resource-style key: "Partly Cloudy" becomes
        ''' "PartlyCloudy" and "N/A" becomes "NA". A Nothing input throws inside the Try and is
        ''' returned unchanged.
        ''' </summary>
        Private Function CleanResourceString(ByVal str As String) As String
            Try
                Return str.Replace("/", String.Empty).Replace(" ", String.Empty).Trim
            Catch ex As Exception
                Return str
            End Try
        End Function

        ''' <summary>
        ''' Pads single-character icon codes with a leading zero, so "5" becomes "05" while "32" and
        ''' "NA" pass through unchanged. An empty code stays empty.
        ''' </summary>
        Private Function GetIcon(ByVal icon As String) As String
            Dim code As String = icon.Trim
            If code.Length = 1 Then
                code = String.Format("0{0}", code)
            End If
            Return code
        End Function

        ''' <summary>
        ''' Proper-cases the trimmed trend word and adds the prefix "Pressure", so "rising" and
        ''' "RISING" both become "PressureRising".
        ''' </summary>
        Private Function GetPresureIcon(ByVal desc As String) As String
            Return String.Format("Pressure{0}", StrConv(desc.Trim.ToLower, VbStrConv.ProperCase))
        End Function

        ''' <summary>
        ''' Returns direction resource textual representation in current file .resx
        ''' </summary>
        ''' <param name="tekst">Valid direction resource tag. One of the following VAR,CALM or combinations of one or more 
        ''' of the following SE,SW,NE,NW.S,W,E,N</param>
        Public Function GetDirectionResource(ByVal tekst As String) As String
            ' Input is upper-cased first, so "nw" and "NW" look up the same resources. Blank input
            ' returns an empty string.
            tekst = tekst.Trim.ToUpper
            If tekst.Length = 0 Then
                Return String.Empty
            End If
            Dim retv As String = String.Empty
            Select Case tekst
                ' VAR and CALM each map to a single whole-word resource, DirectionVAR or
                ' DirectionCALM.
                Case "VAR", "CALM"
                    retv = My.Resources.Weather.ResourceManager.GetString(String.Format("Direction{0}", tekst))
                Case Else
                    Dim letter As Char
                    ' Other codes are read one letter at a time and the per-letter resources are
                    ' joined together. For example, "SW" yields the DirectionS text followed by
                    ' the DirectionW text, so the letter order sets the word order.
                    For Each letter In tekst
                        retv += My.Resources.Weather.ResourceManager.GetString(String.Format("Direction{0}", letter))
                    Next
            End Select

            Return retv
        End Function

    End Module

End Namespace
