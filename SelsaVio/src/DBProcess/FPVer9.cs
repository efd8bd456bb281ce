namespace SelsaVio.DBProcess
{
    /// <summary>
    /// One fingerprint template row of the FPVer9 table, which has the same eight columns as Face
    /// (see OptFPVer9).
    /// </summary>
    public class FPVer9 : Face
    {
    }
}
