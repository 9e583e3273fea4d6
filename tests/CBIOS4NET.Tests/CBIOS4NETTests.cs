// Tests of CBIOS4NET through its own code, called as HelixPile's ProtectionHelper calls it, on a
// machine with no box attached and no box server on the network: the licence check must refuse.
using CBIOS4NET;
using Xunit;

public class CBIOS4NETTests
{
    [Fact]
    public void LocalLicenceCheckFindsNoBoxAndOpenIsRefused()
    {
        using (var manager = new LocalCBManager())
        {
            // ProtectionHelper.scanBoxes keeps a handle only from this list; empty means checkBox
            // and lockLicense return False.
            Assert.Empty(manager.ScanBoxes());
            var ex = Assert.Throws<CBIOSException>(() => manager.OpenByIndex(1, 302));
            Assert.Equal(CBIOSErrorCode.CBIOSERR_BOX_NOT_FOUND, ex.ErrorCode);
            Assert.Equal("No protection key was found.", ex.Message);
        }
    }

    [Fact]
    public void NetworkSearchFindsNoServerAndConnectIsRefused()
    {
        // These calls run on the manager's own thread; ProtectionHelper catches only
        // CBIOSException, so the refusal must arrive as that type, not wrapped.
        using (var manager = new NetworkCBManager())
        {
            Assert.Empty(manager.ScanNetwork(2000));
            var ex = Assert.Throws<CBIOSException>(() => manager.Connect("licence-server", 8765));
            Assert.Equal(CBIOSErrorCode.CBIOSERR_CONN_REFUSED, ex.ErrorCode);
            Assert.Equal("The protection key server refused the connection.", ex.Message);
            Assert.False(manager.IsConnected);
            Assert.Empty(manager.ScanBoxes());
        }
    }

    [Fact]
    public void UnknownErrorCodeGetsFallbackMessageNamingTheCode()
    {
        Assert.Equal("CBIOS error 0x12345678.", new CBIOSException(0x12345678).Message);
    }
}
