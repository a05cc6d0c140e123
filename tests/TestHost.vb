Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Resources
Imports System.Text
Imports System.Threading
Imports System.Web

''' <summary>
''' Stands in for the web host and the XOAP service: serves each test's own document on a
''' loopback listener that WebClient reaches as its proxy, and records every request address.
''' </summary>
Public Module TestHost
    Private ReadOnly Documents As New Concurrent.ConcurrentDictionary(Of String, String)
    Private ReadOnly Requests As New Concurrent.ConcurrentQueue(Of String)
    Private ReadOnly Listener As New TcpListener(IPAddress.Loopback, 0)
    Private ReadOnly Strings As New ResourceManager("Galderel.Services.Weather.Weather", GetType(Data.Provider).Assembly)

    Sub New()
        ' With HttpContext.Current set, configuration is read as a web application's.
        AppDomain.CurrentDomain.SetData(".appPath", AppDomain.CurrentDomain.BaseDirectory)
        AppDomain.CurrentDomain.SetData(".appVPath", "/")
        Listener.Start()
        Dim worker As New Thread(AddressOf Listen)
        worker.IsBackground = True
        worker.Start()
    End Sub

    ''' <summary>
    ''' Serves document for location id, points WebClient at the listener and the thread at a
    ''' new request, and returns id.
    ''' </summary>
    Public Function Serve(ByVal id As String, ByVal document As Object) As String
        Documents(id) = document.ToString
        WebRequest.DefaultWebProxy = New WebProxy(String.Format("http://127.0.0.1:{0}", CType(Listener.LocalEndpoint, IPEndPoint).Port))
        HttpContext.Current = New HttpContext(New HttpRequest(String.Empty, "http://localhost/Default.aspx", String.Empty), New HttpResponse(New StringWriter))
        Return id
    End Function

    Public Function RequestsFor(ByVal id As String) As String()
        Return Requests.Where(Function(r) r.Contains(String.Format("/weather/local/{0}?", id))).ToArray
    End Function

    ''' <summary>
    ''' The library's display string for a Weather resource name.
    ''' </summary>
    Public Function Text(ByVal name As String) As String
        Return Strings.GetString(name)
    End Function

    ''' <summary>
    ''' Renders control on a page, as a page renders it.
    ''' </summary>
    Public Function Render(ByVal control As UI.Control) As String
        Dim page As New UI.Page
        page.Controls.Add(control)
        Dim writer As New StringWriter
        control.RenderControl(New UI.HtmlTextWriter(writer))
        Return writer.ToString
    End Function

    ''' <summary>
    ''' A full XOAP answer in metric units, with current conditions and two forecast days.
    ''' </summary>
    Public Function Document() As XElement
        Return <weather ver="2.0">
                   <head><locale>en_US</locale><ut>C</ut><ud>km</ud><us>km/h</us><up>mb</up><ur>mm</ur></head>
                   <loc id="FRXX0076"><dnam>Paris, France</dnam><lat>48.86</lat><lon>2.35</lon><sunr>7:45 AM</sunr><suns>5:30 PM</suns></loc>
                   <cc><lsup>3/14/26 4:05 PM Local Time</lsup><tmp>21</tmp><flik>19</flik><t>Partly Cloudy</t><icon>5</icon>
                       <bar><r>1013.25</r><d>rising</d></bar><wind><s>15</s><d>300</d><t>WNW</t></wind><hmid>65</hmid><vis>10.5</vis>
                       <uv><i>4</i><t>Medium</t></uv><dewp>12</dewp><moon><icon>9</icon><t>Waxing Gibbous</t></moon></cc>
                   <dayf><lsup>3/14/26 4:05 PM Local Time</lsup>
                       <day d="0" t="Saturday"><hi>22</hi><low>11</low><sunr>7:45 AM</sunr><suns>5:30 PM</suns>
                           <part p="d"><icon>30</icon><t>Partly Cloudy</t><wind><s>10</s><d>90</d><t>E</t></wind><ppcp>20</ppcp><hmid>60</hmid></part>
                           <part p="n"><icon>33</icon><t>Mostly Clear</t><wind><s>0</s><d>0</d><t>CALM</t></wind><ppcp>10</ppcp><hmid>80</hmid></part></day>
                       <day d="1" t="Sunday"><hi>18</hi><low>9</low><sunr>7:43 AM</sunr><suns>5:32 PM</suns>
                           <part p="d"><icon>11</icon><t>Light Rain</t><wind><s>20</s><d>180</d><t>S</t></wind><ppcp>70</ppcp><hmid>85</hmid></part>
                           <part p="n"><icon>12</icon><t>Hard Rain</t><wind><s>25</s><d>200</d><t>SSW</t></wind><ppcp>90</ppcp><hmid>95</hmid></part></day>
                   </dayf>
               </weather>
    End Function

    Private Sub Listen()
        Do
            Using client As TcpClient = Listener.AcceptTcpClient, stream As NetworkStream = client.GetStream
                Dim reader As New StreamReader(stream, Encoding.ASCII)
                ' Through a proxy the request line holds the whole address.
                Dim address As String = reader.ReadLine.Split(" "c)(1)
                Do While reader.ReadLine <> String.Empty
                Loop
                Requests.Enqueue(address)
                Dim id As String = address.Substring(address.IndexOf("/local/") + 7).Split("?"c)(0)
                Dim body As Byte() = Encoding.UTF8.GetBytes(Documents(id))
                Dim head As Byte() = Encoding.ASCII.GetBytes(String.Format("HTTP/1.1 200 OK{0}Content-Type: text/xml; charset=utf-8{0}Content-Length: {1}{0}Connection: close{0}{0}", vbCrLf, body.Length))
                stream.Write(head, 0, head.Length)
                stream.Write(body, 0, body.Length)
            End Using
        Loop
    End Sub
End Module
