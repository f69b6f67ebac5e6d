/*
 * xUnit tests drive the TAPI class through its interface. Each test writes the lines and the busy
 * number into environment variables, creates an instance, logs every raised event as one text
 * entry, and then checks the return values and the exact order of the logged events.
 */
namespace pelraRel.Tests
{
    using System;
    using System.Collections.Generic;
    using Xunit;

    // The TAPI stand-in reads its lines when it is created, so these tests set them first and
    // do not run beside each other.
    public class TapiTests
    {
        private readonly List<string> events = new List<string>();

        /// <summary>
        /// Both variables are set before the constructor runs. A handler is then subscribed to each
        /// of the seven events, and each handler appends one entry to events so that a test can
        /// compare the whole sequence.
        /// </summary>
        private TAPI NewTapi(string lines, string busy)
        {
            Environment.SetEnvironmentVariable("TAPI_LINES", lines);
            Environment.SetEnvironmentVariable("TAPI_BUSY", busy);
            TAPI tapi = new TAPI();
            tapi.Dialing += (line, number, error) => this.events.Add("Dialing " + line + " " + number);
            tapi.Busy += () => this.events.Add("Busy");
            tapi.Connected += () => this.events.Add("Connected");
            tapi.Disconnected += () => this.events.Add("Disconnected");
            tapi.HangingUp += (line, number, error) => this.events.Add("HangingUp " + line + " " + number);
            tapi.Idle += () => this.events.Add("Idle");
            tapi.Error += (action, error, text) => this.events.Add("Error " + action + " " + error + " " + text);
            return tapi;
        }

        [Fact]
        public void LinesAreListed()
        {
            // Splitting at the semicolon gives two lines. Index 1 is the second line, so its ID is
            // 1 and its provider text is "ISDN B".
            TAPI tapi = this.NewTapi("Modem A;ISDN B", "");
            Assert.Equal(2, tapi.LineCount);
            Assert.Equal(1, tapi[1].LineID);
            Assert.Equal("ISDN B", tapi[1].ProviderInfo);
        }

        [Fact]
        public void DialOnALineRaisesTheAnswerThroughTheHandlers()
        {
            TAPI tapi = this.NewTapi("Modem A;ISDN B", "0301234");
            Assert.True(tapi.Dial(1, "0711555"));
            Assert.True(tapi.HangUp());
            Assert.True(tapi.Dial(0, "0301234"));
            Assert.Equal(new[] { "Dialing 1 0711555", "Connected", "HangingUp 1 0711555", "Idle", "Dialing 0 0301234", "Busy", "Disconnected" }, this.events);
        }

        [Fact]
        public void DialOnAMissingLineFails()
        {
            // With only one line, index 1 is out of range: Dial returns false, LastError is
            // nonzero, and the only event logged is Error, carrying the action Dialing, that code
            // and the text from get_ErrorString.
            TAPI tapi = this.NewTapi("Modem A", "");
            Assert.False(tapi.Dial(1, "0711555"));
            Assert.NotEqual(0, tapi.LastError);
            string text = tapi.get_ErrorString(tapi.LastError);
            Assert.NotEqual("", text);
            Assert.Equal(new[] { "Error Dialing " + tapi.LastError + " " + text }, this.events);
        }
    }
}
