' Downloads an RSS weather feed and keeps a copy in weather.xml. It then builds a sentence from
' the first item's title, the current condition and the first two forecast entries.
Option Explicit On
Imports System.Xml
Imports System.IO
Module modRSS_Reader
    Public Function ftnGetWeatherRSS(ByVal rssURL As String) As String
        ' Any failing statement is skipped, so the function returns whatever text was built before
        ' the error, which may be empty.
        On Error Resume Next
        Dim strRssText As String = ""
        ' Create a web request object
        Dim rssRequest As System.Net.WebRequest = System.Net.WebRequest.Create(rssURL)
        Dim rssResponse As System.Net.WebResponse = rssRequest.GetResponse
        Dim rssData As System.IO.Stream = rssResponse.GetResponseStream
        Dim rssXml As New XmlDocument
        ' Stops Load from fetching external DTDs or entities.
        rssXml.XmlResolver = Nothing
        rssXml.Load(rssData)
        rssResponse.Close()
        rssXml.Save("weather.xml")
        Dim rssNodes As XmlNodeList = rssXml.SelectNodes("rss/channel/item")

        strRssText = rssNodes.Item(0).SelectSingleNode("title").InnerText & ".  "
        ' GetElementsByTagName matches the prefixed tag name literally.
        strRssText = strRssText & " Present conditions are " & _
        rssXml.GetElementsByTagName("yweather:condition").Item(0).Attributes.GetNamedItem("text").Value & ",  "
        strRssText = strRssText & " with a temperature of " & _
        rssXml.GetElementsByTagName("yweather:condition").Item(0).Attributes.GetNamedItem("temp").Value & " degrees,  "
        strRssText = strRssText & " and a high of   " & _
        rssXml.GetElementsByTagName("yweather:forecast").Item(0).Attributes.GetNamedItem("high").Value & " degrees today.  "
        ' Item(1) is the second forecast element, read as tomorrow.
        strRssText = strRssText & " Tomorrow will be  " & _
        rssXml.GetElementsByTagName("yweather:forecast").Item(1).Attributes.GetNamedItem("text").Value & ",  "
        strRssText = strRssText & " with an expected high of   " & _
        rssXml.GetElementsByTagName("yweather:forecast").Item(1).Attributes.GetNamedItem("high").Value & " degrees.  "
        Return strRssText
    End Function
End Module
