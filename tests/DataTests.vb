''' <summary>
''' Checks that settings written by SaveSetting come back through LoadSetting into a fresh
''' globalDatas, that phonebook entries survive SaveData and LoadData through a temporary file, and
''' that text converts to and from four hex digits per character. Because the Startup collection
''' also holds FormTests, xUnit runs the two classes one after another, so their writes to the
''' shared globalData never overlap.
''' </summary>
<Collection("Startup")>
Public Class DataTests

    <Fact>
    Public Sub SettingsRoundTrip()
        globalData.Port = "COM3"
        globalData.Baudrate = OpenNETCF.IO.Serial.BaudRates.CBR_56000
        globalData.ServiceCenter = "+8613800100500"
        Assert.True(SaveSetting())
        ' Replacing globalData before loading means the asserted values can only have come from
        ' the saved settings.
        globalData = New Startup.globalDatas
        Assert.True(LoadSetting())
        Assert.Equal("COM3", globalData.Port)
        Assert.Equal(56000, CInt(globalData.Baudrate))
        Assert.Equal("+8613800100500", pc.ServiceCenterNumber)
    End Sub

    <Fact>
    Public Sub PhonebookCacheRoundTrip()
        globalData.PhonebookEntry = New Phonebook.Entry(0) {}
        globalData.PhonebookEntry(0).ID = 7
        globalData.PhonebookEntry(0).Name = "张三"
        globalData.PhonebookEntry(0).Phone = "13900000001"
        Dim file As String = Path.GetTempFileName()
        Phonebook.SaveData(file, globalData.PhonebookEntry)
        Dim entries() As Phonebook.Entry = Phonebook.LoadData(file)
        Assert.Equal(1, entries.Length)
        Assert.Equal(7, entries(0).ID)
        Assert.Equal("张三", entries(0).Name)
        Assert.Equal("13900000001", entries(0).Phone)
    End Sub

    <Fact>
    Public Sub UnicodeHexRoundTrip()
        ' Each UTF-16 unit becomes four hex digits, high byte first: "A" gives 0041 and 你 gives
        ' 4F60.
        Assert.Equal("00414F60", globalDatas.EncodeUnicode("A你"))
        Assert.Equal("A你", globalDatas.DecodeUnicode("00414F60"))
    End Sub
End Class
