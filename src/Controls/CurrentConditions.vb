' Renders the current weather for one location as HTML inside a single div that carries the
' control's own attributes. Settings are kept in ViewState, and each getter falls back to a
' default when nothing is stored. At render time, RenderContents passes Location, PartnerID, Key
' and Units to Provider.GetCurrentConditions. The result is either an error div, or the location,
' icon, temperature and description followed by the optional detail table, moon section and logo.
' Image paths are built from IconFolder plus the subfolders Weather/, Moon/ and Other/.
#Region " Imports "

Imports Galderel.Services.Weather.Data
Imports System.ComponentModel
Imports System.Drawing
Imports System.Web.UI

#End Region

Namespace Controls

    ''' <summary>
    ''' Display the Current Conditions for a Weather Service
    ''' </summary>
    <DefaultProperty("Location"), ToolboxData("<{0}:CurrentConditions runat=server></{0}:CurrentConditions>"), _
     ToolboxBitmap(GetType(ResourceFinder), "CurrentConditions.png")> _
    Public Class CurrentConditions
        Inherits WebControls.WebControl

#Region " Properties "

        ''' <summary>
        ''' Read on every render and passed unchanged to Provider.GetCurrentConditions. An unset
        ''' value reaches the provider as an empty string, not Nothing.
        ''' </summary>
        <Bindable(True), DefaultValue(""), Category("Misc"), Localizable(False)> _
        Public Property Location() As String
            Get
                ' CStr of a missing ViewState entry gives Nothing, which is how the getter tells
                ' an unset value from a stored empty string.
                Dim s As String = CStr(ViewState("Location"))
                If s Is Nothing Then
                    Return String.Empty
                End If
                Return s
            End Get
            Set(ByVal Value As String)
                ViewState("Location") = Value
            End Set
        End Property

        ''' <summary>
        ''' Forwarded to the provider along with Location and Key and otherwise unused here. Unset
        ''' reads as an empty string.
        ''' </summary>
        <Bindable(True), DefaultValue(""), Category("Misc"), Localizable(False)> _
        Public Property PartnerID() As String
            Get
                Dim s As String = CStr(ViewState("PartnerID"))
                If s Is Nothing Then
                    Return String.Empty
                End If
                Return s
            End Get
            Set(ByVal Value As String)
                ViewState("PartnerID") = Value
            End Set
        End Property

        ''' <summary>
        ''' Forwarded to the provider as the third argument. Unset reads as an empty string.
        ''' </summary>
        <Bindable(True), DefaultValue(""), Category("Misc"), Localizable(False)> _
        Public Property Key() As String
            Get
                Dim s As String = CStr(ViewState("Key"))
                If s Is Nothing Then
                    Return String.Empty
                End If
                Return s
            End Get
            Set(ByVal Value As String)
                ViewState("Key") = Value
            End Set
        End Property

        ''' <summary>
        ''' Stored as the enum itself. The getter reads it back as a string and converts it with
        ''' CInt, relying on implicit conversion to the enum type, and returns Standard when nothing
        ''' is stored.
        ''' </summary>
        <Bindable(True), DefaultValue(""), Category("Misc"), Localizable(False)> _
        Public Property Units() As Data.Units
            Get
                Dim s As String = CStr(ViewState("Units"))
                If s Is Nothing Then
                    Return Data.Units.Standard
                End If
                Return CInt(s)
            End Get
            Set(ByVal Value As Data.Units)
                ViewState("Units") = Value
            End Set
        End Property

        ''' <summary>
        ''' The base path for every image except the logo. RenderContents makes sure it ends with a
        ''' slash before the subfolder names are appended.
        ''' </summary>
        <Bindable(True), DefaultValue(""), Category("Misc"), Localizable(False)> _
        Public Property IconFolder() As String
            Get
                Dim s As String = CStr(ViewState("IconFolder"))
                If s Is Nothing Then
                    Return String.Empty
                End If
                Return s
            End Get
            Set(ByVal Value As String)
                ViewState("IconFolder") = Value
            End Set
        End Property

        ''' <summary>
        ''' Chooses the file extension for the main weather image. Unset means Png.
        ''' </summary>
        <Bindable(True), DefaultValue(""), Category("Misc"), Localizable(False)> _
        Public Property WeatherIconType() As IconTypes
            Get
                ' Uses the same string-then-CInt round trip as Units.
                Dim s As String = CStr(ViewState("WeatherIconType"))
                If s Is Nothing Then
                    Return IconTypes.Png
                End If
                Return CInt(s)
            End Get
            Set(ByVal Value As IconTypes)
                ViewState("WeatherIconType") = Value
            End Set
        End Property

        ''' <summary>
        ''' Chooses the moon image extension independently of WeatherIconType. Unset means Png.
        ''' </summary>
        <Bindable(True), DefaultValue(""), Category("Misc"), Localizable(False)> _
        Public Property MoonIconType() As IconTypes
            Get
                Dim s As String = CStr(ViewState("MoonIconType"))
                If s Is Nothing Then
                    Return IconTypes.Png
                End If
                Return CInt(s)
            End Get
            Set(ByVal Value As IconTypes)
                ViewState("MoonIconType") = Value
            End Set
        End Property

        ''' <summary>
        ''' IsNothing tells "never set" apart from a stored False, so the detail table is shown by
        ''' default and hidden only after an explicit False.
        ''' </summary>
        <Bindable(True), DefaultValue(""), Category("Misc"), Localizable(False)> _
        Public Property ShowDetails() As Boolean
            Get
                If IsNothing(ViewState("ShowDetails")) Then
                    Return True
                End If
                Return CBool(ViewState("ShowDetails"))
            End Get
            Set(ByVal Value As Boolean)
                ViewState("ShowDetails") = Value
            End Set
        End Property

        ''' <summary>
        ''' Defaults to True by the same IsNothing check, so the moon section appears unless
        ''' explicitly turned off.
        ''' </summary>
        <Bindable(True), DefaultValue(""), Category("Misc"), Localizable(False)> _
        Public Property ShowMoonInfo() As Boolean
            Get
                If IsNothing(ViewState("ShowMoonInfo")) Then
                    Return True
                End If
                Return CBool(ViewState("ShowMoonInfo"))
            End Get
            Set(ByVal Value As Boolean)
                ViewState("ShowMoonInfo") = Value
            End Set
        End Property

        ''' <summary>
        ''' Defaults to True by the same check. Turning it off drops only the logo block.
        ''' </summary>
        <Bindable(True), DefaultValue(""), Category("Misc"), Localizable(False)> _
        Public Property ShowWeatherLogo() As Boolean
            Get
                If IsNothing(ViewState("ShowWeatherLogo")) Then
                    Return True
                End If
                Return CBool(ViewState("ShowWeatherLogo"))
            End Get
            Set(ByVal Value As Boolean)
                ViewState("ShowWeatherLogo") = Value
            End Set
        End Property

#End Region

#Region " Overridden Methods "

        ''' <summary>
        ''' Adding the attributes before opening the tag puts ID, CssClass, style and other
        ''' WebControl attributes on this outer div, which replaces the base class's default tag.
        ''' </summary>
        Public Overrides Sub RenderBeginTag(ByVal writer As System.Web.UI.HtmlTextWriter)
            AddAttributesToRender(writer)
            writer.RenderBeginTag(HtmlTextWriterTag.Div)
        End Sub

        ''' <summary>
        ''' The order of writes fixes the layout. A maintainer moving blocks changes the visual
        ''' order, because the CSS classes only style each block.
        ''' </summary>
        Protected Overrides Sub RenderContents(ByVal writer As System.Web.UI.HtmlTextWriter)
            With writer
                Dim oCurrentConditions As Data.CurrentConditions = Nothing
                ' The provider returns Object: either a ServiceError or a Data.CurrentConditions,
                ' so the type has to be tested before any field is read.
                Dim oResult As Object = Provider.GetCurrentConditions(Location, PartnerID, Key, Units)
                If TypeOf (oResult) Is ServiceError Then
                    Dim oError As ServiceError = CType(oResult, ServiceError)
                    ' On error only the encoded description is written, and the method returns.
                    ' The outer div is still opened and closed by the begin and end tag overrides.
                    .Write("<div class=""weather-error"">")
                    .Write(System.Web.HttpUtility.HtmlEncode(oError.Description))
                    .Write("</div>")
                    Return
                End If


                ' Any result that is neither a ServiceError nor a Data.CurrentConditions makes
                ' this CType throw at render time.
                oCurrentConditions = CType(oResult, Data.CurrentConditions)

                ' Assigning through the property writes the normalised path back to ViewState, so
                ' it persists. For example, "images" becomes "images/" and weather icons resolve
                ' to "images/Weather/<Icon>.png". An empty folder becomes "/", the site root.
                If Not IconFolder.EndsWith("/") Then
                    IconFolder = String.Format("{0}/", IconFolder)
                End If

                Dim sWeatherIcons As String = String.Format("{0}Weather/", IconFolder)
                Dim sMoonIcons As String = String.Format("{0}Moon/", IconFolder)
                Dim sOtherIcons As String = String.Format("{0}Other/", IconFolder)

                .Write("<div class=""weather-location"">")
                .Write(System.Web.HttpUtility.HtmlEncode(oCurrentConditions.Location))
                .Write("</div>")
                .Write("<div class=""weather-icon"">")
                ' Only Png and Gif write an img tag. Any other enum value leaves the weather-icon
                ' div empty.
                Select Case Me.WeatherIconType
                    Case IconTypes.Png
                        .Write(String.Format("<img src=""{0}{1}.png"" alt=""{2}""/>", sWeatherIcons, System.Web.HttpUtility.HtmlEncode(oCurrentConditions.Icon), System.Web.HttpUtility.HtmlEncode(oCurrentConditions.Description)))
                    Case IconTypes.Gif
                        .Write(String.Format("<img src=""{0}{1}.gif"" alt=""{2}""/>", sWeatherIcons, System.Web.HttpUtility.HtmlEncode(oCurrentConditions.Icon), System.Web.HttpUtility.HtmlEncode(oCurrentConditions.Description)))

                End Select
                .Write("</div>")
                .Write("<div class=""weather-main-content"">")
                ' Temperature and its unit are written without HTML encoding, unlike Location and
                ' Icon.
                .Write(String.Format("<div class=""weather-temperature"">{0}&deg;{1}</div>", oCurrentConditions.Temperature, oCurrentConditions.UnitTemperature))
                ' Description is used as a resource key, not as display text. If no resource has
                ' that name, ResourceManager.GetString returns Nothing and the div stays empty.
                .Write(String.Format("<div class=""weather-description"">{0}</div>", My.Resources.Weather.ResourceManager.GetString(oCurrentConditions.Description)))
                .Write("</div>")
                .Write("<div class=""weather-separator"">")
                .Write("</div>")

                ' Built before the detail table and prepended to the pressure number in that
                ' table's pressure row.
                Dim sPressure As String = String.Empty
                ' PressureDescription holds a resource name from Provider.GetPresureIcon. If no
                ' name matches, sPressure stays empty and only the number is shown. Icons 00,
                ' 01 and 02 are steady, falling and rising.
                Select Case oCurrentConditions.PressureDescription
                    Case "PressureSteady"
                        sPressure = String.Format("<img src=""{0}00.png"" alt=""{1}"" title=""{1}"" class=""weather-presure-icon""/>", sOtherIcons, My.Resources.Weather.ResourceManager.GetString(oCurrentConditions.PressureDescription))
                    Case "PressureFalling"
                        sPressure = String.Format("<img src=""{0}01.png"" alt=""{1}"" title=""{1}"" class=""weather-presure-icon""/>", sOtherIcons, My.Resources.Weather.ResourceManager.GetString(oCurrentConditions.PressureDescription))
                    Case "PressureRising"
                        sPressure = String.Format("<img src=""{0}02.png"" alt=""{1}"" title=""{1}"" class=""weather-presure-icon""/>", sOtherIcons, My.Resources.Weather.ResourceManager.GetString(oCurrentConditions.PressureDescription))

                End Select

                ' UV index bands map onto image names in the Other folder. For example, 0 to 2
                ' gives 03 and 6 or 7 gives 05. Values above 10, and any value not listed
                ' (including negatives), fall to Case Else and get 07.
                Dim sUVIndex As String = String.Empty
                Select Case oCurrentConditions.UVIndex
                    Case 0, 1, 2
                        sUVIndex = "03"
                    Case 3, 4, 5
                        sUVIndex = "04"
                    Case 6, 7
                        sUVIndex = "05"
                    Case 8, 9, 10
                        sUVIndex = "06"
                    Case Else
                        sUVIndex = "07"
                End Select

                ' The same variable is reused to hold the complete img tag. With UV 7 this gives
                ' "<IconFolder>Other/05.png", with UVDescription looked up as a resource key for
                ' the alt and title text.
                sUVIndex = String.Format("<img src=""{0}{1}.png"" alt=""{2}"" title=""{2}"" class=""weather-uvindex-icon""/>", sOtherIcons, sUVIndex, My.Resources.Weather.ResourceManager.GetString(oCurrentConditions.UVDescription))

                ' Everything computed for pressure and UV above is used only inside this block, so
                ' hiding details leaves that work unused.
                If ShowDetails Then
                    ' The placeholders are {0} the label (a colon follows it), {1} the value, {2}
                    ' a suffix such as a unit, and {3} the row class. Rows alternate between
                    ' data-row and data-altrow.
                    Dim sCommonRow As String = "<tr class=""{3}""><td class=""weather-detail-label"">{0}:</td><td class=""weather-detail-data"">{1}{2}</td></tr>"
                    .Write("<div class=""weather-detail-content"">")
                    .Write("<table cellpadding=""0"" cellspacing=""0"" width=""100%"">")
                    .Write(String.Format(sCommonRow, My.Resources.Weather.RealFeel, oCurrentConditions.RealFealTemperature, String.Format("&deg;{0}", oCurrentConditions.UnitTemperature), "weather-detail-data-row"))
                    .Write(String.Format(sCommonRow, My.Resources.Weather.WindSpeed, oCurrentConditions.WindSpeed, String.Format(" {0}", oCurrentConditions.UnitSpeed), "weather-detail-data-altrow"))
                    ' The angle gets a degree sign, and the compass text comes from
                    ' Provider.GetDirectionResource rather than straight from the resource file.
                    .Write(String.Format(sCommonRow, My.Resources.Weather.WindDirection, String.Format("{0}&deg;", oCurrentConditions.WindDirection), String.Format(" {0}", Provider.GetDirectionResource(oCurrentConditions.WindDirectionDescription)), "weather-detail-data-row"))
                    ' The pressure icon, if any, sits before the number, which FormatNumber shows
                    ' with one decimal place.
                    .Write(String.Format(sCommonRow, My.Resources.Weather.Presure, sPressure & FormatNumber(oCurrentConditions.Pressure, 1), String.Format(" {0}", oCurrentConditions.UnitPresure), "weather-detail-data-altrow"))
                    ' "&#37;" is the HTML entity for the percent sign.
                    .Write(String.Format(sCommonRow, My.Resources.Weather.RelativeHumidity, oCurrentConditions.RelativeHumidity, "&#37;", "weather-detail-data-row"))
                    .Write(String.Format(sCommonRow, My.Resources.Weather.Visiblity, FormatNumber(oCurrentConditions.Visiblity, 1), String.Format(" {0}", oCurrentConditions.UnitDistance), "weather-detail-data-altrow"))
                    .Write(String.Format(sCommonRow, My.Resources.Weather.DewPoint, oCurrentConditions.DewPoint, String.Format("&deg;{0}", oCurrentConditions.UnitTemperature), "weather-detail-data-row"))
                    ' The arguments are reversed compared with the other rows: the UV icon fills
                    ' the value slot and the numeric index fills the suffix slot, so the image
                    ' appears before the number.
                    .Write(String.Format(sCommonRow, My.Resources.Weather.UVIndex, sUVIndex, oCurrentConditions.UVIndex, "weather-detail-data-altrow"))
                    ' Sunrise and sunset are shown only as short time in the current culture, with
                    ' no suffix.
                    .Write(String.Format(sCommonRow, My.Resources.Weather.Sunrise, FormatDateTime(oCurrentConditions.Sunrise, DateFormat.ShortTime), String.Empty, "weather-detail-data-row"))
                    .Write(String.Format(sCommonRow, My.Resources.Weather.Sunset, FormatDateTime(oCurrentConditions.Sunset, DateFormat.ShortTime), String.Empty, "weather-detail-data-altrow"))
                    .Write(String.Format(sCommonRow, My.Resources.Weather.Longitude, oCurrentConditions.Longitude, "&deg;", "weather-detail-data-row"))
                    .Write(String.Format(sCommonRow, My.Resources.Weather.Latitude, oCurrentConditions.Latitude, "&deg;", "weather-detail-data-altrow"))
                    .Write("</table>")
                    .Write("</div>")
                End If

                ' Moon Info 
                If ShowMoonInfo Then
                    .Write("<div class=""weather-moon"">")
                    .Write("<table cellpadding=""0"" cellspacing=""0"" width=""100%""><tr>")
                    ' Uses the same Png/Gif choice as the weather icon. Any other value leaves out
                    ' the icon cell, so the row has only the data cell.
                    Select Case Me.MoonIconType
                        Case IconTypes.Png
                            .Write(String.Format("<td class=""weather-moon-icon""><img src=""{0}{1}.png"" alt=""{2}""/></td>", sMoonIcons, System.Web.HttpUtility.HtmlEncode(oCurrentConditions.MoonIcon), System.Web.HttpUtility.HtmlEncode(oCurrentConditions.MoonDescription)))
                        Case IconTypes.Gif
                            .Write(String.Format("<td class=""weather-moon-icon""><img src=""{0}{1}.gif"" alt=""{2}""/></td>", sMoonIcons, System.Web.HttpUtility.HtmlEncode(oCurrentConditions.MoonIcon), System.Web.HttpUtility.HtmlEncode(oCurrentConditions.MoonDescription)))
                    End Select
                    ' MoonDescription serves both as encoded alt text above and as a resource key
                    ' here. A missing key leaves this cell empty.
                    .Write(String.Format("<td class=""weather-moon-data"">{0}</td>", My.Resources.Weather.ResourceManager.GetString(oCurrentConditions.MoonDescription)))
                    .Write("</tr></table>")
                    .Write("</div>")
                End If

                If ShowWeatherLogo Then
                    .Write("<div class=""weather-channel"">")
                    ' The logo comes from a resource embedded in the assembly and served through
                    ' GetWebResourceUrl, so it does not depend on IconFolder. The resource name
                    ' must match the embedded file's full name.
                    .Write(String.Format("<a href=""http://weather.com"" target=""_blank""><img src=""{0}"" alt=""{1}"" style=""border:none;""/></a>", Page.ClientScript.GetWebResourceUrl(GetType(CurrentConditions), "Galderel.Services.Weather.WeatherChannel.png"), My.Resources.Weather.TheWeatherChannel))
                    .Write("</div>")
                End If

                .Write("<div class=""weather-separator"">")
                .Write("</div>")
                .Write("<div class=""weather-updatetime"">")
                ' The "f" format gives the full date with short time, using the current culture.
                .Write(Format(oCurrentConditions.LastUpdate, "f"))
                .Write("</div>")
            End With
        End Sub

        ''' <summary>
        ''' Closes the div opened in RenderBeginTag. The two overrides must stay paired, or the
        ''' markup is left unbalanced.
        ''' </summary>
        Public Overrides Sub RenderEndTag(ByVal writer As System.Web.UI.HtmlTextWriter)
            writer.RenderEndTag()
        End Sub

#End Region

    End Class

End Namespace
