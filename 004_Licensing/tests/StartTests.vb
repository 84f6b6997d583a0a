''' <summary>
''' The start of RF_and_Power_Pin_Exit and its licensing library. The hidden table (DESIGN.md,
''' Hidden strings) is not held, so every string it gives is empty and every number 0.
''' </summary>
Public Class StartTests
    Private Shared ReadOnly Prog As Reflection.Assembly = GetType(RF_and_Power_Pin_Exit.Main_Form).Assembly

    <Fact>
    Public Sub Start_WithoutTheHiddenTable_TheFormCannotBeMade()
        ' InitializeComponent builds the label's font from the table: size 0 is no font.
        Dim ex = Assert.Throws(Of ArgumentException)(Function() New RF_and_Power_Pin_Exit.Main_Form())
        Assert.Contains("System.Drawing.Font..ctor", ex.StackTrace)
    End Sub

    <Fact>
    Public Sub LicenseClient_WithACodeThatIsNoLicence_IsNotValid()
        Dim clientType = Prog.GetType("Licensing.LicenseClient")
        ' A public key whose bytes 1-2 give a 64-bit signature: a code is then read as Base32.
        Dim publicKey = Convert.ToBase64String(New Byte() {1, 32, 0, 7, 11, 13, 17, 19, 23, 29, 31, 37, 41})
        Dim client As Object = Activator.CreateInstance(clientType, publicKey)
        ' The LicenseKey setter's serial check strips separators read from the hidden table, and
        ' an empty separator throws, so the code is put where that setter keeps it.
        clientType.GetField("ActivationKey", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).SetValue(client, "ABCD-EFGH-IJKL-MNOP")
        Dim status As Object = client.CheckStatus()
        Dim statusType = status.GetType()
        ' Valid is 0; the code is refused as an invalid key, with the reason kept in Errors.
        Dim expected = CInt([Enum].Parse(statusType, "KeyInvalid")) Or CInt([Enum].Parse(statusType, "ValidationError"))
        Assert.Equal(expected, CInt(status))
        Assert.Equal(expected, CInt(client.Status))
        Assert.NotNull(client.GetErrorFor([Enum].Parse(statusType, "ValidationError")))
    End Sub
End Class
