' Renders a weather forecast as nested HTML for an ASP.NET page. Its settings live in
' ViewState-backed properties, and each property returns a fixed default when unset, so the values
' persist across postbacks. RenderBeginTag opens an outer div that carries the control's
' attributes. RenderContents fetches data from Provider.GetForecast using Location, PartnerID,
' Key, Units and Length. It then writes either an error block or the location, one block per
' ForecastDay, an optional legend and logo, and the update time, and RenderEndTag closes the outer
' div.
Imports System.Web

Imports System.Web.UI
Imports Galderel.Services.Weather.Data

Namespace Controls
	''' <summary>
	''' ToolboxData supplies the markup inserted when the control is dropped from the toolbox, and
	''' DefaultProperty makes Location the first property selected in the designer.
	''' </summary>
	<System.Web.UI.ToolboxData("<{0}:Forecast runat=server></{0}:Forecast>"), _
	 System.Drawing.ToolboxBitmap(GetType(ResourceFinder), "Forecast.png"), _
	 System.ComponentModel.DefaultProperty("Location")> _
	Public Class Forecast
		Inherits System.Web.UI.WebControls.WebControl

#Region " Public Properties " 

		<System.ComponentModel.Bindable(True), _
		 System.ComponentModel.Localizable(False), _
		 System.ComponentModel.Category("Misc"), _
		 System.ComponentModel.DefaultValue("")> _
		Public Property Location() As String
			Get
				' CStr of a missing ViewState entry yields Nothing, which is mapped to an empty
				' string so callers never receive Nothing.
				Dim s As String = CStr(ViewState.Item("Location"))
				If (s Is Nothing) Then
					Return String.Empty
				Else
					Return s
				End If
			End Get
			Set(ByVal Value As String)
				ViewState.Item("Location") = Value
			End Set
		End Property

		<System.ComponentModel.Bindable(True), _
		 System.ComponentModel.Localizable(False), _
		 System.ComponentModel.Category("Misc"), _
		 System.ComponentModel.DefaultValue("")> _
		Public Property PartnerID() As String
			Get
				' PartnerID is passed unchanged, together with Key, to Provider.GetForecast and is
				' empty when never set.
				Dim s As String = CStr(ViewState.Item("PartnerID"))
				If (s Is Nothing) Then
					Return String.Empty
				Else
					Return s
				End If
			End Get
			Set(ByVal Value As String)
				ViewState.Item("PartnerID") = Value
			End Set
		End Property

		<System.ComponentModel.Bindable(True), _
		 System.ComponentModel.Localizable(False), _
		 System.ComponentModel.Category("Misc"), _
		 System.ComponentModel.DefaultValue("")> _
		Public Property Key() As String
			Get
				Dim s As String = CStr(ViewState.Item("Key"))
				If (s Is Nothing) Then
					Return String.Empty
				Else
					Return s
				End If
			End Get
			Set(ByVal Value As String)
				ViewState.Item("Key") = Value
			End Set
		End Property

		<System.ComponentModel.Bindable(True), _
		 System.ComponentModel.Localizable(False), _
		 System.ComponentModel.Category("Misc"), _
		 System.ComponentModel.DefaultValue("")> _
		 Public Property Units() As Data.Units
			Get
				' An unset entry falls back to Units.Standard; otherwise the stored value is
				' converted back to the enum.
				Dim s As String = CStr(ViewState.Item("Units"))
				If (s Is Nothing) Then
					Return Data.Units.Standard
				End If
				Return CType(s, Data.Units)
			End Get
			Set(ByVal Value As Data.Units)
				ViewState.Item("Units") = Value
			End Set
		End Property

		<System.ComponentModel.Bindable(True), _
		 System.ComponentModel.Localizable(False), _
		 System.ComponentModel.Category("Misc"), _
		 System.ComponentModel.DefaultValue("")> _
		Public Property Length() As Int16
			Get
				' An unset Length defaults to 3 and is handed to Provider.GetForecast as its last
				' argument.
				Dim s As String = CStr(ViewState.Item("Length"))
				If (s Is Nothing) Then
					Return 3
				Else
					Return CShort(s)
				End If
			End Get
			Set(ByVal Value As Int16)
				ViewState.Item("Length") = Value
			End Set
		End Property

		<System.ComponentModel.Bindable(True), _
		 System.ComponentModel.Localizable(False), _
		 System.ComponentModel.Category("Misc"), _
		 System.ComponentModel.DefaultValue("")> _
		Public Property IconFolder() As String
			Get
				' Base folder for every image URL the control writes; RenderContents appends
				' Weather/ and Other/ to it and may rewrite it with a trailing slash.
				Dim s As String = CStr(ViewState.Item("IconFolder"))
				If (s Is Nothing) Then
					Return String.Empty
				Else
					Return s
				End If
			End Get
			Set(ByVal Value As String)
				ViewState.Item("IconFolder") = Value
			End Set
		End Property

		<System.ComponentModel.Bindable(True), _
		 System.ComponentModel.Localizable(False), _
		 System.ComponentModel.Category("Misc"), _
		 System.ComponentModel.DefaultValue("")> _
		Public Property WeatherIconType() As Data.IconTypes
			Get
				' An unset icon type defaults to Png; RenderContents emits an img tag only for Png
				' and Gif.
				Dim s As String = CStr(ViewState.Item("WeatherIconType"))
				If (s Is Nothing) Then
					Return Data.IconTypes.Png
				End If
				Return CType(s, Data.IconTypes)
			End Get
			Set(ByVal Value As Data.IconTypes)
				ViewState.Item("WeatherIconType") = Value
			End Set
		End Property

		<System.ComponentModel.Bindable(True), _
		 System.ComponentModel.Localizable(False), _
		 System.ComponentModel.Category("Misc"), _
		 System.ComponentModel.DefaultValue("")> _
		Public Property ShowDetails() As Boolean
			Get
				' IsNothing separates an unset entry, which defaults to True, from a stored False;
				' ShowLegend and ShowWeatherLogo follow the same rule.
				If (IsNothing(ViewState.Item("ShowDetails"))) Then
					Return True
				Else
					Return CBool(ViewState.Item("ShowDetails"))
				End If
			End Get
			Set(ByVal Value As Boolean)
				ViewState.Item("ShowDetails") = Value
			End Set
		End Property

		<System.ComponentModel.Bindable(True), _
		System.ComponentModel.Localizable(False), _
		System.ComponentModel.Category("Misc"), _
		System.ComponentModel.DefaultValue("")> _
		Public Property ShowLegend() As Boolean
			Get
				If (IsNothing(ViewState.Item("ShowLegend"))) Then
					Return True
				Else
					Return CBool(ViewState.Item("ShowLegend"))
				End If
			End Get
			Set(ByVal Value As Boolean)
				ViewState.Item("ShowLegend") = Value
			End Set
		End Property

		<System.ComponentModel.Bindable(True), _
		 System.ComponentModel.Localizable(False), _
		 System.ComponentModel.Category("Misc"), _
		 System.ComponentModel.DefaultValue("")> _
		Public Property ShowWeatherLogo() As Boolean
			Get
				If (IsNothing(ViewState.Item("ShowWeatherLogo"))) Then
					Return True
				Else
					Return CBool(ViewState.Item("ShowWeatherLogo"))
				End If
			End Get
			Set(ByVal Value As Boolean)
				ViewState.Item("ShowWeatherLogo") = Value
			End Set
		End Property

#End Region

#Region " Overrides Methods " 

		''' <summary>
		''' Replaces the WebControl default span: the control's attributes, such as ID, CssClass and
		''' style, are added first so they attach to the div opened next.
		''' </summary>
		Public Overrides Sub RenderBeginTag(ByVal writer As System.Web.UI.HtmlTextWriter)
			AddAttributesToRender(writer)
			writer.RenderBeginTag(HtmlTextWriterTag.Div)
		End Sub

		Protected Overrides Sub RenderContents(ByVal writer As System.Web.UI.HtmlTextWriter)
			With writer
				' The provider is queried on every render. Only a ServiceError is treated as a
				' failure; any other result is taken to be a Forecast.
				Dim obj As Object = Provider.GetForecast(Location, PartnerID, Key, Units, Length)
				Dim forecastData As Data.Forecast = Nothing
				' Assigned in the day detail block and reused by the night block of the same day,
				' both of which are guarded by ShowDetails.
				Dim rowTemplate As String = String.Empty

				If (TypeOf (obj) Is Data.ServiceError) Then
					' Service error ocurred, write to client 
					Dim err As Data.ServiceError = DirectCast(obj, Data.ServiceError)
					.Write(String.Format("<div class=""weather-error"">"))
					' The error text is HTML-encoded so that a service message renders as plain
					' text.
					.Write(System.Web.HttpUtility.HtmlEncode(err.Description))
					.Write(String.Format("</div>"))
				Else
					' Precondition: anything that is not a ServiceError must be a Data.Forecast,
					' or DirectCast throws.
					forecastData = DirectCast(obj, Data.Forecast)

					' Calculate path to icons
					If Not IconFolder.EndsWith("/") Then
						' Assigning through the property writes back to ViewState, so the slash
						' persists. An empty folder becomes "/", giving "/Weather/" and "/Other/",
						' while "icons" becomes "icons/" and "icons/Weather/".
						IconFolder = String.Format("{0}/", IconFolder)
					End If
					Dim weather_path As String = String.Format("{0}Weather/", IconFolder)
					Dim support_path As String = String.Format("{0}Other/", IconFolder)


					.Write(String.Format("<div class=""weather-location"">"))
					' The location is HTML-encoded before it is written as the heading.
					.Write(System.Web.HttpUtility.HtmlEncode(forecastData.Location))
					.Write(String.Format("</div>"))

					.Write(String.Format("<div class=""weather-days"">"))
					' An empty Days list produces an empty weather-days div holding only the
					' trailing separator.
					For Each day As Data.ForecastDay In forecastData.Days
						' A reference comparison with the final list item adds the last-day class.
						' The Count-1 index is evaluated only inside the loop, so an empty list
						' never reaches it. If the same ForecastDay object occurs twice, each
						' occurrence gets the class.
						If (day Is forecastData.Days.Item(forecastData.Days.Count - 1)) Then
							.Write(String.Format("<div class=""weather-day weather-day-last"">"))
						Else
							.Write(String.Format("<div class=""weather-day"">"))
						End If
						' Header
						.Write(String.Format("<div class=""weather-day-title"">"))
						' The day's Name is used as a resource key, so the title is the localized
						' text stored under that name.
						.Write(My.Resources.Weather.ResourceManager.GetString(day.Name))
						.Write(String.Format("</div>"))
						.Write(String.Format("<div class=""weather-day-subtitle"">"))
						.Write(My.Resources.Weather.Day)
						.Write(String.Format("</div>"))
						' Icon
						.Write(String.Format("<div class=""weather-icon"">"))
						' The source is weather_path, then the icon code, then the extension; for
						' example, "icons/Weather/" and DayIcon "32" give "icons/Weather/32.png".
						' Any other icon type leaves the icon div empty.
						Select Case (WeatherIconType)
							Case IconTypes.Png
								.Write(String.Format("<img src=""{0}{1}.png"" alt=""{2}""/>", weather_path, day.DayIcon, day.DayDescription))
							Case IconTypes.Gif
								.Write(String.Format("<img src=""{0}{1}.gif"" alt=""{2}""/>", weather_path, day.DayIcon, day.DayDescription))
						End Select
						.Write(String.Format("</div>"))
						' Weather main content
						.Write(String.Format("<div class=""weather-main-content"">"))
						' The day half shows MaxTemperature; for example, 25 with UnitTemperature
						' "C" reads 25°C.
						.Write(String.Format("<div class=""weather-temperature"">{0}&deg;{1}</div>", day.MaxTemperature, forecastData.UnitTemperature))
						.Write(String.Format("<div class=""weather-description"">{0}</div>", My.Resources.Weather.ResourceManager.GetString(day.DayDescription)))
						.Write(String.Format("</div>"))
						' Separator 
						.Write(String.Format("<div class=""weather-separator"">"))
						.Write(String.Format("</div>"))

						' Detail content 
						If Me.ShowDetails Then
							' Placeholders: {0} is the label, {1} the value, {2} a suffix appended
							' to the value and {3} the row class. The rows alternate between the
							' row and altrow classes.
							rowTemplate = "<tr class=""{3}""><td class=""weather-detail-label"">{0}:</td><td class=""weather-detail-data"">{1}{2}</td></tr>"
							.Write(String.Format("<div class=""weather-detail-content"">"))
							.Write(String.Format("<table cellpadding=""0"" cellspacing=""0"" width=""100%"">"))
							' The unit is prefixed with a space, so a speed of 12 with UnitSpeed
							' "km/h" shows "12 km/h".
							.Write(String.Format(rowTemplate, My.Resources.Weather.WindSpeed, day.DayWindSpeed, String.Format(" {0}", forecastData.UnitSpeed), "weather-detail-data-row"))
							' Degrees come first, followed by the localized name from
							' Provider.GetDirectionResource; for example, 270 becomes "270° " plus
							' that text.
							.Write(String.Format(rowTemplate, My.Resources.Weather.WindDirection, String.Format("{0}&deg;", day.DayWindDirection), String.Format(" {0}", Data.Provider.GetDirectionResource(day.DayWindDirectionDescription)), "weather-detail-data-altrow"))
							' "&#37;" is the percent sign.
							.Write(String.Format(rowTemplate, My.Resources.Weather.RelativeHumidity, day.DayRelativeHumidity, "&#37;", "weather-detail-data-row"))
							.Write(String.Format(rowTemplate, My.Resources.Weather.Precipitation, day.DayPrecipitation, "&#37;", "weather-detail-data-altrow"))
							' Day details end with sunrise and night details with sunset, both in
							' short-time format.
							.Write(String.Format(rowTemplate, My.Resources.Weather.Sunrise, FormatDateTime(day.Sunrise, DateFormat.ShortTime), String.Empty, "weather-detail-data-row"))
							.Write(String.Format("</table>"))
							.Write(String.Format("</div>"))
						End If

						' Header
						.Write(String.Format("<div class=""weather-day-subtitle"">"))
						.Write(My.Resources.Weather.Night)
						.Write(String.Format("</div>"))
						' Icon
						.Write(String.Format("<div class=""weather-icon"">"))
						Select Case (WeatherIconType)
							Case IconTypes.Png
								.Write(String.Format("<img src=""{0}{1}.png"" alt=""{2}""/>", weather_path, day.NightIcon, day.NightDescription))
							Case IconTypes.Gif
								.Write(String.Format("<img src=""{0}{1}.gif"" alt=""{2}""/>", weather_path, day.NightIcon, day.NightDescription))
						End Select
						.Write(String.Format("</div>"))
						' Weather main content
						.Write(String.Format("<div class=""weather-main-content"">"))
						' The night half mirrors the day half but shows MinTemperature.
						.Write(String.Format("<div class=""weather-temperature"">{0}&deg;{1}</div>", day.MinTemperature, forecastData.UnitTemperature))
						.Write(String.Format("<div class=""weather-description"">{0}</div>", My.Resources.Weather.ResourceManager.GetString(day.NightDescription)))
						.Write(String.Format("</div>"))
						' Separator 
						.Write(String.Format("<div class=""weather-separator"">"))
						.Write(String.Format("</div>"))

						' Detail content 
						If Me.ShowDetails Then
							.Write(String.Format("<div class=""weather-detail-content"">"))
							.Write(String.Format("<table cellpadding=""0"" cellspacing=""0"" width=""100%"">"))
							' Relies on rowTemplate having been assigned in the day block above,
							' since both blocks share the ShowDetails condition.
							.Write(String.Format(rowTemplate, My.Resources.Weather.WindSpeed, day.NightWindSpeed, String.Format(" {0}", forecastData.UnitSpeed), "weather-detail-data-row"))
							.Write(String.Format(rowTemplate, My.Resources.Weather.WindDirection, String.Format("{0}&deg;", day.NightWindDirection), String.Format(" {0}", Data.Provider.GetDirectionResource(day.NightWindDirectionDescription)), "weather-detail-data-altrow"))
							.Write(String.Format(rowTemplate, My.Resources.Weather.RelativeHumidity, day.NightRelativeHumidity, "&#37;", "weather-detail-data-row"))
							.Write(String.Format(rowTemplate, My.Resources.Weather.Precipitation, day.NightPrecipitation, "&#37;", "weather-detail-data-altrow"))
							.Write(String.Format(rowTemplate, My.Resources.Weather.Sunset, FormatDateTime(day.Sunset, DateFormat.ShortTime), String.Empty, "weather-detail-data-row"))
							.Write(String.Format("</table>"))
							.Write(String.Format("</div>"))
						End If

						' Closes the weather-day div opened at the top of this iteration.
						.Write(String.Format("</div>"))
					Next
					' A final separator comes before the close of the weather-days container.
					.Write(String.Format("<div class=""weather-separator"">"))
					.Write(String.Format("</div>"))
					.Write(String.Format("</div>"))

					If Me.ShowLegend Then
						.Write(String.Format("<div class=""weather-forecast-legend"">"))
						.Write(String.Format("<table cellpadding=""0"" cellspacing=""0"" width=""100%""><tr>"))
						' The legend icon is taken from the Other folder beneath IconFolder.
						.Write(String.Format("<td class=""weather-forecast-legend-icon""><img src=""{0}08.png"" alt=""{1}""/></td>", support_path, My.Resources.Weather.Temperature))
						.Write(String.Format("<td class=""weather-forecast-legend-data"">{0}</td>", My.Resources.Weather.ForecastLegend))
						.Write(String.Format("</tr></table>"))
						.Write(String.Format("</div>"))
					End If
					If Me.ShowWeatherLogo Then
						.Write(String.Format("<div class=""weather-channel"">"))
						' The logo URL is an embedded web resource resolved through the assembly
						' that holds CurrentConditions, and the link opens in a new window.
						.Write(String.Format("<a href=""http://weather.com"" target=""_blank""><img src=""{0}"" alt=""{1}"" style=""border:none;""/></a>", Page.ClientScript.GetWebResourceUrl(GetType(CurrentConditions), "Galderel.Services.Weather.WeatherChannel.png"), My.Resources.Weather.TheWeatherChannel))
						.Write(String.Format("</div>"))
					End If
					.Write(String.Format("<div class=""weather-separator"">"))
					.Write(String.Format("</div>"))
					.Write(String.Format("<div class=""weather-updatetime"">"))
					' Format "f" gives the long date with a short time in the current culture.
					.Write(Format(forecastData.LastUpdate, "f"))
					.Write(String.Format("</div>"))


				End If
			End With
		End Sub

		''' <summary>
		''' Closes the div opened by RenderBeginTag; the writer tracks the open tag, so no name is
		''' passed.
		''' </summary>
		Public Overrides Sub RenderEndTag(ByVal writer As System.Web.UI.HtmlTextWriter)
			writer.RenderEndTag()
		End Sub

#End Region

	End Class
End Namespace
