''' <summary>The rules that the jobs rest on.</summary>
<TestFixture>
Public Class RuleTests

    <Test>
    Public Sub Encrypt_RoundTripsQuerySafe_AndABadValueDecryptsToEmpty()
        ' The plaintext holds separators, a non-ASCII letter and +/=, yet the cipher must contain
        ' only letters, digits, underscore and hyphen so it can sit in a query string.
        Dim sCipher As String = ProjectTools.Encrypt("5001[[!]]1001[[!]]LIMO1 ü+/=")
        StringAssert.IsMatch("^[A-Za-z0-9_-]+$", sCipher)
        Assert.AreEqual("5001[[!]]1001[[!]]LIMO1 ü+/=", ProjectTools.Decrypt(sCipher))
        ' A cut-off cipher must decrypt to an empty string rather than throw.
        Assert.AreEqual("", ProjectTools.Decrypt(sCipher.Substring(0, sCipher.Length - 3)))
        ' The flag picks the direction: encrypting with True and then decrypting with False
        ' returns the input.
        Assert.AreEqual("a[$]b", ProjectTools.EncryptParamsDataByAES256(ProjectTools.EncryptParamsDataByAES256("a[$]b", "", True), "", False))
    End Sub

    <Test>
    Public Sub PaymentMethod_MapsCardTypesToTheImageCodes()
        ' Each name maps by position: AmericanExpress 1, MasterCard 2, visa 3 (lowercase
        ' accepted), Discover 6, Diners Club 10, JCB 12, anything unknown 0.
        Assert.AreEqual({1, 2, 3, 6, 10, 12, 0}, {"AmericanExpress", "MasterCard", "visa", "Discover", "Diners Club", "JCB", "Unknown"}.Select(AddressOf Utils.GetPaymentMethodByCardType).ToArray())
    End Sub

    <Test>
    Public Sub HideCardNumber_KeepsTheLastFour()
        ' An already masked number becomes seven X plus its last four, and Nothing gives an empty
        ' string.
        Assert.AreEqual("XXXXXXX1111", Utils.HideCardNumber("4111XXX1111", -1))
        Assert.AreEqual("", Utils.HideCardNumber(Nothing, -1))
    End Sub
End Class
