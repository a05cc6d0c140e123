' Holds one forecast result: a Forecast carries unit labels, a location, the last update time and
' an ordered list of ForecastDay entries, each with a day half and a night half. The types are
' plain property bags with no validation. The Forecast control reads them in list order, uses the
' name and description strings as resource keys and uses the icon strings as file name stems.
Imports System.Web
Imports System.Collections.Generic

Namespace Data
	Public Class Forecast
		' Units
		Private _unitTemperature As String
		''' <summary>
		''' Written after the degree sign by the control, so 25 with "C" renders as 25°C.
		''' </summary>
		Public Property UnitTemperature() As String
			Get
				Return _unitTemperature
			End Get
			Set(ByVal value As String)
				_unitTemperature = value
			End Set
		End Property

		Private _unitDistance As String
		Public Property UnitDistance() As String
			Get
				Return _unitDistance
			End Get
			Set(ByVal value As String)
				_unitDistance = value
			End Set
		End Property


		Private _unitSpeed As String
		''' <summary>
		''' Shown after a space behind each wind speed, for both day and night.
		''' </summary>
		Public Property UnitSpeed() As String
			Get
				Return _unitSpeed
			End Get
			Set(ByVal value As String)
				_unitSpeed = value
			End Set
		End Property

		Private _unitPrecipitation As String
		Public Property UnitPrecipitation() As String
			Get
				Return _unitPrecipitation
			End Get
			Set(ByVal value As String)
				_unitPrecipitation = value
			End Set
		End Property

		Private _unitPresure As String
		Public Property UnitPresure() As String
			Get
				Return _unitPresure
			End Get
			Set(ByVal value As String)
				_unitPresure = value
			End Set
		End Property

		' General informations
		Private _location As String
		''' <summary>
		''' Rendered HTML-encoded as the control's heading.
		''' </summary>
		Public Property Location() As String
			Get
				Return _location
			End Get
			Set(ByVal Value As String)
				_location = Value
			End Set
		End Property

		' Last update
		Private _lastUpdate As DateTime
		''' <summary>
		''' Printed with the "f" format as the last line of the control.
		''' </summary>
		Public Property LastUpdate() As DateTime
			Get
				Return _lastUpdate
			End Get
			Set(ByVal Value As DateTime)
				_lastUpdate = Value
			End Set
		End Property

		Private _days As List(Of ForecastDay)
		''' <summary>
		''' Order matters: the control renders days in list order and gives the final element the
		''' last-day class.
		''' </summary>
		Public Property Days() As List(Of ForecastDay)
			Get
				Return _days
			End Get
			Set(ByVal Value As List(Of ForecastDay))
				_days = Value
			End Set
		End Property

		''' <summary>
		''' Starts with an empty list so callers can add days without creating one; rendering an
		''' empty list produces no day blocks.
		''' </summary>
		Public Sub New()
			Days = New List(Of ForecastDay)
		End Sub

	End Class

	Public Class ForecastDay
		Private _name As String
		''' <summary>
		''' Used by the control as a resource key for the localized day title, not shown directly.
		''' </summary>
		Public Property Name() As String
			Get
				Return _name
			End Get
			Set(ByVal Value As String)
				_name = Value
			End Set
		End Property

		Private _maxTemperature As Int32
		''' <summary>
		''' Shown in the day half, while MinTemperature is shown in the night half.
		''' </summary>
		Public Property MaxTemperature() As Int32
			Get
				Return _maxTemperature
			End Get
			Set(ByVal Value As Int32)
				_maxTemperature = Value
			End Set
		End Property

		Private _minTemperature As Int32
		Public Property MinTemperature() As Int32
			Get
				Return _minTemperature
			End Get
			Set(ByVal Value As Int32)
				_minTemperature = Value
			End Set
		End Property

		' Sun
		Private _sunrise As DateTime
		''' <summary>
		''' Rendered only as a short time in the detail tables: sunrise in the day half and sunset
		''' in the night half.
		''' </summary>
		Public Property Sunrise() As DateTime
			Get
				Return _sunrise
			End Get
			Set(ByVal Value As DateTime)
				_sunrise = Value
			End Set
		End Property

		Private _sunset As DateTime
		Public Property Sunset() As DateTime
			Get
				Return _sunset
			End Get
			Set(ByVal Value As DateTime)
				_sunset = Value
			End Set
		End Property


		' Detail (Day)
		Private _dayIcon As String
		''' <summary>
		''' File name stem for the day icon; the control appends .png or .gif.
		''' </summary>
		Public Property DayIcon() As String
			Get
				Return _dayIcon
			End Get
			Set(ByVal Value As String)
				_dayIcon = Value
			End Set
		End Property

		Private _dayDescription As String
		''' <summary>
		''' Serves both as the raw img alt text and as the resource key for the localized
		''' description.
		''' </summary>
		Public Property DayDescription() As String
			Get
				Return _dayDescription
			End Get
			Set(ByVal Value As String)
				_dayDescription = Value
			End Set
		End Property


		Private _dayWindSpeed As Int32
		Public Property DayWindSpeed() As Int32
			Get
				Return _dayWindSpeed
			End Get
			Set(ByVal Value As Int32)
				_dayWindSpeed = Value
			End Set
		End Property

		Private _dayWindDirection As Int32
		''' <summary>
		''' In degrees, written before the localized direction name.
		''' </summary>
		Public Property DayWindDirection() As Int32
			Get
				Return _dayWindDirection
			End Get
			Set(ByVal Value As Int32)
				_dayWindDirection = Value
			End Set
		End Property

		Private _dayWindDirectionDescription As String
		''' <summary>
		''' Passed to Provider.GetDirectionResource to obtain the direction's display text.
		''' </summary>
		Public Property DayWindDirectionDescription() As String
			Get
				Return _dayWindDirectionDescription
			End Get
			Set(ByVal Value As String)
				_dayWindDirectionDescription = Value
			End Set
		End Property

		Private _dayPrecipitation As Int32
		''' <summary>
		''' Rendered with a percent sign, as is relative humidity.
		''' </summary>
		Public Property DayPrecipitation() As Int32
			Get
				Return _dayPrecipitation
			End Get
			Set(ByVal Value As Int32)
				_dayPrecipitation = Value
			End Set
		End Property

		Private _dayRelativeHumidity As Int32
		Public Property DayRelativeHumidity() As Int32
			Get
				Return _dayRelativeHumidity
			End Get
			Set(ByVal Value As Int32)
				_dayRelativeHumidity = Value
			End Set
		End Property


		' Detail (Night)

		Private _nightIcon As String
		''' <summary>
		''' The night members mirror the day members and fill the night half of the same day block.
		''' </summary>
		Public Property NightIcon() As String
			Get
				Return _nightIcon
			End Get
			Set(ByVal Value As String)
				_nightIcon = Value
			End Set
		End Property

		Private _nightDescription As String
		Public Property NightDescription() As String
			Get
				Return _nightDescription
			End Get
			Set(ByVal Value As String)
				_nightDescription = Value
			End Set
		End Property

		Private _nightWindSpeed As Int32
		Public Property NightWindSpeed() As Int32
			Get
				Return _nightWindSpeed
			End Get
			Set(ByVal Value As Int32)
				_nightWindSpeed = Value
			End Set
		End Property

		Private _nightWindDirection As Int32
		Public Property NightWindDirection() As Int32
			Get
				Return _nightWindDirection
			End Get
			Set(ByVal Value As Int32)
				_nightWindDirection = Value
			End Set
		End Property

		Private _nightWindDirectionDescription As String
		Public Property NightWindDirectionDescription() As String
			Get
				Return _nightWindDirectionDescription
			End Get
			Set(ByVal Value As String)
				_nightWindDirectionDescription = Value
			End Set
		End Property

		Private _nightPrecipitation As Int32
		Public Property NightPrecipitation() As Int32
			Get
				Return _nightPrecipitation
			End Get
			Set(ByVal Value As Int32)
				_nightPrecipitation = Value
			End Set
		End Property

		Private _nightRelativeHumidity As Int32
		Public Property NightRelativeHumidity() As Int32
			Get
				Return _nightRelativeHumidity
			End Get
			Set(ByVal Value As Int32)
				_nightRelativeHumidity = Value
			End Set
		End Property
	End Class

End Namespace
