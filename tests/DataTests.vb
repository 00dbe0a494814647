''' <summary>
''' Each data test starts with FreshStart, which closes open forms and deletes the settings registry
''' key and the labels file, so defaults are checked from a first run. The tests check that settings
''' read back after a write and give defaults for missing keys, and that AddDataColumn rejects a
''' duplicate column. They also cover SetDataSetValue updating an existing row instead of adding
''' one, value reads with and without a default, XML keeping column types, and DBNull conversions. A
''' labels file lacking a column or holding a non-numeric limit must fail with a message. ParseLine
''' is called directly, bypassing discovery, threads and generation checks.
''' </summary>
Public Class DataTests

    <Fact>
    Sub SettingsSurviveANewReadAndMissingKeysGiveDefaults()
        FreshStart()
        Assert.False(AutoConnect)
        Assert.Equal("TL", AnchorReference)
        Assert.Equal(New Point(0, 0), EditPosition)
        AlwaysOnTop = True
        AnchorPosition = New Point(-120, 40)
        Assert.True(AlwaysOnTop)
        Assert.Equal(New Point(-120, 40), AnchorPosition)
        FreshStart()
    End Sub

    <Fact>
    Sub DataHelpersBuildQueryStoreAndDefault()
        FreshStart()
        Dim ds As New DataSet
        Dim dt As New DataTable("Settings")
        Assert.True(AddDataColumn(dt, "ID", "Key", False, True, "<auto|100>"))
        Assert.True(AddDataColumn(dt, "Name", False, True, ""))
        Assert.True(AddDataColumn(dt, "Value", True, False, ""))
        Assert.False(AddDataColumn(dt, "Name", False, True, ""))
        ds.Tables.Add(dt)
        Assert.True(SetDataSetValue(ds, "Settings", "Name", "O'Brien", "Value", "42"))
        Assert.True(SetDataSetValue(ds, "Settings", "Name", "O'Brien", "Value", "43"))
        Assert.Equal(100, dt.Rows(0)("ID"))
        Dim value As String = ""
        Assert.True(GetDataSetValue(ds, "Settings", "Name", "O'Brien", "Value", value))
        Assert.Equal("43", value)
        Assert.False(GetDataSetValue(ds, "Settings", "Name", "nobody", "Value", value))
        Assert.True(GetDataSetValue(ds, "Settings", "Name", "nobody", "Value", value, "none"))
        Assert.Equal("none", value)

        Dim file As String = IO.Path.Combine(MyInfo.DataFolder, "data.xml")
        Dim loaded As DataSet = Nothing
        Dim names As String() = Nothing
        Assert.True(SaveXMLdata(file, ds))
        Assert.True(LoadXMLdata(file, loaded, names))
        Assert.Equal({"Settings"}, names)
        Assert.Equal(GetType(Integer), loaded.Tables(0).Columns("ID").DataType)
        Assert.False(LoadXMLdata(file & ".missing", loaded))

        Assert.Equal(0.0, GetDBdouble(DBNull.Value))
        Assert.Equal("", GetDBstring(DBNull.Value))
        Assert.Equal(#1/1/1900#, GetDBdate(DBNull.Value))
        Assert.Equal(False, NoNull(DBNull.Value, GetType(Boolean)))
    End Sub

    <Theory>
    <InlineData("LowLimit,HighLimit,Mode,LabelText,TextColor" & vbLf & "1,2,CW,x,Black")>
    <InlineData("LowLimit,HighLimit,Mode,LabelText,TextColor,BackgroundColor" & vbLf & "1,2,CW,x,Black")>
    <InlineData("LowLimit,HighLimit,Mode,LabelText,TextColor,BackgroundColor" & vbLf & "1,two,CW,x,Black,White")>
    Sub LoadRejectsAFaultyLabelsFile(csv As String)
        FreshStart()
        OpenLabelWindow().Close()
        Dim file As String = IO.Path.Combine(MyInfo.DataFolder, "faulty.csv")
        IO.File.WriteAllText(file, csv)
        Dim dt As DataTable = Nothing
        Dim message As String = ""
        Assert.False(LoadSliceLabelsData(file, dt, message))
        Assert.NotEqual("", message)
    End Sub

    <Fact>
    Sub StatusLinesRaiseSliceChangedAndTransmitBandChanges()
        Dim radio As New SSDRlib
        Dim slices As New List(Of SliceChangedEventArgs)
        Dim bands As New List(Of String)
        AddHandler radio.SliceChanged, Sub(sender, e) slices.Add(e)
        AddHandler radio.TransmitSliceBandChanged, Sub(sender, e) bands.Add(e.Slice & " " & e.Band)
        radio.ParseLine("S1|slice 0 in_use=1 RF_frequency=14.074000 mode=DIGU tx=1 index_letter=A")
        radio.ParseLine("S1|slice 0 RF_frequency=14.2")
        radio.ParseLine("S1|slice 1 in_use=1 RF_frequency=7.1 mode=LSB tx=0 index_letter=B")
        radio.ParseLine("S1|slice 0 tx=0")
        radio.ParseLine("S1|slice 1 tx=1")
        radio.ParseLine("S1|slice 1 RF_frequency=5.1")
        radio.ParseLine("R1|0|")
        Assert.Equal({"A 20m", "B 40m", "B GEN"}, bands)
        Assert.Equal(6, slices.Count)
        Assert.Equal("A 14.2 DIGU True", slices(1).Slice & " " & slices(1).Frequency & " " & slices(1).Mode & " " & slices(1).Active)
    End Sub

End Class
