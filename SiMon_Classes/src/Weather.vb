' Fetches a weather forecast for a coordinate pair from the OpenWeatherMap forecast endpoint, in
' XML with metric units. Each time element of the reply becomes a WeatherDetails record of
' display-ready strings. GetWeather builds the URL from ServiceAddress, loads and screens the
' reply, then passes the parsed root to GetWeatherInfo. GetWeatherInfo fills two of the fields
' through DayOfTheWeek and WeatherIconPath. Any failure along the way yields an empty list rather
' than an exception.
Imports System
Imports System.Collections.Generic
Imports System.Globalization
Imports System.IO
Imports System.Linq
Imports System.Xml
Imports System.Xml.Linq

Public Class Weather

    ''' <summary>
    ''' Numeric condition codes, each with a German display text in its Description attribute. Some
    ''' different codes share one text, such as 502 and 503 or 802 and 803, so a text does not lead
    ''' back to a unique code.
    ''' </summary>
    Private Enum WeatherCodes
        <ComponentModel.Description("Gewitter mit leichtem Regen")> GewitterMitLeichtemRegen = 200
        <ComponentModel.Description("Gewitter mit Regen")> GewitterMitRegen = 201
        <ComponentModel.Description("Gewitter mit starkem Regen")> GewitterMitStarkemRegen = 202
        <ComponentModel.Description("Leichte Gewitter")> LeichteGewitter = 210
        <ComponentModel.Description("Gewitter")> Gewitter = 211
        <ComponentModel.Description("Schwere Gewitter")> SchwereGewitter = 212
        <ComponentModel.Description("Einige Gewitter")> EinigeGewitter = 221
        <ComponentModel.Description("Gewitter mit leichtem Nieselregen")> GewitterMitLeichtemNieselregen = 230
        <ComponentModel.Description("Gewitter mit Nieselregen")> GewitterMitNieselregen = 231
        <ComponentModel.Description("Gewitter mit starkem Nieselregen")> GewitterMitStarkemNieselregen = 232
        <ComponentModel.Description("Leichtes Nieseln")> LeichtesNieseln = 300
        <ComponentModel.Description("Nieseln")> Nieseln = 301
        <ComponentModel.Description("Starkes Nieseln")> StarkesNieseln = 302
        <ComponentModel.Description("Leichter Nieselregen")> LeichterNieselregen = 310
        <ComponentModel.Description("Nieselregen")> Nieselregen = 311
        <ComponentModel.Description("Starker Nieselregen")> StarkerNieselregen = 312
        <ComponentModel.Description("Nieselschauer")> Nieselschauer = 321
        <ComponentModel.Description("Leichter Regen")> LeichterRegen = 500
        <ComponentModel.Description("Mäßiger Regen")> MaessigerRegen = 501
        <ComponentModel.Description("Sehr starker Regen")> SehrStarkerRegen = 502
        <ComponentModel.Description("Sehr starker Regen")> SehrStarkerRegen2 = 503
        <ComponentModel.Description("Starkregen")> Starkregen = 504
        <ComponentModel.Description("Eisregen")> Eisregen = 511
        <ComponentModel.Description("Leichte Regenschauer")> LeichteRegenschauer = 520
        <ComponentModel.Description("Regenschauer")> Regenschauer = 521
        <ComponentModel.Description("Heftige Regenschauer")> HeftigeRegenschauer = 522
        <ComponentModel.Description("Mäßiger Schnee")> MaessigerSchnee = 600
        <ComponentModel.Description("Schnee")> Schnee = 601
        <ComponentModel.Description("Heftiger Schneefall")> HeftigerSchneefall = 602
        <ComponentModel.Description("Graupel")> Graupel = 611
        <ComponentModel.Description("Schneeschauer")> Schneeschauer = 621
        <ComponentModel.Description("Trüb")> Trueb = 701
        <ComponentModel.Description("Rauch")> Rauch = 711
        <ComponentModel.Description("Dunst")> Dunst = 721
        <ComponentModel.Description("Sand")> Sand = 731
        <ComponentModel.Description("Nebel")> Nebel = 741
        <ComponentModel.Description("Klarer Himmel")> KlarerHimmel = 800
        <ComponentModel.Description("Ein paar Wolken")> EinPaarWolken = 801
        <ComponentModel.Description("Überwiegend Bewölkt")> UeberwiegendBewoelkt = 802
        <ComponentModel.Description("Überwiegend Bewölkt")> UeberwiegendBewoelkt2 = 803
        <ComponentModel.Description("Wolkenbedeckt")> Wolkenbedeckt = 804
        <ComponentModel.Description("Tornado")> Tornado = 900
        <ComponentModel.Description("Tropensturm")> Tropensturm = 901
        <ComponentModel.Description("Hurrikan")> Hurrikan = 902
        <ComponentModel.Description("Kalt")> Kalt = 903
        <ComponentModel.Description("Heiß")> Heiss = 904
        <ComponentModel.Description("Windig")> Windig = 905
        <ComponentModel.Description("Hagel")> Hagel = 906
        <ComponentModel.Description("Setzend / Einstellend")> Einstellung = 950
        <ComponentModel.Description("Windstille")> Windstille = 951
        <ComponentModel.Description("Leichte Brise")> LeichteBrise = 952
        <ComponentModel.Description("Milde Brise")> MildeBrise = 953
        <ComponentModel.Description("Mäßige Brise")> MaessigeBrise = 954
        <ComponentModel.Description("Frische Brise")> FrischeBrise = 955
        <ComponentModel.Description("Starke Brise")> StarkeBrise = 956
        <ComponentModel.Description("Hochwind, annähender Sturm")> HochwindAnnaehernderSturm = 957
        <ComponentModel.Description("Sturm")> Sturm = 958
        <ComponentModel.Description("Schwerer Sturm")> SchwererSturm = 959
        <ComponentModel.Description("Gewitter")> Gewitter2 = 960
        <ComponentModel.Description("Heftiges Gewitter")> HeftigesGewitter = 961
        <ComponentModel.Description("Orkan")> Orkan = 962
    End Enum

    ''' <summary>
    ''' Every property except RealDate is a string with its unit already appended, ready for
    ''' display.
    ''' </summary>
    Public Class WeatherDetails

        Public Property Weather As String

        Public Property WeatherIcon As String

        Public Property WeatherDay As String

        Public Property Temperature As String

        Public Property MaxTemperature As String

        Public Property MinTemperature As String

        Public Property WindDirection As String

        Public Property WindSpeed As String

        Public Property Humidity As String

        Public Property Pressure As String

        Public Property RealDate As DateTime

    End Class

    ''' <summary>
    ''' Base address of the forecast service; a setting so a run can point it at another server.
    ''' </summary>
    Public Shared ServiceAddress As String = "http://api.openweathermap.org"

    Public Shared Function GetWeather(latitude As String, longitude As String) As List(Of WeatherDetails)
        ' Latitude and longitude are inserted exactly as given, so the caller must supply them in
        ' the form the query expects, for example with '.' as the decimal mark.
        Dim url As String = String.Format(ServiceAddress + "/data/2.5/forecast?lat=" + latitude + "&lon=" + longitude + "&mode=xml&units=metric&APPID=YOUR_OPENWEATHERMAP_APP_ID")
        Try
            Dim xmlDoc As XmlDocument = New XmlDocument()
            ' Clearing the resolver stops the parser from resolving DTDs or external entities that
            ' the reply refers to.
            xmlDoc.XmlResolver = Nothing
            xmlDoc.Load(url)
            Dim xml As String = xmlDoc.InnerXml
            ' The reply is screened as raw text: one that contains both "message" and "cod" is
            ' treated as an error reply and gives an empty list.
            If xml.Contains("message") AndAlso xml.Contains("cod") Then Return New List(Of WeatherDetails)
            ' The XML text is parsed a second time into an XElement so the LINQ to XML query can
            ' run over it.
            Dim xEl As XElement = XElement.Load(New StringReader(xml))
            Return GetWeatherInfo(xEl)
        Catch ex As Exception
            Return New List(Of WeatherDetails)
        End Try
    End Function

    ''' <summary>
    ''' Builds one record per "time" descendant, however deeply nested it is. If any child element
    ''' or attribute is missing, the chained Element(...).Attribute(...).Value throws a
    ''' NullReferenceException.
    ''' </summary>
    Public Shared Function GetWeatherInfo(xEl As XElement) As List(Of WeatherDetails)
        ' Temperatures are parsed with en-US rules, so '.' is the decimal mark. They are rounded
        ' to two places and then turned back to text in the current culture: max "7.456" becomes
        ' 7.46 and shows as "7.46°", or as "7,46°" under a German culture. RealDate parses "from"
        ' with the current culture.
        Dim items As IEnumerable(Of WeatherDetails) = From el As XElement In xEl.Descendants("time")
                                                      Select New WeatherDetails() With
                                                                                   {
                                                                                       .Humidity = el.Element("humidity").Attribute("value").Value + "%",
                                                                                       .MaxTemperature = Math.Round(Convert.ToDouble(el.Element("temperature").Attribute("max").Value, CultureInfo.GetCultureInfo("en-us")), 2) & "°",
                                                                                       .MinTemperature = Math.Round(Convert.ToDouble(el.Element("temperature").Attribute("min").Value, CultureInfo.GetCultureInfo("en-us")), 2) & "°",
                                                                                       .Weather = el.Element("symbol").Attribute("number").Value,
                                                                                       .WeatherDay = DayOfTheWeek(el),
                                                                                       .WeatherIcon = WeatherIconPath(el),
                                                                                       .WindDirection = el.Element("windDirection").Attribute("code").Value,
                                                                                       .WindSpeed = el.Element("windSpeed").Attribute("mps").Value + "mps",
                                                                                       .Pressure = el.Element("pressure").Attribute("value").Value + "hPa",
                                                                                       .RealDate = Convert.ToDateTime(el.Attribute("from").Value)
                                                                                   }
        ' ToList runs the deferred query at this point, so the query's exceptions arise while
        ' GetWeather's try block is still active.
        Return items.ToList()
    End Function

    Private Shared Function DayOfTheWeek(el As XElement) As String
        ' Parses the same "from" attribute again. DayOfWeek.ToString returns the English day name,
        ' for example "Monday", whatever the current culture.
        Dim day As DayOfWeek = Convert.ToDateTime(el.Attribute("from").Value).DayOfWeek
        Return day.ToString()
    End Function

    Private Shared Function WeatherIconPath(el As XElement) As String
        Dim code As String = el.Element("symbol").Attribute("var").Value
        Dim number As String = el.Element("symbol").Attribute("number").Value
        ' The third character of the symbol's var attribute is appended to the number: var "01d"
        ' with number "800" gives "WeatherIcons/800d.png". A var shorter than three characters
        ' makes ElementAt throw.
        Dim iconCode As String = code.ElementAt(2).ToString()
        Return $"WeatherIcons/{number}{iconCode}.png"
    End Function

End Class
