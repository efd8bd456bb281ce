namespace SelsaVio.DBProcess
{
    /// <summary>
    /// One fingerprint template row of the FPVer10 table, which has the same eight columns as Face
    /// (see OptFPVer10).
    /// </summary>
    public class FPVer10 : Face
    {
    }
}
