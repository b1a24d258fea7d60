Imports System.Globalization
Imports System.Threading
Imports MimeVex.Web.UI.DayPilot
Imports MimeVex.Web.UI.DayPilot.Enums
Imports MimeVex.Web.UI.DayPilot.Events
Imports MimeVex.Web.UI.DayPilot.Json
Imports MimeVex.Web.UI.DayPilot.Serialization
Imports MimeVex.Web.UI.DayPilot.Utils

''' <summary>
''' The DayPilot encoder, time helpers, converters and posted-argument parsing.
''' </summary>
Public Class DayPilotUtilsTests
    <Fact>
    Public Sub EncoderMatchesEscapeAndRoundTrips()
        ' The sample mixes characters the encoder keeps as they are (letters, ř, underscore, dot,
        ' hyphen) with ones it escapes: space becomes %20, slash becomes %2F, and ˘ takes the %u
        ' form with four hex digits.
        Dim s As String = "a b/ř_˘.-"
        Assert.Equal("a%20b%2Fř_%u02D8.-", Encoder.UrlEncode(s))
        ' Decoding has to read both the %XX and the %uXXXX forms to return the original string.
        Assert.Equal(s, Encoder.UrlDecode(Encoder.UrlEncode(s)))
        ' Latin-2 bytes decode through code page 28592: 0xF8 is ř.
        Assert.Equal("ř", Encoder.UrlDecode("%F8"))
        ' Each list item is encoded on its own and the items are joined with a bare ampersand, so
        ' the & inside "b&c" becomes %26 and differs from the separator; the Nothing item gives an
        ' empty field, hence the trailing &.
        Assert.Equal("a&b%26c&", Encoder.UrlEncode(New ArrayList(New Object() {"a", "b&c", Nothing})))
        ' An empty list gives the empty string.
        Assert.Equal("", Encoder.UrlEncode(New ArrayList()))

        ' The input holds the five XML special characters, the control character with code 1, and
        ' a tab.
        Dim x As String = "<a href='x'>""&""</a>" & ChrW(1) & vbTab
        ' The five specials become named entities, the control character is dropped and the tab is
        ' kept.
        Assert.Equal("&lt;a href=&apos;x&apos;&gt;&quot;&amp;&quot;&lt;/a&gt;" & vbTab, Encoder.XmlEncode(x))
        ' Decoding restores the specials but not the dropped control character, so this round trip
        ' loses it.
        Assert.Equal("<a href='x'>""&""</a>" & vbTab, Encoder.XmlDecode(Encoder.XmlEncode(x)))
        ' Hexadecimal character references are decoded too: &#x41; is code point 0x41 and &#x42;
        ' is 0x42.
        Assert.Equal("AB", Encoder.XmlDecode("&#x41;&#x42;"))
        ' ToBytes and ToString use the same encoding, so a non-ASCII character survives the pair.
        Assert.Equal("ř", Encoder.ToString(Encoder.ToBytes("ř")))
    End Sub

    <Fact>
    Public Sub HoursFollowTheClock()
        ' On the 12-hour clock hour 0 is midnight and reads 12 AM, not 0 AM.
        Assert.Equal("12 AM", TimeFormatter.GetHour(0, TimeFormat.Clock12Hours, Nothing))
        ' Hour 12 is noon and takes PM.
        Assert.Equal("12 PM", TimeFormatter.GetHour(12, TimeFormat.Clock12Hours, Nothing))
        ' The Date overload uses only the hour, so 13:45 gives 1 PM, and an empty format string
        ' gives the same default text as Nothing.
        Assert.Equal("1 PM", TimeFormatter.GetHour(New Date(2024, 1, 1, 13, 45, 0), TimeFormat.Clock12Hours, ""))
        ' On the 24-hour clock the hour goes into the format pattern as {0}.
        Assert.Equal("13:00", TimeFormatter.GetHour(13, TimeFormat.Clock24Hours, "{0}:00"))

        ' The culture belongs to the thread, so the original is saved and put back in Finally even
        ' when an assertion fails.
        Dim saved As CultureInfo = Thread.CurrentThread.CurrentCulture
        Try
            Thread.CurrentThread.CurrentCulture = New CultureInfo("en-US")
            ' Auto takes the clock from the current culture: en-US uses 12 hours.
            Assert.Equal(TimeFormat.Clock12Hours, Hour.DetectTimeFormat(TimeFormat.Auto))
            Thread.CurrentThread.CurrentCulture = New CultureInfo("de-DE")
            ' de-DE uses 24 hours.
            Assert.Equal(TimeFormat.Clock24Hours, Hour.DetectTimeFormat(TimeFormat.Auto))
            ' A value other than Auto is returned unchanged whatever the culture.
            Assert.Equal(TimeFormat.Clock12Hours, Hour.DetectTimeFormat(TimeFormat.Clock12Hours))
        Finally
            Thread.CurrentThread.CurrentCulture = saved
        End Try
    End Sub

    <Fact>
    Public Sub EventConverterRoundTrips()
        Dim conv As New EventConverter()
        ' The text and the tag both contain & to check that the fields are escaped.
        Dim evt As New Data.Event(New Date(2024, 3, 5, 9, 30, 0), New Date(2024, 3, 5, 11, 0, 0), "7", "Team & plan", "R1", "x&y", True)
        ' Converting to String writes each field URL-encoded and joins the fields with &.
        Dim text As String = CStr(conv.ConvertTo(Nothing, CultureInfo.InvariantCulture, evt, GetType(String)))
        ' Dates use the yyyy-MM-ddTHH:mm:ss form with their colons escaped as %3A, the ampersands
        ' become %26 and the spaces %20, and True is written as 1.
        Assert.Equal("2024-03-05T09%3A30%3A00&2024-03-05T11%3A00%3A00&7&Team%20%26%20plan&R1&x%26y&1", text)
        ' Parsing splits on the bare & and decodes each field, so the escaped ampersands come back
        ' inside the text and the tag.
        Dim back As Data.Event = CType(conv.ConvertFrom(Nothing, CultureInfo.InvariantCulture, text), Data.Event)
        Assert.Equal(evt.Start, back.Start)
        Assert.Equal(evt.End, back.End)
        Assert.Equal("Team & plan", back.Text)
        Assert.Equal("x&y", back.Tag)
        Assert.True(back.AllDay)
    End Sub

    <Fact>
    Public Sub ResourceCollectionConverterRoundTripsNestedResources()
        ' One hall holds one room as its child; the name with & checks that the separators
        ' survive, and the empty tooltip is among the fields written.
        Dim rooms As New ResourceCollection()
        Dim hall As New Resource()
        hall.Name = "Hall & co"
        hall.Value = "H"
        hall.ToolTip = ""
        Dim room As New Resource()
        room.Name = "Room 1"
        room.Value = "R1"
        room.ToolTip = "first"
        hall.Children.Add(room)
        rooms.Add(hall)
        Dim conv As New ResourceCollectionConverter()
        ' The converter writes the nested children as well, so one string carries the whole tree.
        Dim text As String = CStr(conv.ConvertTo(Nothing, CultureInfo.InvariantCulture, rooms, GetType(String)))
        Dim back As ResourceCollection = CType(conv.ConvertFrom(Nothing, CultureInfo.InvariantCulture, text), ResourceCollection)
        Assert.Equal(1, back.Count)
        Assert.Equal("Hall & co", back(0).Name)
        Assert.Equal("H", back(0).Value)
        Assert.Equal(1, back(0).Children.Count)
        Assert.Equal("Room 1", back(0).Children(0).Name)
        Assert.Equal("first", back(0).Children(0).ToolTip)
        ' After parsing, the leaf has an empty Children collection.
        Assert.Equal(0, back(0).Children(0).Children.Count)

        ' In design mode the converter returns the placeholder text instead of the serialized
        ' list.
        rooms.designMode = True
        Assert.Equal("(Collection)", conv.ConvertTo(Nothing, CultureInfo.InvariantCulture, rooms, GetType(String)))
    End Sub

    <Fact>
    Public Sub PostedArgumentsReadPositionalAndJsonForms()
        ' The field names label the positional tag values in order: first color, then owner.
        Dim fields As String() = {"color", "owner"}
        ' The tag value carries two levels of escaping: one decode gives red%26blue&Ann, the bare
        ' & splits it into two tags, and a second decode turns red%26blue into red&blue.
        Dim menu As New EventMenuClickEventArgs(New String() {"7", "red%2526blue%26Ann", "2024-03-05T09%3A30%3A00", "2024-03-05T10%3A00%3A00", "Plan", "R1", "true", "delete"}, fields)
        Assert.Equal("delete", menu.Command)
        Assert.Equal("red&blue", menu.Tag("color"))
        Assert.Equal("Ann", menu.Tag("owner"))
        Assert.Equal(New Date(2024, 3, 5, 9, 30, 0), menu.Start)
        Assert.True(menu.IsAllDay)
        ' Too few positional values raise ArgumentException.
        Assert.Throws(Of ArgumentException)(Function() New EventMenuClickEventArgs(New String() {"7"}, fields))
        ' A tag name that is not among the field names raises ArgumentOutOfRangeException.
        Assert.Throws(Of ArgumentOutOfRangeException)(Function() menu.Tag("size"))

        ' In the JSON form the event sits under "e" with named members, the tag array matches the
        ' field names by position, and resource is JSON null.
        Dim json As New JsonData("{""e"":{""value"":""7"",""start"":""2024-03-05T09:30:00"",""end"":""2024-03-05T10:00:00"",""text"":""Plan"",""resource"":null,""isAllDay"":false,""tag"":[""red"",""Ann""]},""command"":""move"",""index"":3}")
        Dim click As New EventClickEventArgs(json("e"), fields, json)
        Assert.Equal("7", click.Value)
        Assert.Equal(New Date(2024, 3, 5, 10, 0, 0), click.End)
        ' JSON null becomes Nothing, not the text "null".
        Assert.Null(click.ResourceId)
        Assert.False(click.IsAllDay)
        Assert.Equal("Ann", click.Tag("owner"))
        ' The command and the index are read from the top-level object, not from "e".
        Assert.Equal("move", New CommandEventArgs(json, json).Command)
        Assert.Equal(3, New LoadNodeEventArgs(json, json).Index)
        ' A missing key gives a null JsonData instead of throwing.
        Assert.True(json("missing").IsNull)
        ' Count is the number of members in the object: seven under "e".
        Assert.Equal(7, json("e").Count)

        ' A tag object with named members is read by name, with no field list.
        Dim named As New TagCollection(New JsonData("{""color"":""red"",""owner"":""Ann""}"))
        Assert.Equal("Ann", named("owner"))
        ' Parse accepts "true" in any case and "1"; anything else, "yes" and Nothing included,
        ' gives False.
        Assert.True(BoolParser.Parse("TRUE"))
        Assert.True(BoolParser.Parse("1"))
        Assert.False(BoolParser.Parse("yes"))
        Assert.False(BoolParser.Parse(Nothing))
    End Sub
End Class
