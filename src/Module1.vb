' Stores and reads a catalogue of events, circles, books and tags in a SQLite file, and starts the
' application once that file exists. main builds the connection string, creates the schema and a
' version key on first run, then shows Form1. Each db method opens its own connection into the
' shared fields conn and comm, runs its statements and closes, so one call must finish before the
' next begins. List queries return results through the public dictionaries, whose paired Id and
' name entries share a position key. Single-record reads and writes pass through the eventData,
' circleData, bookData and tagData classes.
Imports System.Data.SQLite
Module Module1

    Public eId, cId, bId As Integer
    ''' <summary>
    ''' Set to 1 only when schema creation fails; main checks it after the first-run step and exits
    ''' instead of showing Form1.
    ''' </summary>
    Private chkDB As Integer = 0

    Public dbFn As String
    ''' <summary>
    ''' Connection string built in main from dbFn; every db method depends on main having run first.
    ''' </summary>
    Private commStr As String
    ''' <summary>
    ''' Shared by every db method, each of which replaces both conn and comm with new objects, so a
    ''' nested call would overwrite the outer caller's objects.
    ''' </summary>
    Private conn As SQLiteConnection
    Private comm As SQLiteCommand
    Public modeForm2 As Integer = 0
    Public modeForm3 As Integer = 0
    Public modeForm4 As Integer = 0
    Public modeForm5 As Integer = 0
    ''' <summary>
    ''' Currently selected event, circle and book. dbGetCircleNogetBooks reads
    ''' actCircleData.circleId and actEventData.eventId directly instead of taking arguments.
    ''' </summary>
    Public actEventData As New eventData
    Public actCircleData As New circleData
    Public actBookData As New bookData
    ''' <summary>
    ''' Each pair is filled together with the same Integer key per row, so key i in the Id
    ''' dictionary and key i in the name dictionary describe the same record. Ids are stored as
    ''' strings. dbEventId and dbCircleEventId put a placeholder at key 0 and real rows from key 1;
    ''' the other lists start real rows at key 0.
    ''' </summary>
    Public dbCircleEventName, dbCircleEventId As New Dictionary(Of Integer, String)
    Public dbEventName, dbEventId As New Dictionary(Of Integer, String)
    Public dbCircleName, dbCircleId As New Dictionary(Of Integer, String)
    Public dbCircleName2, dbCircleId2 As New Dictionary(Of Integer, String)
    Public dbBookId As New Dictionary(Of Integer, String)
    Public dbCircleNameAll, dbCircleIdAll As New Dictionary(Of Integer, String)
    Public dbTagName, dbTagId As New Dictionary(Of Integer, String)

    Public Sub main()

        ' The database file lives in the application's startup folder. The path helper's result is
        ' joined directly to the file name.
        dbFn = conv_Path.P_Yen(Application.StartupPath) & "ThinBookShelf.db"
        commStr = "Data Source=" & dbFn

        SetTitle(Form1, False)

        ' First-run detection checks only that the file exists. An existing file with no tables is
        ' not rebuilt.
        If Not (System.IO.File.Exists(dbFn)) Then
            dbCreateDatabase()

            ' The version string is written to the main table only when the file is created.
            dbSetKeyValue("version", GetVersionStr(False))
        End If

        ' A failed schema creation ends the program here, before any form opens.
        If chkDB <> 0 Then
            Application.Exit()
            Exit Sub
        End If

        ' Blocks until Form1 closes.
        Application.Run(Form1)

    End Sub

    ''' <summary>
    ''' Binds a named parameter on the current comm, so it must run after comm is created for the
    ''' statement. A Nothing value is bound as an empty string, so text columns written through this
    ''' helper never receive NULL.
    ''' </summary>
    Private Sub prAddParam(name As String, value As String)

        comm.Parameters.AddWithValue(name, If(value, ""))

    End Sub

    ''' <summary>
    ''' Opening a connection to a missing file makes SQLite create it. All seven tables are then
    ''' created by one multi-statement command inside a transaction. On any exception the error is
    ''' shown and chkDB is set to 1, which main uses to exit.
    ''' </summary>
    Private Sub dbCreateDatabase()

        conn = New SQLiteConnection(commStr)
        conn.Open()
        Try
            Dim trn As SQLiteTransaction = conn.BeginTransaction

            comm = conn.CreateCommand
            ' Table roles: main holds key/value settings; events holds dated events; attendEvents
            ' links circles to events; circles and books hold the catalogue, with
            ' books.firstEventId and gotEventId pointing at events; tags carries allOnly;
            ' attendTags links circles to tags.
            Dim tstr As String = "CREATE TABLE [main] ([key] TEXT NOT NULL UNIQUE,[value] TEXT,PRIMARY KEY(key));"
            tstr &= "CREATE TABLE [events] ([Id] INTEGER PRIMARY KEY AUTOINCREMENT,[cmsEventId] INTEGER NOT NULL DEFAULT '0',[eventName] TEXT NOT NULL,[holdday] DATETIME NOT NULL,[memo] TEXT);"
            ' Id is declared INTEGER with a table-level primary key, so SQLite assigns it when an
            ' insert leaves it out, as dbSetCircleEvent does.
            tstr &= "CREATE TABLE [attendEvents] ([Id] INTEGER NOT NULL DEFAULT '0' UNIQUE,[circleId] INTEGER NOT NULL DEFAULT '0',[eventId] INTEGER NOT NULL DEFAULT '0',PRIMARY KEY(Id));"
            tstr &= "CREATE TABLE [circles] ([Id] INTEGER PRIMARY KEY AUTOINCREMENT,[cmsCircleId] INTEGER NOT NULL DEFAULT '0',[circleName] TEXT NOT NULL,[authorName] TEXT,[URL] TEXT,[memo] TEXT,[viewNum] INTEGER NOT NULL DEFAULT '0',[genre] TEXT);"
            tstr &= "CREATE TABLE [books] ([Id] INTEGER PRIMARY KEY AUTOINCREMENT,[circleId] INTEGER NOT NULL DEFAULT '0',[bookName] TEXT NOT NULL,[price] INTEGER DEFAULT '0',[firstEventId] INTEGER,[isGot] INTEGER NOT NULL DEFAULT '0',[gotEventId] INTEGER,[memo] TEXT,[genre] TEXT);"
            tstr &= "CREATE TABLE [tags] ([Id] INTEGER PRIMARY KEY AUTOINCREMENT,[tagName] TEXT NOT NULL,[viewNum] INTEGER NOT NULL DEFAULT '0',[allOnly] INTEGER DEFAULT '0');"
            tstr &= "CREATE TABLE [attendTags] ([circleId] INTEGER NOT NULL DEFAULT '0',[tagId] INTEGER NOT NULL DEFAULT '0');"

            comm.CommandText = tstr
            ' The statements in tstr are separated by semicolons, and this single call runs them
            ' in order.
            comm.ExecuteNonQuery()
            trn.Commit()
            MsgBox("データベースを作成しました", vbInformation)
        Catch ex As Exception
            MsgBox("データベースの作成に失敗しました" & vbCrLf & ex.Message)
            chkDB = 1
        Finally
            conn.Close()
            comm.Dispose()
            conn.Dispose()
        End Try

    End Sub

    Private Function dbExeNonQ(cmdSQL As String, ParamArray prmValues() As String) As Integer

        conn = New SQLiteConnection(commStr)
        conn.Open()
        comm = conn.CreateCommand
        comm.CommandText = cmdSQL
        For i As Integer = 0 To prmValues.Length - 1
            ' Example: dbExeNonQ("delete from books where Id=@p0 ;", "5") binds @p0 to "5" and
            ' returns 1 when that row existed.
            prAddParam("@p" & i.ToString, prmValues(i))
        Next
        dbExeNonQ = comm.ExecuteNonQuery
        conn.Close()
        comm.Dispose()
        conn.Dispose()

    End Function

    ''' <summary>
    ''' Both arguments are pasted into the SQL text unchanged. For example, dbCreateTable("x", "a
    ''' TEXT") runs "create table x(a TEXT);".
    ''' </summary>
    Public Function dbCreateTable(tablename As String, fields As String) As Integer

        dbCreateTable = dbExeNonQ("create table " & tablename & "(" & fields & ");")

    End Function

    ''' <summary>
    ''' The key column is unique, so "replace into" overwrites an existing row for the key instead
    ''' of adding a second one. Returns the affected count. On failure it shows the error and
    ''' returns the Integer default of 0.
    ''' </summary>
    Private Function dbSetKeyValue(Key As String, value As String) As Integer

        conn = New SQLiteConnection(commStr)

        conn.Open()
        Try
            Dim trn As SQLiteTransaction = conn.BeginTransaction

            comm = conn.CreateCommand
            Dim tstr As String = "replace into main (key,value) values (@key,@value) ;"

            comm.CommandText = tstr
            prAddParam("@key", Key)
            prAddParam("@value", value)
            dbSetKeyValue = comm.ExecuteNonQuery
            trn.Commit()

        Catch ex As Exception
            MsgBox("保存に失敗しました" & vbCrLf & ex.Message)
        Finally
            conn.Close()
            comm.Dispose()
            conn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Returns "" when the key has no row. If several rows were read, the loop would keep the last
    ''' value.
    ''' </summary>
    Public Function dbGetKeyValue(Key As String) As String
        Dim rtn As String = ""

        conn = New SQLiteConnection(commStr)
        conn.Open()
        comm = conn.CreateCommand
        comm.CommandText = "select value from main where key=@key ;"
        prAddParam("@key", Key)

        Dim dr As SQLiteDataReader = comm.ExecuteReader

        While dr.Read()
            rtn = dr("value").ToString()
        End While
        dr.Close()
        conn.Close()
        comm.Dispose()
        conn.Dispose()

        dbGetKeyValue = rtn

    End Function

    ''' <summary>
    ''' Reads circlename from the table named test and appends each value followed by a space, so a
    ''' non-empty result ends with a space.
    ''' </summary>
    Public Function dbGetCircles() As String
        Dim rtn As String = ""

        conn = New SQLiteConnection(commStr)
        conn.Open()
        comm = conn.CreateCommand
        comm.CommandText = "select circlename from test;"

        Dim dr As SQLiteDataReader = comm.ExecuteReader

        While dr.Read()
            rtn &= dr("circlename").ToString() & " "
        End While
        dr.Close()
        conn.Close()
        comm.Dispose()
        conn.Dispose()

        dbGetCircles = rtn

    End Function

    ''' <summary>
    ''' Fills dbEventId and dbEventName for an event picker. Key 0 is "すべて" with Id "0", and events
    ''' follow from key 1, newest holdday first. Id "0" is the value dbGetCircles treats as "no
    ''' event filter".
    ''' </summary>
    Public Sub dbGetEvents()
        Dim i As Integer = 0

        dbEventId.Clear()
        dbEventName.Clear()
        dbEventId.Add(i, "0")
        dbEventName.Add(i, "すべて")

        conn = New SQLiteConnection(commStr)
        conn.Open()
        comm = conn.CreateCommand
        comm.CommandText = "select * from events order by holdday desc;"

        Dim dr As SQLiteDataReader = comm.ExecuteReader

        While dr.Read()
            i += 1
            dbEventId.Add(i, dr("Id").ToString())
            dbEventName.Add(i, dr("eventName").ToString())
        End While
        dr.Close()
        conn.Close()
        comm.Dispose()
        conn.Dispose()

    End Sub

    ''' <summary>
    ''' holdday is stored in the events table as yyyy-MM-dd text and parsed back into a Date when
    ''' read.
    ''' </summary>
    Public Class eventData
        Public eventId As Integer
        Public cmsEventId As Integer
        Public eventName As String
        Public holdday As Date
        Public memo As String
    End Class

    ''' <summary>
    ''' tagStr is not a column. dbGetCircleData fills it with the circle's tag names joined by
    ''' spaces.
    ''' </summary>
    Public Class circleData
        Public circleId As Integer
        Public cmsCircleId As Integer
        Public circleName As String
        Public authorName As String
        Public URL As String
        Public memo As String
        Public tagStr As String
    End Class

    ''' <summary>
    ''' firstEventName and gotEventName come from joins in dbGetBookData and are never written back.
    ''' Only the two Ids are stored.
    ''' </summary>
    Public Class bookData
        Public bookId As Integer
        Public circleId As Integer
        Public bookName As String
        Public price As Integer
        Public firstEventId As Integer
        Public firstEventName As String
        Public isGot As Boolean
        Public gotEventId As Integer
        Public gotEventName As String
        Public memo As String
    End Class

    ''' <summary>
    ''' allOnly true hides every circle carrying that tag from the per-event lists built by
    ''' dbGetCircles.
    ''' </summary>
    Public Class tagData
        Public tagId As Integer
        Public allOnly As Boolean
        Public viewNum As Integer
        Public tagName As String
    End Class

    ''' <summary>
    ''' Reads one event by Id. eventId comes from parsing the argument rather than from the row, so
    ''' a non-numeric EventId makes Integer.Parse throw. holdday is parsed from its stored text with
    ''' Date.Parse.
    ''' </summary>
    Public Function dbGetEventData(EventId As String) As eventData
        Dim tData As New eventData

        conn = New SQLiteConnection(commStr)
        conn.Open()
        comm = conn.CreateCommand
        comm.CommandText = "select * from events where Id=@eventId ;"
        prAddParam("@eventId", EventId)

        Dim dr As SQLiteDataReader = comm.ExecuteReader
        dr.Read()

        tData.eventId = Integer.Parse(EventId)
        tData.eventName = dr("eventName").ToString
        ' The column value is assigned to an Integer field through implicit conversion.
        tData.cmsEventId = dr("cmsEventId")
        tData.holdday = Date.Parse(dr("holdday").ToString)
        tData.memo = dr("memo").ToString
        dr.Close()
        conn.Close()
        comm.Dispose()
        conn.Dispose()

        dbGetEventData = tData

    End Function

    ''' <summary>
    ''' Overwrites name, external id, date and memo of the event whose Id matches. Returns rows
    ''' updated: 0 when no Id matches, or after a failure message.
    ''' </summary>
    Public Function dbSetEventData(tEventData As eventData) As Integer

        conn = New SQLiteConnection(commStr)
        conn.Open()
        Try
            Dim trn As SQLiteTransaction = conn.BeginTransaction

            comm = conn.CreateCommand
            Dim tstr As String = "update events set"
            tstr &= " eventName=@eventName"
            tstr &= ",cmsEventId=" & tEventData.cmsEventId.ToString
            ' A zero-padded year-month-day string sorts as text in calendar order, which the
            ' "order by holdday desc" queries rely on.
            tstr &= ",holdday='" & tEventData.holdday.ToString("yyyy-MM-dd")
            tstr &= "',memo=@memo"
            tstr &= " where Id=" & tEventData.eventId.ToString & " ;"

            comm.CommandText = tstr
            prAddParam("@eventName", tEventData.eventName)
            prAddParam("@memo", tEventData.memo)
            dbSetEventData = comm.ExecuteNonQuery
            trn.Commit()

        Catch ex As Exception
            MsgBox("保存に失敗しました" & vbCrLf & ex.Message)
        Finally
            conn.Close()
            comm.Dispose()
            conn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' The new Id comes from AUTOINCREMENT and is not returned. The result is the inserted row
    ''' count, 1 on success.
    ''' </summary>
    Public Function dbAddEventData(tEventData As eventData) As Integer

        conn = New SQLiteConnection(commStr)
        conn.Open()
        Try
            Dim trn As SQLiteTransaction = conn.BeginTransaction

            comm = conn.CreateCommand
            Dim tstr As String = "insert into events (eventName,cmsEventId,holdday,memo) values (@eventName," _
                & tEventData.cmsEventId.ToString & ",'" & tEventData.holdday.ToString("yyyy-MM-dd") _
                & "',@memo) ;"

            comm.CommandText = tstr
            prAddParam("@eventName", tEventData.eventName)
            prAddParam("@memo", tEventData.memo)
            dbAddEventData = comm.ExecuteNonQuery()
            trn.Commit()

        Catch ex As Exception
            MsgBox("保存に失敗しました" & vbCrLf & ex.Message)
        Finally
            conn.Close()
            comm.Dispose()
            conn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Removes every circle link of one event but leaves the events and circles rows. Calling it,
    ''' then dbSetCircleEvent for each circle, rebuilds an event's circle list.
    ''' </summary>
    Public Function dbDelCirclesEvent(EventId As String) As Integer

        dbDelCirclesEvent = dbExeNonQ("delete from attendEvents where eventId=@p0 ;", EventId)

    End Function

    ''' <summary>
    ''' Adds a circle–event link without checking for an existing one. Linking the same pair twice
    ''' stores two rows, and dbGetCircleEvents would then list that event twice.
    ''' </summary>
    Public Function dbSetCircleEvent(CircleId As String, EventId As String) As Integer

        conn = New SQLiteConnection(commStr)
        conn.Open()
        Try
            Dim trn As SQLiteTransaction = conn.BeginTransaction

            comm = conn.CreateCommand
            Dim tstr As String = "insert into attendEvents (circleId,eventId) values (@circleId,@eventId) ;"

            comm.CommandText = tstr
            prAddParam("@circleId", CircleId)
            prAddParam("@eventId", EventId)
            dbSetCircleEvent = comm.ExecuteNonQuery()
            trn.Commit()

        Catch ex As Exception
            MsgBox("保存に失敗しました" & vbCrLf & ex.Message)
        Finally
            conn.Close()
            comm.Dispose()
            conn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Fills the event list of one circle, newest holdday first. Key 0 holds an empty name with Id
    ''' "0", and links start at key 1. The reader values are added without ToString and rely on
    ''' implicit conversion to String.
    ''' </summary>
    Public Sub dbGetCircleEvents(CircleId As String)
        Dim i As Integer = 0

        dbCircleEventId.Clear()
        dbCircleEventName.Clear()
        dbCircleEventName.Add(i, "")
        dbCircleEventId.Add(i, "0")

        conn = New SQLiteConnection(commStr)
        conn.Open()
        comm = conn.CreateCommand
        comm.CommandText = "select * from attendEvents left join events on attendEvents.eventId=events.id where attendEvents.circleId=@circleId order by events.holdday desc;"
        prAddParam("@circleId", CircleId)

        Dim dr As SQLiteDataReader = comm.ExecuteReader

        While dr.Read()
            i += 1
            dbCircleEventName.Add(i, dr("eventName"))
            dbCircleEventId.Add(i, dr("eventId"))
        End While
        dr.Close()
        conn.Close()
        comm.Dispose()
        conn.Dispose()

    End Sub

    ''' <summary>
    ''' Fills dbCircleId and dbCircleName starting at key 0. EventId "0" lists every circle; any
    ''' other Id lists circles linked to that event. tagSort non-zero orders by each circle's
    ''' smallest tag viewNum, then the sum of its tag viewNums, then the circle's own viewNum.
    ''' SQLite sorts NULL lowest, so circles with no tags come first in these ascending orders.
    ''' </summary>
    Public Sub dbGetCircles(EventId As String, Optional tagSort As Integer = 0)
        Dim i As Integer = 0

        dbCircleId.Clear()
        dbCircleName.Clear()

        conn = New SQLiteConnection(commStr)
        conn.Open()
        comm = conn.CreateCommand

        ' Only the per-event branch adds @eventId, because the all-circle queries have no such
        ' parameter.
        If EventId = "0" Then
            If tagSort = 0 Then
                comm.CommandText = "select Id as circleId,circleName from circles order by circles.viewNum ;"
            Else
                comm.CommandText = "select circles.Id as circleId,circles.circleName as circleName,min(tags.viewNum) as viewNumMin,sum(tags.viewNum) as viewNumAll " &
                    "from circles left join attendTags on circles.Id=attendTags.circleId " &
                    "left join tags on attendTags.tagId=tags.Id " &
                    "group by circles.Id order by viewNumMin,viewNumAll,circles.viewNum ;"

            End If
        Else
            If tagSort = 0 Then
                ' The joins repeat a circle once per tag, and group by circles.Id folds those rows
                ' back into one. max(tags.allOnly) is 1 if any of the circle's tags is allOnly,
                ' which the outer filter drops. For example, tags with allOnly 0 and 1 give 1 and
                ' the circle is excluded. A circle with no tags gives NULL and is kept.
                comm.CommandText = "select * from (select circles.Id as circleId,circles.circleName as circleName,max(tags.allOnly) as allOnlyall " &
                "from attendEvents left join events on attendEvents.eventId=events.id " &
                "left join circles on attendEvents.circleId=circles.Id " &
                "left join attendTags on circles.Id=attendTags.circleId " &
                "left join tags on attendTags.tagId=tags.Id where events.Id=@eventId " &
                "group by circles.Id order by circles.viewNum) where allOnlyall=0 or allOnlyall is null ;"
            Else
                comm.CommandText = "select * from (select circles.Id as circleId,circles.circleName as circleName,max(tags.allOnly) as allOnlyall,min(tags.viewNum) as viewNumMin,sum(tags.viewNum) as viewNumAll " &
                "from attendEvents left join events on attendEvents.eventId=events.id " &
                "left join circles on attendEvents.circleId=circles.Id " &
                "left join attendTags on circles.Id=attendTags.circleId " &
                "left join tags on attendTags.tagId=tags.Id where events.Id=@eventId " &
                "group by circles.Id order by viewNumMin,viewNumAll,circles.viewNum) where allOnlyall=0 or allOnlyall is null ;"

            End If
            prAddParam("@eventId", EventId)

        End If

        Dim dr As SQLiteDataReader = comm.ExecuteReader

        While dr.Read()
            ' Unlike the event lists, positions here start at 0 with the first real row.
            dbCircleId.Add(i, dr("circleId").ToString())
            dbCircleName.Add(i, dr("circleName").ToString())
            i += 1
        End While
        dr.Close()
        conn.Close()
        comm.Dispose()
        conn.Dispose()

    End Sub

    ''' <summary>
    ''' Runs the same two queries as the EventId "0" branch of dbGetCircles but fills the *All
    ''' dictionaries, so a full list and an event list can be held at the same time.
    ''' </summary>
    Public Sub dbGetCirclesAll(Optional tagSort As Integer = 0)
        Dim i As Integer = 0

        dbCircleIdAll.Clear()
        dbCircleNameAll.Clear()

        conn = New SQLiteConnection(commStr)
        conn.Open()
        comm = conn.CreateCommand

        If tagSort = 0 Then
            comm.CommandText = "select Id as circleId,circleName from circles order by circles.viewNum ;"
        Else
            comm.CommandText = "select circles.Id as circleId,circles.circleName as circleName,min(tags.viewNum) as viewNumMin,sum(tags.viewNum) as viewNumAll " &
                    "from circles left join attendTags on circles.Id=attendTags.circleId " &
                    "left join tags on attendTags.tagId=tags.Id " &
                    "group by circles.Id order by viewNumMin,viewNumAll,circles.viewNum ;"
        End If

        Dim dr As SQLiteDataReader = comm.ExecuteReader

        While dr.Read()
            dbCircleIdAll.Add(i, dr("circleId").ToString())
            dbCircleNameAll.Add(i, dr("circleName").ToString())
            i += 1
        End While
        dr.Close()
        conn.Close()
        comm.Dispose()
        conn.Dispose()

    End Sub

    ''' <summary>
    ''' Lists every circle linked to the event into the *2 dictionaries, ordered by circle viewNum.
    ''' There is no allOnly filter and no tag ordering. The tag joins multiply rows, which group by
    ''' circles.Id folds back.
    ''' </summary>
    Public Sub dbGetCircles2(EventId As String)
        Dim i As Integer = 0

        dbCircleId2.Clear()
        dbCircleName2.Clear()

        conn = New SQLiteConnection(commStr)
        conn.Open()
        comm = conn.CreateCommand
        comm.CommandText = "select circles.Id as circleId,circles.circleName as circleName " &
            "from attendEvents left join events on attendEvents.eventId=events.id " &
            "left join circles on attendEvents.circleId=circles.Id " &
            "left join attendTags on circles.Id=attendTags.circleId " &
            "left join tags on attendTags.tagId=tags.Id where events.Id=@eventId " &
            "group by circles.Id order by circles.viewNum ;"
        prAddParam("@eventId", EventId)

        Dim dr As SQLiteDataReader = comm.ExecuteReader

        While dr.Read()
            dbCircleId2.Add(i, dr("circleId").ToString())
            dbCircleName2.Add(i, dr("circleName").ToString())
            i += 1
        End While
        dr.Close()
        conn.Close()
        comm.Dispose()
        conn.Dispose()

    End Sub

    ''' <summary>
    ''' Reads a circle's fields, closes that connection, then calls dbGetTagStr on a fresh one for
    ''' tagStr. dbGetTagStr clears dbTagId and dbTagName, so any tag list filled earlier by
    ''' dbGetTagsAll is empty after this call.
    ''' </summary>
    Public Function dbGetCircleData(CircleId As String) As circleData
        Dim tData As New circleData

        conn = New SQLiteConnection(commStr)
        conn.Open()
        comm = conn.CreateCommand
        comm.CommandText = "select * from circles where Id=@circleId ;"
        prAddParam("@circleId", CircleId)

        Dim dr As SQLiteDataReader = comm.ExecuteReader
        dr.Read()

        ' The string argument is converted implicitly to the Integer field, so a non-numeric
        ' CircleId throws here.
        tData.circleId = CircleId
        tData.circleName = dr("circleName").ToString
        tData.cmsCircleId = dr("cmsCircleId").ToString
        tData.authorName = dr("authorName").ToString
        tData.URL = dr("URL").ToString
        tData.memo = dr("memo").ToString
        dr.Close()
        conn.Close()
        comm.Dispose()
        conn.Dispose()

        tData.tagStr = dbGetTagStr(CircleId)

        dbGetCircleData = tData

    End Function

    ''' <summary>
    ''' Updates name, external id, author, URL and memo. viewNum, genre and tag links are left as
    ''' they are, and tag links change only through dbDelTagsCircle and dbSetTagCircle.
    ''' </summary>
    Public Function dbSetCircleData(tCircleData As circleData) As Integer

        conn = New SQLiteConnection(commStr)
        conn.Open()
        Try
            Dim trn As SQLiteTransaction = conn.BeginTransaction

            comm = conn.CreateCommand
            Dim tstr As String = "update circles set"
            tstr &= " circleName=@circleName"
            tstr &= ",cmsCircleId=" & tCircleData.cmsCircleId.ToString
            tstr &= ",authorName=@authorName"
            tstr &= ",URL=@URL"
            tstr &= ",memo=@memo"
            tstr &= " where Id=" & tCircleData.circleId.ToString & " ;"

            comm.CommandText = tstr
            prAddParam("@circleName", tCircleData.circleName)
            prAddParam("@authorName", tCircleData.authorName)
            prAddParam("@URL", tCircleData.URL)
            prAddParam("@memo", tCircleData.memo)
            dbSetCircleData = comm.ExecuteNonQuery
            trn.Commit()

        Catch ex As Exception
            MsgBox("保存に失敗しました" & vbCrLf & ex.Message)
        Finally
            conn.Close()
            comm.Dispose()
            conn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' viewNum and genre are not supplied, so viewNum takes its column default of 0.
    ''' </summary>
    Public Function dbAddCircleData(tCircleData As circleData) As Integer

        conn = New SQLiteConnection(commStr)
        conn.Open()

        Try
            Dim trn As SQLiteTransaction = conn.BeginTransaction


            comm = conn.CreateCommand
            Dim tstr As String = "insert into circles (circleName,cmsCircleId,authorName,URL,memo) values (@circleName," _
                & tCircleData.cmsCircleId.ToString & ",@authorName,@URL,@memo) ;"

            comm.CommandText = tstr
            prAddParam("@circleName", tCircleData.circleName)
            prAddParam("@authorName", tCircleData.authorName)
            prAddParam("@URL", tCircleData.URL)
            prAddParam("@memo", tCircleData.memo)

            dbAddCircleData = comm.ExecuteNonQuery()
            trn.Commit()

        Catch ex As Exception
            MsgBox("保存に失敗しました" & vbCrLf & ex.Message)
        Finally
            conn.Close()
            comm.Dispose()
            conn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Fills dbBookId, from key 0, with the Ids of all books of a circle. Order is by the date of
    ''' each book's first event, newest first, then book name descending. A book whose first event
    ''' does not exist has a NULL holdday, which descending order puts last.
    ''' </summary>
    Public Sub dbGetCircleBooks(CircleId As String)

        prGetCircleBooks("select books.Id from books " &
            "left join events on books.firstEventId=events.Id " &
            "where books.circleId=@circleId " &
            "order by events.holdday desc,books.bookName desc ;", CircleId)

    End Sub

    ''' <summary>
    ''' Same as the other overload but keeps only books first issued at, or obtained at, the given
    ''' event. The Integer eventId is written into the SQL text.
    ''' </summary>
    Public Sub dbGetCircleBooks(CircleId As String, eventId As Integer)


        prGetCircleBooks("select books.Id from books " &
                         "left join events on books.firstEventId=events.Id " &
                         "where books.circleId=@circleId " &
                         "and (books.firstEventId=" & eventId.ToString & " " &
                         "or books.gotEventId=" & eventId.ToString & ") " &
                         "order by events.holdday desc,books.bookName desc ;", CircleId)

    End Sub

    Private Sub prGetCircleBooks(cmdTxt As String, circleIdStr As String)
        Dim i As Integer = 0

        dbBookId.Clear()

        conn = New SQLiteConnection(commStr)
        conn.Open()
        comm = conn.CreateCommand
        comm.CommandText = cmdTxt
        prAddParam("@circleId", circleIdStr)
        Dim dr As SQLiteDataReader = comm.ExecuteReader
        While dr.Read()
            dbBookId.Add(i, dr("Id").ToString())
            i += 1
        End While
        dr.Close()
        conn.Close()
        comm.Dispose()
        conn.Dispose()

    End Sub

    ''' <summary>
    ''' Builds a text list of the current circle's books whose isGot is 0. First come books whose
    ''' first event is the current event, each prefixed "新刊：". Then come books from other first
    ''' events, prefixed "既刊：". Each entry ends with CRLF. With no declared return type, the
    ''' function returns Object. A book with a NULL firstEventId matches neither query, because
    ''' comparisons with NULL are never true.
    ''' </summary>
    Public Function dbGetCircleNogetBooks()
        Dim rtn As String = ""

        Dim tstr As String = "select books.bookName from books " &
                         "left join events on books.firstEventId=events.Id " &
                         "where books.circleId=" & actCircleData.circleId.ToString & " " &
                         "and books.firstEventId=" & actEventData.eventId.ToString & " " &
                         "and books.isGot=0 " &
                         "order by events.holdday desc,books.bookName desc ;"


        conn = New SQLiteConnection(commStr)
        conn.Open()
        comm = conn.CreateCommand
        comm.CommandText = tstr
        Dim dr As SQLiteDataReader = comm.ExecuteReader
        While dr.Read()
            rtn &= "新刊：" & dr("bookName").ToString() & vbCrLf
        End While
        dr.Close()

        tstr = "select books.bookName from books " &
                         "left join events on books.firstEventId=events.Id " &
                         "where books.circleId=" & actCircleData.circleId.ToString & " " &
                         "and books.firstEventId!=" & actEventData.eventId.ToString & " " &
                         "and books.isGot=0 " &
                         "order by events.holdday desc,books.bookName desc ;"
        ' The first reader is closed before the command text changes, and the same open connection
        ' serves both queries.
        comm.CommandText = tstr
        dr = comm.ExecuteReader
        While dr.Read()
            rtn &= "既刊：" & dr("bookName").ToString() & vbCrLf
        End While
        dr.Close()

        conn.Close()
        comm.Dispose()
        conn.Dispose()

        dbGetCircleNogetBooks = rtn

    End Function


    ''' <summary>
    ''' Joins events twice under the aliases fEvent and gEvent, so the first-event name and the
    ''' got-event name come back in one row. Values are converted by Integer.Parse on the column
    ''' objects. isGot becomes True only when the stored value's text is "1".
    ''' </summary>
    Public Function dbGetBookData(BookId As String) As bookData
        Dim tData As New bookData

        conn = New SQLiteConnection(commStr)
        conn.Open()
        comm = conn.CreateCommand
        comm.CommandText = "select books.Id,books.circleId,books.bookName,books.price,books.isGot,books.firstEventId,books.gotEventId,books.memo," &
            "fEvent.eventName as firstEventName,gEvent.eventName as gotEventName from books " &
            "left join events as fEvent on books.firstEventId=fEvent.Id " &
            "left join events as gEvent on books.gotEventId=gEvent.Id " &
            "where books.Id=@bookId ;"
        prAddParam("@bookId", BookId)

        Dim dr As SQLiteDataReader = comm.ExecuteReader
        dr.Read()

        tData.bookId = Integer.Parse(BookId)
        tData.circleId = Integer.Parse(dr("circleId"))
        tData.bookName = dr("bookName").ToString
        tData.price = Integer.Parse(dr("price"))
        tData.firstEventId = Integer.Parse(dr("firstEventId"))
        tData.gotEventId = Integer.Parse(dr("gotEventId"))
        tData.firstEventName = dr("firstEventName").ToString
        tData.gotEventName = dr("gotEventName").ToString
        tData.memo = dr("memo").ToString

        If dr("isGot").ToString = "1" Then
            tData.isGot = True
        Else
            tData.isGot = False
        End If

        dr.Close()
        conn.Close()
        comm.Dispose()
        conn.Dispose()

        dbGetBookData = tData

    End Function

    ''' <summary>
    ''' Writes every stored book field except genre. Numbers are placed in the SQL text; only
    ''' bookName and memo are bound as parameters. isGot is stored as 1 or 0.
    ''' </summary>
    Public Function dbSetBookData(tBookData As bookData) As Integer

        conn = New SQLiteConnection(commStr)
        conn.Open()
        Try
            Dim trn As SQLiteTransaction = conn.BeginTransaction

            comm = conn.CreateCommand
            Dim tstr As String = "update books set"
            tstr &= " circleId=" & tBookData.circleId.ToString
            tstr &= ",bookName=@bookName"
            tstr &= ",price=" & tBookData.price.ToString
            tstr &= ",firstEventId=" & tBookData.firstEventId.ToString
            tstr &= ",gotEventId=" & tBookData.gotEventId.ToString
            If tBookData.isGot Then
                tstr &= ",isGot=1"
            Else
                tstr &= ",isGot=0"
            End If
            tstr &= ",memo=@memo"
            tstr &= " where Id=" & tBookData.bookId.ToString & " ;"

            comm.CommandText = tstr
            prAddParam("@bookName", tBookData.bookName)
            prAddParam("@memo", tBookData.memo)
            dbSetBookData = comm.ExecuteNonQuery
            trn.Commit()

        Catch ex As Exception
            MsgBox("保存に失敗しました" & vbCrLf & ex.Message)
        Finally
            conn.Close()
            comm.Dispose()
            conn.Dispose()
        End Try

    End Function

    Public Function dbAddBookData(tBookData As bookData) As Integer

        conn = New SQLiteConnection(commStr)
        conn.Open()
        Try
            Dim trn As SQLiteTransaction = conn.BeginTransaction

            comm = conn.CreateCommand
            Dim tstr As String = "insert into books (circleId,bookName,price,firstEventId,gotEventId,memo,isGot) values (" & tBookData.circleId.ToString _
                & ",@bookName," & tBookData.price.ToString _
                    & "," & tBookData.firstEventId.ToString _
                & "," & tBookData.gotEventId.ToString _
                & ",@memo,"
            If tBookData.isGot Then
                tstr &= "1) ;"
            Else
                tstr &= "0) ;"
            End If

            comm.CommandText = tstr
            prAddParam("@bookName", tBookData.bookName)
            prAddParam("@memo", tBookData.memo)
            dbAddBookData = comm.ExecuteNonQuery()
            trn.Commit()

        Catch ex As Exception
            MsgBox("保存に失敗しました" & vbCrLf & ex.Message)
        Finally
            conn.Close()
            comm.Dispose()
            conn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Deletes one book by Id through dbExeNonQ, so any error goes to the caller instead of a
    ''' message box.
    ''' </summary>
    Public Function dbDelBookData(bookId As String) As Integer

        dbDelBookData = dbExeNonQ("delete from books where Id=@p0 ;", bookId)

    End Function

    ''' <summary>
    ''' Fills dbTagId and dbTagName from key 0, ordered by tag viewNum.
    ''' </summary>
    Public Sub dbGetTagsAll()
        Dim i As Integer = 0

        dbTagId.Clear()
        dbTagName.Clear()

        conn = New SQLiteConnection(commStr)
        conn.Open()
        comm = conn.CreateCommand
        comm.CommandText = "select Id as tagId,tagName from tags order by tags.viewNum ;"

        Dim dr As SQLiteDataReader = comm.ExecuteReader

        While dr.Read()
            dbTagId.Add(i, dr("tagId").ToString())
            dbTagName.Add(i, dr("tagName").ToString())
            i += 1
        End While
        dr.Close()
        conn.Close()
        comm.Dispose()
        conn.Dispose()

    End Sub

    ''' <summary>
    ''' Returns the circle's tag names joined by single spaces, in no stated order. For example,
    ''' tags A and B give "A B", and a circle with no tags gives "". It also clears dbTagId and
    ''' dbTagName without refilling them.
    ''' </summary>
    Public Function dbGetTagStr(circleId As String) As String
        Dim rtn As String = ""

        dbTagId.Clear()
        dbTagName.Clear()

        conn = New SQLiteConnection(commStr)
        conn.Open()
        comm = conn.CreateCommand
        comm.CommandText = "select tagName from attendTags left join tags on attendTags.tagId=tags.Id where attendTags.circleId=@circleId ;"
        prAddParam("@circleId", circleId)

        Dim dr As SQLiteDataReader = comm.ExecuteReader

        While dr.Read()
            rtn &= dr("tagName").ToString() & " "
        End While
        ' Removes the trailing space added after the last name. The length check keeps Substring
        ' from running on an empty result.
        If rtn.Length > 0 Then rtn = rtn.Substring(0, rtn.Length - 1)
        dr.Close()
        conn.Close()
        comm.Dispose()
        conn.Dispose()

        dbGetTagStr = rtn

    End Function

    ''' <summary>
    ''' Reads one tag by Id. The Id comes from parsing the argument, and allOnly is True only when
    ''' the stored text is "1".
    ''' </summary>
    Public Function dbGetTagData(TagId As String) As tagData
        Dim tData As New tagData

        conn = New SQLiteConnection(commStr)
        conn.Open()
        comm = conn.CreateCommand
        comm.CommandText = "select * from tags where tags.Id=@tagId ;"
        prAddParam("@tagId", TagId)

        Dim dr As SQLiteDataReader = comm.ExecuteReader
        dr.Read()

        tData.tagId = Integer.Parse(TagId)
        ' The column's text is converted implicitly to the Integer field.
        tData.viewNum = dr("viewNum").ToString
        tData.tagName = dr("tagName").ToString


        If dr("allOnly").ToString = "1" Then
            tData.allOnly = True
        Else
            tData.allOnly = False
        End If

        dr.Close()
        conn.Close()
        comm.Dispose()
        conn.Dispose()

        dbGetTagData = tData

    End Function

    ''' <summary>
    ''' Updates name, viewNum and allOnly of the tag whose Id matches. viewNum feeds the tag-based
    ''' ordering in dbGetCircles and dbGetCirclesAll, and allOnly feeds its per-event filter.
    ''' </summary>
    Public Function dbSetTagData(tTagData As tagData) As Integer

        conn = New SQLiteConnection(commStr)
        conn.Open()
        Try
            Dim trn As SQLiteTransaction = conn.BeginTransaction

            comm = conn.CreateCommand
            Dim tstr As String = "update tags set"
            tstr &= " tagName=@tagName"
            tstr &= ",viewNum=" & tTagData.viewNum.ToString
            If tTagData.allOnly Then
                tstr &= ",allOnly=1"
            Else
                tstr &= ",allOnly=0"
            End If
            tstr &= " where Id=" & tTagData.tagId.ToString & " ;"

            comm.CommandText = tstr
            prAddParam("@tagName", tTagData.tagName)
            dbSetTagData = comm.ExecuteNonQuery
            trn.Commit()

        Catch ex As Exception
            MsgBox("保存に失敗しました" & vbCrLf & ex.Message)
        Finally
            conn.Close()
            comm.Dispose()
            conn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Removes every tag link of one circle. Calling dbSetTagCircle for each chosen tag afterwards
    ''' rebuilds the circle's tag set.
    ''' </summary>
    Public Function dbDelTagsCircle(CircleId As String) As Integer

        dbDelTagsCircle = dbExeNonQ("delete from attendTags where circleId=@p0 ;", CircleId)

    End Function

    ''' <summary>
    ''' Adds one circle–tag link without a duplicate check. A repeated pair makes dbGetTagStr list
    ''' that tag name twice.
    ''' </summary>
    Public Function dbSetTagCircle(TagId As String, CircleId As String) As Integer

        conn = New SQLiteConnection(commStr)
        conn.Open()
        Try
            Dim trn As SQLiteTransaction = conn.BeginTransaction

            comm = conn.CreateCommand
            Dim tstr As String = "insert into attendTags (TagId,circleId) values (@tagId,@circleId) ;"

            comm.CommandText = tstr
            prAddParam("@tagId", TagId)
            prAddParam("@circleId", CircleId)
            dbSetTagCircle = comm.ExecuteNonQuery()
            trn.Commit()

        Catch ex As Exception
            MsgBox("保存に失敗しました" & vbCrLf & ex.Message)
        Finally
            conn.Close()
            comm.Dispose()
            conn.Dispose()
        End Try

    End Function

    Public Function dbAddTagData(tTagData As tagData) As Integer

        conn = New SQLiteConnection(commStr)
        conn.Open()
        Try
            Dim trn As SQLiteTransaction = conn.BeginTransaction

            comm = conn.CreateCommand
            Dim tstr As String = "insert into tags (tagName,viewNum,allOnly) values (@tagName," _
                & tTagData.viewNum.ToString & ","

            If tTagData.allOnly Then
                tstr &= "1) ;"
            Else
                tstr &= "0) ;"
            End If


            comm.CommandText = tstr
            prAddParam("@tagName", tTagData.tagName)
            dbAddTagData = comm.ExecuteNonQuery()
            trn.Commit()

        Catch ex As Exception
            MsgBox("保存に失敗しました" & vbCrLf & ex.Message)
        Finally
            conn.Close()
            comm.Dispose()
            conn.Dispose()
        End Try

    End Function

End Module
