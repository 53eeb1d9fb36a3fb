Imports System.Net
Imports System.Net.Sockets

Public Class WeatherTests

    ''' <summary>
    ''' Binds port 0 to get a free port from the system and releases it at once; it is free only
    ''' until something else takes it.
    ''' </summary>
    Private Shared Function FreePort() As Integer
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        FreePort = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
    End Function

    <Fact>
    Public Sub GetWeather_BuildsTheForecastListFromTheServiceAnswer()
        Dim port = FreePort()
        Using listener As New HttpListener()
            listener.Prefixes.Add($"http://127.0.0.1:{port}/")
            listener.Start()
            Dim requested As String = Nothing
            ' Answers exactly one request with a fixed forecast and records the path and query
            ' that was asked for.
            Task.Run(Sub()
                         Dim context = listener.GetContext()
                         requested = context.Request.Url.PathAndQuery
                         Dim body = Text.Encoding.UTF8.GetBytes("<weatherdata><forecast><time from=""2024-05-01T12:00:00""><symbol number=""500"" var=""10d""/><windDirection code=""SW""/><windSpeed mps=""3.2""/>" &
                                                                "<temperature min=""14"" max=""17.356""/><pressure value=""1013""/><humidity value=""71""/></time></forecast></weatherdata>")
                         context.Response.OutputStream.Write(body, 0, body.Length)
                         context.Response.Close()
                     End Sub)
            ' ServiceAddress is shared state; pointing it at the local listener keeps the call off
            ' the network.
            Weather.ServiceAddress = $"http://127.0.0.1:{port}"

            Dim slot = Assert.Single(Weather.GetWeather("52.52", "13.40"))
            ' Latitude and longitude are passed through as given, and the request asks for XML
            ' with metric units.
            Assert.Equal("/data/2.5/forecast?lat=52.52&lon=13.40&mode=xml&units=metric&APPID=YOUR_OPENWEATHERMAP_APP_ID", requested)
            ' The max 17.356 is expected rounded to 17.36 in the current culture. The day name is
            ' taken from the forecast's date, and wind, humidity and pressure get their unit
            ' suffixes.
            Assert.Equal({"500", "WeatherIcons/500d.png", "Wednesday", $"{17.36}°", "14°", "SW", "3.2mps", "71%", "1013hPa"},
                         {slot.Weather, slot.WeatherIcon, slot.WeatherDay, slot.MaxTemperature, slot.MinTemperature, slot.WindDirection, slot.WindSpeed, slot.Humidity, slot.Pressure})
            Assert.Equal(New Date(2024, 5, 1, 12, 0, 0), slot.RealDate)
        End Using
    End Sub

    <Fact>
    Public Sub GetWeather_GivesAnEmptyListWhenTheServiceIsUnreachable()
        ' Nothing listens on a port freshly released by FreePort, so the failed call is expected
        ' to give an empty list instead of throwing.
        Weather.ServiceAddress = $"http://127.0.0.1:{FreePort()}"
        Assert.Empty(Weather.GetWeather("52.52", "13.40"))
    End Sub

End Class
