Imports System.Runtime.Serialization
Imports CAP.DomainModel.Buttons
Imports CAP.RegistrationService
Imports CAP.Utilities.Scheduler

Public Class DomainTests
    <Fact>
    Public Sub SaleImportAddsEachLineWithQuantityOneWhenMissingOrNotANumber()
        Dim saleFile As String = Path.Combine(NewFolder(), "sale.csv")
        ' The three lines cover a quantity that is given, one that is missing and one that is not
        ' a number. The last two must both become 1.
        File.WriteAllLines(saleFile, {"1001,2.5", "1002", "1003,abc"})
        ' CurrentSale is shared, so a fresh sale keeps items from other tests out of the
        ' assertion.
        Sale.CurrentSale = New Sale
        Dim import As New SaleImport(saleFile)
        ' InvariantCulture prints 2.5 with a dot whatever the machine's culture is.
        Assert.Equal({"1001 2.5", "1002 1", "1003 1"}, Sale.CurrentSale.LineItems.Select(Function(item) item.ID & " " & item.Qty.ToString(Globalization.CultureInfo.InvariantCulture)))
    End Sub

    <Fact>
    Public Sub ButtonFactoryJoinsBackgroundAndCaptionAndDropsAMissingImage()
        Dim image As String = Path.Combine(NewFolder(), "cash.png")
        File.WriteAllText(image, "")
        Dim font As New Font("Arial", 12)
        Dim background As New ButtonBG With {.BGImageLocation = "bg.png", .BGHoverLoaction = "hover.png", .BGClickLocation = "click.png"}
        Dim button As New ButtonFactory(background, New ButtonCaption(font, "Cash", image))
        Assert.Equal({"bg.png", "hover.png", "click.png", "Cash", image}, {button.BG, button.HoverBG, button.ClickBG, button.Caption, button.Image})
        Assert.Same(font, button.FontProperties)
        Assert.Null(New ButtonFactory(background, New ButtonCaption(font, "Card", image & ".missing")).Image)
    End Sub

    <Fact>
    Public Sub ScheduleItemSavesLoadsAndChecksTheRunTime()
        SaveSqlSettings()
        Dim defaults As ScheduleItem = ScheduleItem.Load("Backup")
        ' With nothing saved, Load gives defaults: no day switched on, and a start before the end.
        Assert.False(defaults.DaysofWeek.ContainsValue(True))
        Assert.True(defaults.StartTime < defaults.EndTime)
        Dim item As New ScheduleItem(True)
        ' A window of two hours either side of now makes the time part of CheckSchedule pass at
        ' the current moment.
        item.StartTime = Now.TimeOfDay - TimeSpan.FromHours(2)
        item.EndTime = Now.TimeOfDay + TimeSpan.FromHours(2)
        item.Interval = TimeSpan.FromMinutes(1)
        item.DaysofWeek("Sunday") = False
        item.Save("Backup")
        Dim dataFile As String = Path.Combine(DatabaseSettings.GetDatabaseSetting().DataPath, "AutoScheduler.xml")
        ' Removing Monday's element from the saved XML shows that a missing day loads as False.
        File.WriteAllText(dataFile, File.ReadAllText(dataFile).Replace("<Monday>True</Monday>", ""))

        Dim loaded As ScheduleItem = ScheduleItem.Load("Backup")
        Assert.Equal({item.StartTime, item.EndTime, item.Interval}, {loaded.StartTime, loaded.EndTime, loaded.Interval})
        ' The values run Monday to Sunday: Monday is False because its element was removed, and
        ' Sunday is False as it was saved.
        Assert.Equal({False, True, True, True, True, True, False}, loaded.DaysofWeek.Values)
        loaded.DaysofWeek = loaded.DaysofWeek.ToDictionary(Function(day) day.Key, Function(day) True)
        ' Once every day is on, only the time window decides, and then switching off today alone
        ' must make the check fail.
        Assert.True(loaded.CheckSchedule())
        loaded.DaysofWeek(Now.DayOfWeek.ToString()) = False
        Assert.False(loaded.CheckSchedule())
    End Sub

    <Fact>
    Public Sub RegistrationRoundTripsAndRaisesPropertyChangedOnARealChange()
        Dim registration As New Registration With {.Id = 7, .Key = "KEY-7", .Customer = New Customer(), .ValidThrough = New Date(2027, 1, 1),
                                                   .Devices = {New Device With {.StationNumber = 2, .DeviceKey = "DEV-2"}}}
        Dim serializer As New DataContractSerializer(GetType(Registration))
        Dim stream As New MemoryStream()
        serializer.WriteObject(stream, registration)
        ' The stream must be rewound to the start before ReadObject can read what was just
        ' written.
        stream.Position = 0
        Dim copy As Registration = DirectCast(serializer.ReadObject(stream), Registration)
        Assert.Equal({"7", "KEY-7", "2027-01-01", "2", "DEV-2"}, {copy.Id.ToString(), copy.Key, copy.ValidThrough.ToString("yyyy-MM-dd"), copy.Devices(0).StationNumber.ToString(), copy.Devices(0).DeviceKey})
        Assert.NotNull(copy.Customer)

        Dim changed As New List(Of String)
        AddHandler copy.PropertyChanged, Sub(sender, e) changed.Add(e.PropertyName)
        AddHandler copy.Devices(0).PropertyChanged, Sub(sender, e) changed.Add(e.PropertyName)
        copy.Id = 7
        copy.Id = 8
        copy.Active = True
        copy.Devices(0).StationNumber = 2
        copy.Devices(0).StationNumber = 3
        ' Setting Id and StationNumber to the values they already hold must raise no event. Only
        ' the real changes to Id, Active and StationNumber are reported, in that order.
        Assert.Equal({"Id", "Active", "StationNumber"}, changed)
    End Sub
End Class
