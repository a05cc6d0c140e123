<%@ Page CompilationMode="Never" %>
<%@ Register TagPrefix="weather" Namespace="Galderel.Services.Weather.Controls" Assembly="GalderelServicesWeather" %>
<form runat="server">
    <weather:CurrentConditions runat="server" Location="FRXX0076" PartnerID="example" Key="example" IconFolder="images" />
    <weather:Forecast runat="server" Location="FRXX0076" PartnerID="example" Key="example" IconFolder="images" Length="5" />
</form>
