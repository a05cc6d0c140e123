Option Strict On
Option Explicit On

Imports System

Namespace My.Resources

    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "2.0.0.0"), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()> _
    Friend Class Weather

        Private Shared resourceMan As Global.System.Resources.ResourceManager

        Private Shared resourceCulture As Global.System.Globalization.CultureInfo

        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend Sub New()
            MyBase.New()
        End Sub

        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("Galderel.Services.Weather.Weather", GetType(Weather).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property

        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend Shared Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        Friend Shared ReadOnly Property Cloudy() As String
            Get
                Return ResourceManager.GetString("Cloudy", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Day() As String
            Get
                Return ResourceManager.GetString("Day", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DewPoint() As String
            Get
                Return ResourceManager.GetString("DewPoint", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DirectionCALM() As String
            Get
                Return ResourceManager.GetString("DirectionCALM", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DirectionE() As String
            Get
                Return ResourceManager.GetString("DirectionE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DirectionN() As String
            Get
                Return ResourceManager.GetString("DirectionN", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DirectionS() As String
            Get
                Return ResourceManager.GetString("DirectionS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DirectionVAR() As String
            Get
                Return ResourceManager.GetString("DirectionVAR", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DirectionW() As String
            Get
                Return ResourceManager.GetString("DirectionW", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Fair() As String
            Get
                Return ResourceManager.GetString("Fair", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FewShowersWind() As String
            Get
                Return ResourceManager.GetString("FewShowersWind", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FirstQuarter() As String
            Get
                Return ResourceManager.GetString("FirstQuarter", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ForecastLegend() As String
            Get
                Return ResourceManager.GetString("ForecastLegend", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Friday() As String
            Get
                Return ResourceManager.GetString("Friday", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Full() As String
            Get
                Return ResourceManager.GetString("Full", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property HardRain() As String
            Get
                Return ResourceManager.GetString("HardRain", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property HeavyRainWind() As String
            Get
                Return ResourceManager.GetString("HeavyRainWind", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property High() As String
            Get
                Return ResourceManager.GetString("High", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property LastQuarter() As String
            Get
                Return ResourceManager.GetString("LastQuarter", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Latitude() As String
            Get
                Return ResourceManager.GetString("Latitude", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property LightRain() As String
            Get
                Return ResourceManager.GetString("LightRain", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Longitude() As String
            Get
                Return ResourceManager.GetString("Longitude", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Low() As String
            Get
                Return ResourceManager.GetString("Low", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Medium() As String
            Get
                Return ResourceManager.GetString("Medium", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Monday() As String
            Get
                Return ResourceManager.GetString("Monday", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MostlyClear() As String
            Get
                Return ResourceManager.GetString("MostlyClear", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MostlyCloudy() As String
            Get
                Return ResourceManager.GetString("MostlyCloudy", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NewMoon() As String
            Get
                Return ResourceManager.GetString("NewMoon", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Night() As String
            Get
                Return ResourceManager.GetString("Night", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PartlyCloudy() As String
            Get
                Return ResourceManager.GetString("PartlyCloudy", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Precipitation() As String
            Get
                Return ResourceManager.GetString("Precipitation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PressureFalling() As String
            Get
                Return ResourceManager.GetString("PressureFalling", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PressureRising() As String
            Get
                Return ResourceManager.GetString("PressureRising", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PressureSteady() As String
            Get
                Return ResourceManager.GetString("PressureSteady", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Presure() As String
            Get
                Return ResourceManager.GetString("Presure", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RainWind() As String
            Get
                Return ResourceManager.GetString("RainWind", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RealFeel() As String
            Get
                Return ResourceManager.GetString("RealFeel", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property RelativeHumidity() As String
            Get
                Return ResourceManager.GetString("RelativeHumidity", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Saturday() As String
            Get
                Return ResourceManager.GetString("Saturday", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Sunday() As String
            Get
                Return ResourceManager.GetString("Sunday", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Sunny() As String
            Get
                Return ResourceManager.GetString("Sunny", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Sunrise() As String
            Get
                Return ResourceManager.GetString("Sunrise", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Sunset() As String
            Get
                Return ResourceManager.GetString("Sunset", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Temperature() As String
            Get
                Return ResourceManager.GetString("Temperature", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TheWeatherChannel() As String
            Get
                Return ResourceManager.GetString("TheWeatherChannel", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Thursday() As String
            Get
                Return ResourceManager.GetString("Thursday", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Tuesday() As String
            Get
                Return ResourceManager.GetString("Tuesday", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UnexpectedError() As String
            Get
                Return ResourceManager.GetString("UnexpectedError", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UVIndex() As String
            Get
                Return ResourceManager.GetString("UVIndex", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Visiblity() As String
            Get
                Return ResourceManager.GetString("Visiblity", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WaningCrescent() As String
            Get
                Return ResourceManager.GetString("WaningCrescent", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WaningGibbous() As String
            Get
                Return ResourceManager.GetString("WaningGibbous", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WaxingCrescent() As String
            Get
                Return ResourceManager.GetString("WaxingCrescent", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WaxingGibbous() As String
            Get
                Return ResourceManager.GetString("WaxingGibbous", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Wednesday() As String
            Get
                Return ResourceManager.GetString("Wednesday", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WindDirection() As String
            Get
                Return ResourceManager.GetString("WindDirection", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WindSpeed() As String
            Get
                Return ResourceManager.GetString("WindSpeed", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
