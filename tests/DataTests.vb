Imports System.Data.SQLite

''' <summary>
''' Each test calls StartProgram first, which deletes the database file and starts the program
''' again, so row ids count from 1 in insertion order.
''' </summary>
Public Class DataTests

    Private Sub AddEvent(name As String, holdday As Date)
        dbAddEventData(New eventData With {.eventName = name, .holdday = holdday})
    End Sub

    Private Sub AddCircle(name As String)
        dbAddCircleData(New circleData With {.circleName = name})
    End Sub

    Private Sub AddTag(name As String, viewNum As Integer, Optional allOnly As Boolean = False)
        dbAddTagData(New tagData With {.tagName = name, .viewNum = viewNum, .allOnly = allOnly})
    End Sub

    ''' <summary>
    ''' Every book goes to circle 1 at price 500, and gotEventId stays 0 unless the book is marked
    ''' as got.
    ''' </summary>
    Private Sub AddBook(name As String, firstEventId As Integer, Optional isGot As Boolean = False, Optional gotEventId As Integer = 0)
        dbAddBookData(New bookData With {.circleId = 1, .bookName = name, .price = 500, .firstEventId = firstEventId, .isGot = isGot, .gotEventId = gotEventId})
    End Sub

    <Fact>
    Public Sub EventsAreAddedListedLatestFirstAndSaved()

        StartProgram()
        dbAddEventData(New eventData With {.eventName = "E1", .cmsEventId = 7, .holdday = #2019-02-15#, .memo = "m"})
        AddEvent("E2", #2019-12-01#)
        ' The entry with id 0 comes first, and real events follow with the latest holdday first:
        ' E2 (2019-12-01) ahead of E1 (2019-02-15).
        dbGetEvents()
        Assert.Equal({"0", "2", "1"}, dbEventId.Values)
        Assert.Equal({"すべて", "E2", "E1"}, dbEventName.Values)

        Dim ev = dbGetEventData("1")
        Assert.Equal({"E1", "7", "2019-02-15", "m"}, {ev.eventName, ev.cmsEventId.ToString, ev.holdday.ToString("yyyy-MM-dd"), ev.memo})
        ev.eventName = "E3"
        ev.holdday = #2020-01-05#
        ' dbSetEventData returns the number of rows changed: 1 for event 1, and 0 once eventId
        ' points at 9, which does not exist.
        Assert.Equal(1, dbSetEventData(ev))
        ev.eventId = 9
        Assert.Equal(0, dbSetEventData(ev))
        dbGetEvents()
        ' Renamed to E3 with a 2020 holdday, event 1 now sorts ahead of E2.
        Assert.Equal({"すべて", "E3", "E2"}, dbEventName.Values)

    End Sub

    <Fact>
    Public Sub CirclesAreAddedLoadedWithTagsSavedAndListed()

        StartProgram()
        dbAddCircleData(New circleData With {.circleName = "C1", .cmsCircleId = 3, .authorName = "a", .URL = "u"})
        AddCircle("C2")
        AddTag("A", 10)
        AddTag("B", 20)
        ' The first argument is the tag id and the second is the circle id, so circle 1 gets tags
        ' A and B.
        dbSetTagCircle("1", "1")
        dbSetTagCircle("2", "1")

        Dim c = dbGetCircleData("1")
        ' tagStr joins the circle's tag names with spaces.
        Assert.Equal({"C1", "3", "a", "u", "A B"}, {c.circleName, c.cmsCircleId.ToString, c.authorName, c.URL, c.tagStr})
        c.circleName = "C3"
        c.memo = "m"
        Assert.Equal(1, dbSetCircleData(c))
        c = dbGetCircleData("1")
        Assert.Equal({"C3", "m"}, {c.circleName, c.memo})

        ' Both calls list circles in reverse id order.
        dbGetCirclesAll(0)
        Assert.Equal({"C3", "C2"}, dbCircleNameAll.Values)
        dbGetCirclesAll(1)
        Assert.Equal({"2", "1"}, dbCircleIdAll.Values)

    End Sub

    <Fact>
    Public Sub CirclesAttendEventsAndAreListedPerEvent()

        StartProgram()
        AddEvent("E1", #2019-01-01#)
        AddEvent("E2", #2020-01-01#)
        AddCircle("C1")
        AddCircle("C2")
        AddCircle("C3")
        ' The first argument is the circle id and the second is the event id: circle 1 attends
        ' both events, and circles 2 and 3 attend event 2.
        dbSetCircleEvent("1", "1")
        dbSetCircleEvent("1", "2")
        dbSetCircleEvent("2", "2")
        dbSetCircleEvent("3", "2")

        dbGetCircleEvents("1")
        Assert.Equal({"0", "2", "1"}, dbCircleEventId.Values)
        ' Unlike dbEventName, the id 0 entry here has an empty name.
        Assert.Equal({"", "E2", "E1"}, dbCircleEventName.Values)
        ' Event id 0 lists every circle that attends any event, while event 1 lists only circle 1.
        dbGetCircles("0")
        Assert.Equal({"1", "2", "3"}, dbCircleId.Values)
        dbGetCircles("1")
        Assert.Equal({"1"}, dbCircleId.Values)

        ' All attendances of event 2 are removed, so event 2 has no circles and circle 1 keeps
        ' only event 1.
        dbDelCirclesEvent("2")
        dbGetCircles2("2")
        Assert.Empty(dbCircleId2)
        dbGetCircleEvents("1")
        Assert.Equal({"0", "1"}, dbCircleEventId.Values)

    End Sub

    <Fact>
    Public Sub EventListsHideAllOnlyTagsAndSortByTags()

        StartProgram()
        AddEvent("E1", #2019-01-01#)
        For i = 1 To 4
            AddCircle("C" & i)
            dbSetCircleEvent(i, "1")
        Next
        AddTag("T1", 10)
        AddTag("T2", 20)
        AddTag("T3", 30, True)
        ' Links: T2 on circle 1, T1 and T2 on circle 2, T1 on circle 3, and only the all-only tag
        ' T3 on circle 4.
        dbSetTagCircle("2", "1")
        dbSetTagCircle("1", "2")
        dbSetTagCircle("2", "2")
        dbSetTagCircle("1", "3")
        dbSetTagCircle("3", "4")

        ' Circle 4, whose only tag is the all-only T3, is left out of this event's list.
        dbGetCircles("1")
        Assert.Equal({"1", "2", "3"}, dbCircleId.Values)
        ' With sort mode 1 the expected order follows tag view numbers: circle 3 (10), then circle
        ' 2 (10 and 20), then circle 1 (20).
        dbGetCircles("1", 1)
        Assert.Equal({"3", "2", "1"}, dbCircleId.Values)
        ' dbGetCircles2 keeps circle 4 and uses plain id order.
        dbGetCircles2("1")
        Assert.Equal({"1", "2", "3", "4"}, dbCircleId2.Values)
        ' In the id 0 list circle 4 appears, and it comes last because T3 has the highest view
        ' number (30).
        dbGetCircles("0", 1)
        Assert.Equal({"3", "2", "1", "4"}, dbCircleId.Values)

    End Sub

    <Fact>
    Public Sub TagsAreSetOnCirclesAndRemoved()

        StartProgram()
        AddCircle("C1")
        AddCircle("C2")
        AddTag("A", 10)
        AddTag("B", 20)
        dbSetTagCircle("1", "1")
        dbSetTagCircle("2", "1")
        dbSetTagCircle("2", "2")
        Assert.Equal("A B", dbGetTagStr("1"))

        Assert.Equal(2, dbDelTagsCircle("1"))
        Assert.Equal("", dbGetTagStr("1"))
        Assert.Equal("B", dbGetTagStr("2"))
        dbGetTagsAll()
        Assert.Equal({"A", "B"}, dbTagName.Values)

    End Sub

    <Fact>
    Public Sub BooksAreAddedListedSavedWithTheirEventsAndDeleted()

        StartProgram()
        AddEvent("E1", #2019-01-01#)
        AddEvent("E2", #2020-01-01#)
        AddCircle("C1")
        ' B1 first appears at event 2 and is got there, B2 first appears at event 1 and is not
        ' got, and B3 first appears at event 1 and is got at event 2.
        AddBook("B1", 2, True, 2)
        AddBook("B2", 1)
        AddBook("B3", 1, True, 2)

        dbGetCircleBooks("1")
        Assert.Equal({"1", "3", "2"}, dbBookId.Values)
        ' The event filter keeps only books 1 and 3, the two that were got at event 2.
        dbGetCircleBooks("1", 2)
        Assert.Equal({"1", "3"}, dbBookId.Values)

        Dim b = dbGetBookData("1")
        b.price = 600
        Assert.Equal(1, dbSetBookData(b))
        b = dbGetBookData("1")
        ' dbGetBookData also fills in the names of the first and got events from the events table,
        ' which here are both E2.
        Assert.Equal({"B1", "600", "2", "E2", "2", "E2", "True"},
                     {b.bookName, b.price.ToString, b.firstEventId.ToString, b.firstEventName, b.gotEventId.ToString, b.gotEventName, b.isGot.ToString})
        dbGetCircleBooks("1", 2)
        Assert.Equal({"1", "3"}, dbBookId.Values)

        ' Deleting returns the row count, and the remaining books keep their relative order.
        Assert.Equal(1, dbDelBookData("1"))
        dbGetCircleBooks("1")
        Assert.Equal({"3", "2"}, dbBookId.Values)

    End Sub

    <Fact>
    Public Sub UnboughtBooksAreListedNewThenExisting()

        StartProgram()
        AddEvent("E1", #2019-01-01#)
        AddEvent("E2", #2020-01-01#)
        AddCircle("C1")
        AddBook("O1", 1)
        AddBook("N1", 2)
        AddBook("N2", 2, True, 2)
        AddBook("O2", 1, True, 2)
        ' dbGetCircleNogetBooks reads the current circle and event from these shared variables, so
        ' they must be set before it is called.
        actCircleData = dbGetCircleData("1")
        actEventData = dbGetEventData("2")

        ' Only books not yet got are listed: N1, whose first event is the current event 2, goes
        ' under the first heading, and O1, from event 1, goes under the second; every line ends
        ' with CrLf.
        Assert.Equal("新刊：N1" & vbCrLf & "既刊：O1" & vbCrLf, dbGetCircleNogetBooks())

    End Sub

    <Fact>
    Public Sub AdHocTableIsCreatedAndItsCircleNamesRead()

        StartProgram()
        ' The second argument is the column definition text for the new table.
        dbCreateTable("test", "[circlename] TEXT")
        Using conn As New SQLiteConnection("Data Source=" & dbFn)
            conn.Open()
            Using comm = conn.CreateCommand()
                comm.CommandText = "insert into test values ('X'),('Y')"
                comm.ExecuteNonQuery()
            End Using
        End Using
        ' Called without arguments, dbGetCircles returns the names from this table, each followed
        ' by a space.
        Assert.Equal("X Y ", dbGetCircles())

    End Sub

End Class
