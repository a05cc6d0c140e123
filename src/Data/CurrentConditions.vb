Imports System.Web

Namespace Data
	''' <summary>
	''' Plain holder for current observations. The numeric fields carry no unit, so read them with
	''' the matching Unit string. No property validates or range-checks its value.
	''' </summary>
	Public Class CurrentConditions

		' Units
		Private _unitTemperature As String
		''' <summary>
		''' Units are kept as display text, not as enum values.
		''' </summary>
		Public Property UnitTemperature() As String
			Get
				Return _unitTemperature
			End Get
			Set(ByVal value As String)
				_unitTemperature = value
			End Set
		End Property

		''' <summary>
		''' No numeric property in this class is named for distance, so the value shown with
		''' UnitDistance and the unit itself are set separately and nothing here ties them together.
		''' </summary>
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

		''' <summary>
		''' The unit property keeps the spelling UnitPresure while the value property is Pressure,
		''' so code that binds to or searches for these members by name must use each spelling
		''' exactly as written.
		''' </summary>
		Private _unitPresure As String
		Public Property UnitPresure() As String
			Get
				Return _unitPresure
			End Get
			Set(ByVal value As String)
				_unitPresure = value
			End Set
		End Property

		' Last update
		Private _lastUpdate As DateTime
		''' <summary>
		''' A DateTime that was never set holds DateTime.MinValue.
		''' </summary>
		Public Property LastUpdate() As DateTime
			Get
				Return _lastUpdate
			End Get
			Set(ByVal Value As DateTime)
				_lastUpdate = Value
			End Set
		End Property

		' General informations
		Private _location As String
		''' <summary>
		''' String properties such as Location start as Nothing until assigned, so code that
		''' concatenates or formats them should expect Nothing on a fresh instance.
		''' </summary>
		Public Property Location() As String
			Get
				Return _location
			End Get
			Set(ByVal Value As String)
				_location = Value
			End Set
		End Property

		Private _temperature As Int32
		''' <summary>
		''' Int32 fields default to 0, so a zero reading cannot be told apart from one never set.
		''' </summary>
		Public Property Temperature() As Int32
			Get
				Return _temperature
			End Get
			Set(ByVal Value As Int32)
				_temperature = Value
			End Set
		End Property

		''' <summary>
		''' RealFealTemperature is stored independently of Temperature, and no relation between the
		''' two is computed or checked here.
		''' </summary>
		Private _realFealTemperature As Int32
		Public Property RealFealTemperature() As Int32
			Get
				Return _realFealTemperature
			End Get
			Set(ByVal Value As Int32)
				_realFealTemperature = Value
			End Set
		End Property

		Private _description As String
		Public Property Description() As String
			Get
				Return _description
			End Get
			Set(ByVal Value As String)
				_description = Value
			End Set
		End Property

		Private _icon As String
		Public Property Icon() As String
			Get
				Return _icon
			End Get
			Set(ByVal Value As String)
				_icon = Value
			End Set
		End Property

		' Presure
		Private _presure As Decimal
		''' <summary>
		''' Pressure is Decimal, unlike the whole-number temperature and wind values.
		''' </summary>
		Public Property Pressure() As Decimal
			Get
				Return _presure
			End Get
			Set(ByVal Value As Decimal)
				_presure = Value
			End Set
		End Property

		''' <summary>
		''' PressureDescription is set separately from Pressure, so changing one without the other
		''' can leave text that no longer describes the number.
		''' </summary>
		Private _presureDescription As String
		Public Property PressureDescription() As String
			Get
				Return _presureDescription
			End Get
			Set(ByVal Value As String)
				_presureDescription = Value
			End Set
		End Property

		' Wind
		Private _windSpeed As Int32
		Public Property WindSpeed() As Int32
			Get
				Return _windSpeed
			End Get
			Set(ByVal Value As Int32)
				_windSpeed = Value
			End Set
		End Property

		Private _windDirection As Int32
		''' <summary>
		''' WindDirection is kept exactly as given with no wrap-around, so 370 stays 370 rather than
		''' becoming 10, and WindDirectionDescription is never derived from it.
		''' </summary>
		Public Property WindDirection() As Int32
			Get
				Return _windDirection
			End Get
			Set(ByVal Value As Int32)
				_windDirection = Value
			End Set
		End Property

		Private _windDirectionDescription As String
		Public Property WindDirectionDescription() As String
			Get
				Return _windDirectionDescription
			End Get
			Set(ByVal Value As String)
				_windDirectionDescription = Value
			End Set
		End Property


		' Misc

		Private _relativeHumidity As Int32
		Public Property RelativeHumidity() As Int32
			Get
				Return _relativeHumidity
			End Get
			Set(ByVal Value As Int32)
				_relativeHumidity = Value
			End Set
		End Property

		''' <summary>
		''' Visiblity is a Decimal like Pressure, so a reading such as 2.5 keeps its fraction, while
		''' Int32 properties such as WindSpeed or DewPoint can hold only whole numbers.
		''' </summary>
		Private _visiblity As Decimal
		Public Property Visiblity() As Decimal
			Get
				Return _visiblity
			End Get
			Set(ByVal Value As Decimal)
				_visiblity = Value
			End Set
		End Property

		Private _uvIndex As Int32
		Public Property UVIndex() As Int32
			Get
				Return _uvIndex
			End Get
			Set(ByVal Value As Int32)
				_uvIndex = Value
			End Set
		End Property


		''' <summary>
		''' UVDescription is not computed from UVIndex; whoever fills this object must keep the
		''' number and its text consistent.
		''' </summary>
		Private _uvDescription As String
		Public Property UVDescription() As String
			Get
				Return _uvDescription
			End Get
			Set(ByVal Value As String)
				_uvDescription = Value
			End Set
		End Property

		''' <summary>
		''' DewPoint is not derived from Temperature or RelativeHumidity here, so the three can
		''' disagree if they are filled from different sources.
		''' </summary>
		Private _dewPoint As Int32
		Public Property DewPoint() As Int32
			Get
				Return _dewPoint
			End Get
			Set(ByVal Value As Int32)
				_dewPoint = Value
			End Set
		End Property

		' Moon
		Private _moonIcon As String
		''' <summary>
		''' MoonIcon, like Icon, holds whatever text the caller supplies; nothing here checks or
		''' transforms it.
		''' </summary>
		Public Property MoonIcon() As String
			Get
				Return _moonIcon
			End Get
			Set(ByVal Value As String)
				_moonIcon = Value
			End Set
		End Property

		Private _moonDescription As String
		Public Property MoonDescription() As String
			Get
				Return _moonDescription
			End Get
			Set(ByVal Value As String)
				_moonDescription = Value
			End Set
		End Property

		' Sun
		Private _sunrise As DateTime
		''' <summary>
		''' Sunrise and Sunset keep each DateTime exactly as assigned, including its Kind, and no
		''' rule keeps Sunrise earlier than Sunset.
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

		' Time/Location
		Private _longitude As Decimal
		''' <summary>
		''' Longitude and latitude are stored as given, with no range enforced.
		''' </summary>
		Public Property Longitude() As Decimal
			Get
				Return _longitude
			End Get
			Set(ByVal Value As Decimal)
				_longitude = Value
			End Set
		End Property

		''' <summary>
		''' Decimal fields also default to 0, so an instance whose coordinates were never set reads
		''' as latitude 0, longitude 0, which is itself a valid position and cannot be told apart
		''' from one.
		''' </summary>
		Private _latitude As Decimal
		Public Property Latitude() As Decimal
			Get
				Return _latitude
			End Get
			Set(ByVal Value As Decimal)
				_latitude = Value
			End Set
		End Property

	End Class
End Namespace
