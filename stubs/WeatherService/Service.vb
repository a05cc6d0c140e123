' Stand-in for the weather.com XOAP service, which is gone. It answers
' GET [http://xoap.weather.com]/weather/local/{location}?par=...&key=...&unit=s|m[&dayf=N]
' on 127.0.0.1 with documents built from locations.xml, in the element names Data.Provider reads.
Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Web

''' <summary>
''' Runs a loopback HTTP server that takes one connection at a time, reads only the request line,
''' and answers paths under /weather/local/ with an XML document built from locations.xml; any other
''' path gets a 404 with an empty body. The location comes from the path and the rest from the
''' query. Stored values are metric and are turned into Fahrenheit, miles, mph and inches unless
''' unit=m. Wind direction text comes from dividing the degrees into sixteen 22.5-degree points.
''' </summary>
Module Service
    Private ReadOnly Points As String() = {"N", "NNE", "NE", "ENE", "E", "ESE", "SE", "SSE", "S", "SSW", "SW", "WSW", "W", "WNW", "NW", "NNW"}

    ''' <summary>
    ''' Listens on 127.0.0.1 at the port given as the argument, 8081 when none, until stopped.
    ''' </summary>
    Sub Main(ByVal args As String())
        Dim port As Integer = If(args.Length > 0, CInt(args(0)), 8081)
        Dim locations As XElement = XElement.Load(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "locations.xml"))
        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Console.WriteLine("XOAP stand-in listening on 127.0.0.1:{0}", port)
        Do
            Using client As TcpClient = listener.AcceptTcpClient, stream As NetworkStream = client.GetStream
                Dim reader As New StreamReader(stream, Encoding.ASCII)
                Dim requestLine As String = reader.ReadLine
                Do While reader.ReadLine <> String.Empty
                Loop
                If requestLine Is Nothing Then
                    Continue Do
                End If
                ' Through a proxy the request line holds the whole address, else only its path.
                Dim address As New Uri(New Uri("http://xoap.weather.com"), requestLine.Split(" "c)(1))
                Dim status As String = "404 Not Found"
                Dim body As String = String.Empty
                If address.AbsolutePath.StartsWith("/weather/local/") Then
                    status = "200 OK"
                    body = Answer(locations, address.AbsolutePath.Substring(15), HttpUtility.ParseQueryString(address.Query)).ToString
                End If
                Dim bytes As Byte() = Encoding.UTF8.GetBytes(String.Format("HTTP/1.1 {0}{1}Content-Type: text/xml; charset=utf-8{1}Content-Length: {2}{1}Connection: close{1}{1}{3}", status, vbCrLf, Encoding.UTF8.GetByteCount(body), body))
                stream.Write(bytes, 0, bytes.Length)
                Console.WriteLine("{0} {1}", status, address)
            End Using
        Loop
    End Sub

    ''' <summary>
    ''' The document for one request: an error, or the location's head, loc and cc, with dayf
    ''' when dayf=N is asked.
    ''' </summary>
    Private Function Answer(ByVal locations As XElement, ByVal id As String, ByVal query As Specialized.NameValueCollection) As XElement
        If String.IsNullOrEmpty(query("par")) OrElse String.IsNullOrEmpty(query("key")) Then
            Return ErrorDocument(100, "A partner id and a key are required")
        End If
        Dim location As XElement = locations.<location>.FirstOrDefault(Function(l) l.@id = id)
        If location Is Nothing Then
            Return ErrorDocument(2, "Invalid location provided")
        End If
        Dim metric As Boolean = query("unit") = "m"
        Dim lsup As String = Now.ToString("M/d/yy h:mm tt", CultureInfo.InvariantCulture) & " Local Time"
        Dim current As XElement = location.<current>(0)
        Dim weather As XElement =
            <weather ver="2.0">
                <head><locale>en_US</locale><form>MEDIUM</form>
                    <ut><%= If(metric, "C", "F") %></ut><ud><%= If(metric, "km", "mi") %></ud><us><%= If(metric, "km/h", "mph") %></us>
                    <up><%= If(metric, "mb", "in") %></up><ur><%= If(metric, "mm", "in") %></ur></head>
                <loc id=<%= id %>><dnam><%= location.@name %></dnam><tm><%= Now.ToString("h:mm tt", CultureInfo.InvariantCulture) %></tm>
                    <lat><%= location.@lat %></lat><lon><%= location.@lon %></lon><sunr><%= location.@sunrise %></sunr><suns><%= location.@sunset %></suns></loc>
                <cc><lsup><%= lsup %></lsup><obst><%= location.@name %></obst>
                    <tmp><%= Temperature(current.@temperature, metric) %></tmp><flik><%= Temperature(current.@feelsLike, metric) %></flik>
                    <t><%= current.@text %></t><icon><%= current.@icon %></icon>
                    <bar><r><%= Convert(current.@pressure, metric, 0.02953D, 2) %></r><d><%= current.@trend %></d></bar>
                    <%= Wind(current, metric) %>
                    <hmid><%= current.@humidity %></hmid><vis><%= Convert(current.@visibility, metric, 0.621371D, 1) %></vis>
                    <uv><i><%= current.@uv %></i><t><%= current.@uvText %></t></uv>
                    <dewp><%= Temperature(current.@dewPoint, metric) %></dewp>
                    <moon><icon><%= current.@moonIcon %></icon><t><%= current.@moonText %></t></moon></cc>
            </weather>
        Dim length As Integer
        If Integer.TryParse(query("dayf"), length) Then
            weather.Add(<dayf><lsup><%= lsup %></lsup>
                            <%= location.<day>.Take(Math.Max(1, Math.Min(5, length))).Select(
                                Function(day, i) <day d=<%= i %> t=<%= Today.AddDays(i).DayOfWeek.ToString %>>
                                                     <hi><%= Temperature(day.@high, metric) %></hi><low><%= Temperature(day.@low, metric) %></low>
                                                     <sunr><%= day.@sunrise %></sunr><suns><%= day.@sunset %></suns>
                                                     <%= day.<part>.Select(Function(half, p) Part(half, If(p = 0, "d", "n"), metric)) %>
                                                 </day>) %>
                        </dayf>)
        End If
        Return weather
    End Function

    Private Function Part(ByVal half As XElement, ByVal p As String, ByVal metric As Boolean) As XElement
        Return <part p=<%= p %>><icon><%= half.@icon %></icon><t><%= half.@text %></t><%= Wind(half, metric) %>
                   <ppcp><%= half.@precipitation %></ppcp><hmid><%= half.@humidity %></hmid></part>
    End Function

    ''' <summary>
    ''' Speed in the unit asked, degrees, and the compass point worked out from the degrees, or
    ''' CALM when the speed is 0.
    ''' </summary>
    Private Function Wind(ByVal source As XElement, ByVal metric As Boolean) As XElement
        Dim speed As Integer = CInt(Convert(source.@windSpeed, metric, 0.621371D, 0))
        Dim degrees As Integer = CInt(source.@windDegrees)
        Return <wind><s><%= speed %></s><gust>N/A</gust><d><%= degrees %></d>
                   <t><%= If(speed = 0, "CALM", Points(CInt(Math.Round(degrees / 22.5)) Mod 16)) %></t></wind>
    End Function

    ''' <summary>
    ''' A stored Celsius value, in Fahrenheit unless metric.
    ''' </summary>
    Private Function Temperature(ByVal celsius As String, ByVal metric As Boolean) As Integer
        Dim value As Decimal = Decimal.Parse(celsius, CultureInfo.InvariantCulture)
        Return CInt(Math.Round(If(metric, value, value * 9 / 5 + 32)))
    End Function

    ''' <summary>
    ''' A stored metric value, multiplied by factor and rounded unless metric.
    ''' </summary>
    Private Function Convert(ByVal value As String, ByVal metric As Boolean, ByVal factor As Decimal, ByVal decimals As Integer) As Decimal
        Dim stored As Decimal = Decimal.Parse(value, CultureInfo.InvariantCulture)
        Return If(metric, stored, Math.Round(stored * factor, decimals))
    End Function

    Private Function ErrorDocument(ByVal type As Integer, ByVal text As String) As XElement
        Return <error><err type=<%= type %>><%= text %></err></error>
    End Function
End Module
