namespace SelsaVio
{
    /// <summary>
    /// The tabs' name for 003's IniFile, with the Read member they call.
    /// </summary>
    class Ini : RalvaFen.RalvaFen.Ini.IniFile
    {
        public Ini(string path) : base(path)
        {
        }

        public string Read(string section, string key)
        {
            return IniReadValue(section, key);
        }
    }
}
