// Stand-in for the Sentinel SuperPro hardware key interface (the .NET class over the key's
// driver). The key is a device that cannot be had here: the driver answers, but no key is ever
// found, so every call that needs a key unit reports UnitNotFound. Only the calls the project makes.
public class Superpro
{
    public const short Success = 0;
    public const short InvalidPacket = 1;
    public const short UnitNotFound = 3;
    const int PacketSize = 1028;

    bool formatted;

    public short RNBOsproFormatPacket(ref int packetSize)
    {
        formatted = packetSize >= PacketSize;
        return formatted ? Success : InvalidPacket;
    }

    public short RNBOsproInitialize() => formatted ? Success : InvalidPacket;
    public short RNBOsproSetProtocol(int protocol) => formatted ? Success : InvalidPacket;
    public short RNBOsproSetContactServer(string serverName) => formatted ? Success : InvalidPacket;
    public short RNBOsproSetSharedLicense(int shareMainLicense, int shareSubLicense) => formatted ? Success : InvalidPacket;
    public short RNBOsproSetHeartBeat(int heartBeat) => UnitNotFound;
    public short RNBOsproCleanup() { formatted = false; return Success; }

    /// <summary>Looks for the first key with the developer ID: there is none.</summary>
    public short RNBOsproFindFirstUnit(int developerId) => UnitNotFound;

    public short RNBOsproGetContactServer(byte[] serverName, short maxLength) => UnitNotFound;
    public short RNBOsproGetSubLicense(short cellAddress) => UnitNotFound;
    public short RNBOsproRead(short address, ref int data) => UnitNotFound;
    public short RNBOsproReleaseLicense(short cellAddress, ref int licenseCount) => UnitNotFound;
    public short RNBOsproQuery(short address, byte[] queryData, byte[] response, ref long response32, short length) => UnitNotFound;
    public short RNBOsproGetKeyInfo(int developerId, int keyIndex, byte[] keyInfo) => UnitNotFound;
}
