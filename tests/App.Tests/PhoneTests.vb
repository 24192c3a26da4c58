''' <summary>
''' The phone and SIM calls of App.exe, on the device stand-in.
''' </summary>
Public Class PhoneTests

    Public Sub New()
        ' Reading the Program module first points DEVICE_LOG at its file.
        Directory.CreateDirectory(Folder)
    End Sub

    <Fact>
    Public Sub MakeCallDialsWithTheFlag()
        Phone.MakeCall("5550100")
        Assert.Equal("CALL" & vbTab & "5550100" & vbTab & "1", LogLines().Last())
        Phone.MakeCall("5550101", True)
        Assert.Equal("CALL" & vbTab & "5550101" & vbTab & "2", LogLines().Last())
    End Sub

    <Fact>
    Public Sub GetPhoneNumberReadsTheSim()
        Environment.SetEnvironmentVariable("SIM_NUMBER", "+445550100")
        Dim number = Sim.GetPhoneNumber()
        Assert.Equal(SMS_ADDRESS_TYPE.SMSAT_INTERNATIONAL, number.AddressType)
        Assert.Equal("+445550100", New String(number.Address))
    End Sub

    <Fact>
    Public Sub GetServiceProviderStripsThePadding()
        Environment.SetEnvironmentVariable("SIM_PROVIDER", "Example Tel")
        Assert.Equal("Example Tel", Sim.GetServiceProvider())
    End Sub

End Class
