Imports System.Data.SQLite

Public Class TemplateDatabaseTests
    <Fact>
    Public Sub ValuesWrittenAsTheSaveWritesThemReadBackAsOpenReadsThem()
        Dim dir = New IO.DirectoryInfo(AppContext.BaseDirectory)
        While Not IO.File.Exists(IO.Path.Combine(dir.FullName, "src", "Database", "New.db"))
            dir = dir.Parent
        End While
        Dim copy = IO.Path.GetTempFileName()
        IO.File.Copy(IO.Path.Combine(dir.FullName, "src", "Database", "New.db"), copy, True)
        Using db As New SQLiteConnection("Data Source=" & copy & ";")
            db.Open()
            Dim sql = db.CreateCommand()
            sql.CommandText = "INSERT INTO INPUTChannels (Name, ChannelAddr, Action0, Action1, StartAtTime) VALUES ('I',3,'1',2,'');" &
                "INSERT INTO OUTPoints(idChannel, Decima, State, Notas) VALUES (4,100,'True','');" &
                "INSERT INTO PWMPoints(idChannel, Decima, Value, Notas) VALUES (4,100,'" & 12.5D.ToString() & "','');" &
                "INSERT INTO GROUPS ( Name, idGroup, idSeq) VALUES ('G',0,6)"
            sql.ExecuteNonQuery()
            sql.CommandText = "SELECT * FROM INPUTChannels"
            Using r = sql.ExecuteReader()
                r.Read()
                Assert.Equal(0L, CLng(r("StartAtTime")))
                Assert.Equal(1, CInt(r("Action0")))
            End Using
            sql.CommandText = "SELECT * FROM OUTPoints WHERE idChannel='4'"
            Using r = sql.ExecuteReader()
                Assert.True(r.Read() AndAlso r("State").Equals("True"))
            End Using
            sql.CommandText = "SELECT * FROM PWMPoints"
            Using r = sql.ExecuteReader()
                r.Read()
                Assert.Equal(12.5D, CDec(r("Value")))
            End Using
            sql.CommandText = "SELECT * FROM GROUPS"
            Using r = sql.ExecuteReader()
                r.Read()
                Assert.Equal("G", New String(CType(r("Name"), Char())))
                Assert.Equal(6, CInt(r("idSeq")))
            End Using
        End Using
        IO.File.Delete(copy)
    End Sub
End Class
