/*
 * Checks the punch log and device stores, through the static OptAttLog and OptDevice calls,
 * against the fresh setup that Wiring.Fresh gives each test, then checks Tools.FindValue on its
 * own. Each write is read back both through the same classes and directly from the tables and the
 * output file where it lands.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using SelsaVio;
using SelsaVio.DBProcess;
using Xunit;

namespace App.Tests
{
    public class AttLogAndDeviceTests
    {
        private static AttLog Punch(string pin, DateTime at, string device)
        {
            // Status "0", Verify "1" and WorkCode "0" become the last three fields of each output
            // line, as the first line's assertion shows.
            return new AttLog { PIN = pin, AttTime = at, Status = "0", Verify = "1", WorkCode = "0", Reserved1 = "", Reserved2 = "", DeviceID = device };
        }

        [Fact]
        public void AttLogAddWritesAllThreePlacesAndFiltersByDayPinAndDevice()
        {
            var t = Wiring.Fresh("attlog");
            Assert.Equal(1, OptAttLog.Add(Punch("7", new DateTime(2024, 3, 5, 8, 7, 9), "101")));
            OptAttLog.Add(Punch("8", new DateTime(2024, 3, 6, 17, 0, 0), "102"));
            OptAttLog.Add(Punch("7", new DateTime(2024, 3, 8, 9, 0, 0), "101"));

            // The condition compares AttTime against this text, so the ZKAttlog copy must hold the
            // time in exactly this form.
            Assert.Equal(1, t.DCount("ZKAttlog", "EnrollNumber = '7' and AttTime = '2024-03-05 08:07:09' and DeviceID = '101'"));
            // LogDate is the day of the write, not of the punch: punch 8 is dated 6 March, yet its
            // LogDate matches today.
            Assert.Equal(t.DateToInt(DateTime.Now), t.AsIntegerF(t.DLookup("ZKAttlog", "LogDate", "EnrollNumber = '8'")));
            string[] lines = File.ReadAllLines(CommonClass.gConnRec.outPutFileName);
            // One tab-separated line per added punch: device, PIN, time, then Status, Verify and
            // WorkCode.
            Assert.Equal(3, lines.Length);
            Assert.Equal("101\t7\t2024-03-05 08:07:09\t0\t1\t0", lines[0]);

            List<AttLog> all = OptAttLog.Get();
            // Get lists the newest ID first.
            Assert.Equal(new[] { 3, 2, 1 }, all.Select(a => a.ID));
            Assert.Equal(new DateTime(2024, 3, 8, 9, 0, 0), all[0].AttTime);

            // whole days: the start's and the end's time of day do not count
            var days = OptAttLog.GetAttlogByTime("2024-03-05 23:00:00", "2024-03-06 00:00:01", "", "");
            // No punch falls between 23:00 on the 5th and one second past midnight on the 6th, yet
            // both days' punches come back, newest first.
            Assert.Equal(new[] { "8", "7" }, days.Select(a => a.PIN));
            // PIN 007 finds PIN 7's punches 3 and 1, and once a PIN is given, device 102 does not
            // narrow the result: both of those punches came from device 101.
            Assert.Equal(new[] { 3, 1 }, OptAttLog.GetAttlogByTime("2024-03-01", "2024-03-31", "007", "102").Select(a => a.ID));
            // A blank PIN (here a single space) leaves only the device filter, so punch 2, the one
            // from device 102, is the only result.
            Assert.Equal(new[] { 2 }, OptAttLog.GetAttlogByTime("2024-03-01", "2024-03-31", " ", "102").Select(a => a.ID));

            OptAttLog.ClearAll();
            Assert.Empty(OptAttLog.Get());
            // ClearAll empties only the log that Get reads; the three ZKAttlog rows stay.
            Assert.Equal(3, t.DCount("ZKAttlog", ""));

            // the office database refuses the punch: the caller is told
            Assert.True(t.Exec_S("create trigger NoPunch before insert on AttLog begin select raise(abort, 'refused'); end"));
            // Add reports the refusal as 0 rather than throwing.
            Assert.Equal(0, OptAttLog.Add(Punch("9", new DateTime(2024, 3, 9, 9, 0, 0), "101")));
        }

        [Fact]
        public void DevicesAreAddedReadUpdatedStampedAndDeleted()
        {
            var t = Wiring.Fresh("devices");
            // Add returns 1 for the one row it writes.
            Assert.Equal(1, OptDevice.Add(new Device { DevSN = "A1" }));
            OptDevice.Add(new Device { DevSN = "B2", DevName = "Gate" });
            // A device with an empty serial is still stored (ID 3), but GetAllDevSN leaves it out.
            OptDevice.Add(new Device { DevSN = "" });
            Assert.Equal(new[] { 1, 2, 3 }, OptDevice.Get().Select(d => d.ID));
            Assert.Equal(new[] { "A1", "B2" }, OptDevice.GetAllDevSN());

            Device b = OptDevice.Get("B2");
            Assert.Equal(2, b.ID);
            Assert.Equal("Gate", b.DevName);
            // A time never set reads back as 1 January 1900.
            Assert.Equal(new DateTime(1900, 1, 1), b.LastRequestTime);
            // An unknown serial yields a Device with no fields set, not null.
            Assert.Null(OptDevice.Get("none").DevSN);

            b.DevName = "Back gate";
            OptDevice.Update(b);
            // Update rewrites the existing row instead of adding one, so there are still three
            // devices.
            Assert.Equal(3, OptDevice.Get().Count);
            Assert.Equal("Back gate", OptDevice.Get("B2").DevName);
            // a value the office database refuses (as SQL Server does one too long for its column)
            Assert.True(t.Exec_S("create trigger Realtime1 before insert on Device when length(new.Realtime) > 1 begin select raise(abort, 'too long'); end"));
            b.DevName = "Side gate";
            b.Realtime = "10";
            // The trigger guards inserts only, yet Update fails on it, so Update writes through an
            // insert; it returns 0, and the earlier name is kept.
            Assert.Equal(0, OptDevice.Update(b));
            Assert.Equal("Back gate", OptDevice.Get("B2").DevName);

            OptDevice.UpdateATTLOGStamp("11", "A1");
            OptDevice.UpdateOPERLOGStamp("12", "A1");
            OptDevice.UpdateATTPHOTOStamp("13", "A1");
            OptDevice.UpdateATTLOGStamp("21", "B2");
            Device a = OptDevice.Get("A1");
            // Each stamp setter changes only its own column, and only on the named device: the
            // ATTLOG stamp set for B2 leaves A1's at 11.
            Assert.Equal(new[] { "11", "12", "13" }, new[] { a.ATTLOGStamp, a.OPERLOGStamp, a.ATTPHOTOStamp });
            OptDevice.SetZeroATTLOGStamp(new List<string> { "A1", "B2" });
            // SetZeroATTLOGStamp zeroes only the ATTLOG stamp; SetZeroStamp below zeroes the other
            // two.
            Assert.Equal("0", OptDevice.Get("A1").ATTLOGStamp);
            Assert.Equal("12", OptDevice.Get("A1").OPERLOGStamp);
            OptDevice.SetZeroStamp(new List<string> { "A1", "B2" });
            Assert.Equal(new[] { "0", "0" }, new[] { OptDevice.Get("A1").OPERLOGStamp, OptDevice.Get("A1").ATTPHOTOStamp });

            OptDevice.SetLastRequestTime("A1");
            // The stamp is the current time, so it must be less than a minute old.
            Assert.True((DateTime.Now - OptDevice.Get("A1").LastRequestTime).TotalMinutes < 1);
            OptDevice.UpdateVendorName("A1", "Acme");
            Assert.Equal("Acme", OptDevice.Get("A1").VendorName);

            // Delete returns 1 for the whole list even though it removes two devices; the device
            // with the empty serial stays.
            Assert.Equal(1, OptDevice.Delete(new List<string> { "A1", "B2" }));
            Assert.Single(OptDevice.Get());
            OptDevice.ClearAll();
            Assert.Empty(OptDevice.Get());
        }

        [Fact]
        public void FindValueReadsTheWholeFieldOfItsKey()
        {
            Assert.Equal("2", Tools.FindValue("A=1\tB=2", "B"));
            // Only a whole key matches: XPIN=3 is skipped even though its key ends in PIN.
            Assert.Equal("5", Tools.FindValue("XPIN=3\tPIN=5", "PIN"));
            Assert.Equal("5", Tools.FindValue("PIN=5", "PIN"));
            // Everything after the first = is returned, so the template keeps its trailing ==.
            Assert.Equal("ab==", Tools.FindValue("TMP=ab==\tSIZE=4", "TMP"));
            // A field that holds the key but no = gives an empty string.
            Assert.Equal("", Tools.FindValue("PIN\tSIZE=4", "PIN"));
        }
    }
}
