' The Weather Channel logo that both controls request through WebResource.axd.
<Assembly: System.Web.UI.WebResource("Galderel.Services.Weather.WeatherChannel.png", "image/png")>
